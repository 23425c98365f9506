/*
 * Keeps a user file registered in the SMAP database in step with the custom properties stored in
 * the file itself. Synchronize is the main path. When the document needs importing or is new, a
 * registered I_RegUserDoc implementation may rename or cancel it. Status, revision, version,
 * origin, parent and GUID are then copied from the file's custom properties onto the object, the
 * base synchronization runs, and the code works out which document in the revision chain is
 * flagged as latest. Revision chains come from row column 11 (an origin reference) and column 12
 * (a parent file name), where "#" marks an empty reference. Status changes and management
 * properties are written into the file's custom properties and then read back through
 * ResolveCustProps.
 */
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using CadServer = AlleVia.SMAP.Base.Cad.CadServer;
using System.Collections;
using System.Data;
using Microsoft.VisualBasic;
using System;
using AlleVia.SMAP.ISMAP3D;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// A file in user system.
    /// SMAP DB doc with management file abilities
    /// </summary>
    public class UserDocument : DBDocument
    {

        /// <summary>
        /// Handlers receive the document by reference, so they can swap the instance the caller
        /// continues with.
        /// </summary>
        public delegate void BeforeImportEventHandler(ref UserDocument D);

        /// <summary>
        /// Static, so a subscription applies to every UserDocument rather than to one instance.
        /// </summary>
        public static event BeforeImportEventHandler BeforeImport;

        public delegate void AfterImportEventHandler(ref UserDocument D);

        public static event AfterImportEventHandler AfterImport;

        /// <summary>
        /// The ref Abort parameter lets a handler report that the caller should stop.
        /// </summary>
        public delegate void ErrorOccuredEventHandler(string file, string msgText, ref bool Abort);

        public static event ErrorOccuredEventHandler ErrorOccured;

        public delegate void ResCPErrorOccuredEventHandler(string file, string msgText);
        /// <summary>
        /// Raised at the end of ResolveCustProps with the display path and the accumulated error
        /// text, but only when that text is not empty; each problem found ends with a CRLF.
        /// </summary>
        public event ResCPErrorOccuredEventHandler ResCPErrorOccured;




        #region Custom Propnames

        /// <summary>
        /// Name of the file custom property holding the status name; the StatusID setter writes it
        /// in the default language and ResolveCustProps parses it back into an ID.
        /// </summary>
        public const string strStatus = "Status";

        /// <summary>
        /// The Revision setter stores only the Major part under this name, and TestCPropsRevver
        /// parses it back into a SmapVersion.
        /// </summary>
        public const string strRevision = "Revision";

        public const string strVersion = "Version";

        /// <summary>
        /// ResolveCustProps copies this property into the parentdoc attribute and reports it as
        /// missing when absent.
        /// </summary>
        public const string strParentDoc = "ParentDoc";

        /// <summary>
        /// A blank value of this property is stored as "#", the marker used for an empty reference
        /// in the revision columns.
        /// </summary>
        public const string strOriginDoc = "OriginDoc";

        /// <summary>
        /// Parsed as a GUID and normalised; only a non-empty result replaces GUIDVer.
        /// </summary>
        public const string strUserGUID = "UserGUID";

        public const string strEXT = "EXT"; // Displayed extension

        public const string strSourcePath = "SourceFile";

        #endregion

        #region "Import"

        /// <summary>
        /// Per-document import state; only ToImport is read in the code shown, where Synchronize
        /// uses it as a gate.
        /// </summary>
        public class UserImpHistory
        {
            public string OldName;
            public string NewName;
            public string copyFrom;
            public bool newGen; //New Generation
            /// <summary>
            /// Defaults to true, so a fresh document passes the import part of the Synchronize
            /// condition unless this is cleared.
            /// </summary>
            public bool ToImport = true; //Registering
        }

        /// <summary>
        /// Each instance gets its own history object.
        /// </summary>
        public UserImpHistory ImportHist = new UserImpHistory();

        #endregion "Import"

        #region Init

        public UserDocument(I_PropArray PropDef) : base(PropDef)
        {
            // Every constructor ends in Init, so each new instance starts with External status.
            Init();
        }

        public UserDocument(string aFilepath) : base(aFilepath)
        {
            Init();
        }

        public UserDocument(string aFilepath, I_PropArray PropDef) : base(aFilepath, PropDef)
        {
            Init();
        }

        public UserDocument() : base()
        {
            Init();
        }

        /// <summary>
        /// Goes through the overridden StatusID setter, so the Status custom property is written as
        /// well as the base status.
        /// </summary>
        private void Init()
        {
            StatusID = STATUS.External;
        }

        /// <summary>
        ///   Returns default DocArray For Source Documents
        /// </summary>
        /// <returns>New instance of UserDocArray</returns>
        protected override I_DocArray GetNewArray()
        {
            // Factory used by the base class for document collections; the revision helpers in
            // this class cast collection entries back to UserDocument.
            return new UserDocArray();
        }

        protected override I_LinkArray GetLinkArray()
        {
            // areLinksAct casts link collections to UserLinkArray, matching the type produced
            // here.
            return new UserLinkArray();
        }

        /// <summary>
        ///   Returns default DocArray For Display Documents
        /// </summary>
        /// <returns>New instance of UserDisplayArray</returns>
        protected override I_DocArray GetNewDPArray()
        {
            return new UserDisplayArray();
        }

        #endregion

        #region "Synchronize"

        /// <summary>
        /// Only proceeds when the document is set to import and is either forced through by
        /// DoNotCheckUpToDate or not up to date, or when its status is NEW. Because &amp;&amp;
        /// binds tighter than ||, a NEW document is synchronized even when ImportHist.ToImport is
        /// false.
        /// </summary>
        public override void Synchronize()
        {
            if (ImportHist.ToImport && (DoNotCheckUpToDate || !IsUpToDate()) || StatusID == STATUS.NEW)
            {

                // Registration checks run only when the UserDocs interface is available; otherwise
                // the file keeps its current path.
                if (RegServer.IsInterfaceAvailable(RegServer.SMAP_Interface.UserDocs))

                {
                    BeforeSynchronizeValidation();
                }
                // Property values are applied before the base synchronization so that status,
                // revision, version and references from the file are already on the object.
                ResolveCustProps();
                base.Synchronize();
                // Runs after the base step because it needs the document's database ID and row to
                // recompute the latest-revision flags.
                rvCheckMyLastRev();
            }
        }


        // Při každé synchronizaci se kontroluje, zda nemá být autorizačně vynucena změna atributu.

        private void BeforeSynchronizeValidation()
        {
            I_RegUserDoc oDocReg = null;
            string fullPathBeforeReg;
            string fullPathAfterReg;
            string newFileNameWE;
            // Only the first registered I_RegUserDoc implementation is consulted; without one the
            // method changes nothing.
            oDocReg = (I_RegUserDoc)InterfaceFinder.GetFirstInterface(typeof(I_RegUserDoc));
            if (oDocReg is object)
            {
                fullPathBeforeReg = FilePath;
                // The implementation is told whether the document already exists in the database
                // before it proposes a name.
                oDocReg.IsInDB = IsInDB();

                fullPathAfterReg = oDocReg.NewFilename(fullPathBeforeReg);
                newFileNameWE = FileServer.GetFileNameWithoutExtension(fullPathAfterReg);
                // CancelRegistration is read after NewFilename has run, so the decision can depend
                // on that call; cancelling aborts Synchronize with ExtRegisteringError.
                if (oDocReg.CancelRegistration)
                {
                    throw new ExtRegisteringError(oDocReg.CancelDetails);
                }

                // A differing name turns the document into a new registration: the ID is reset to
                // -1 so it is no longer tied to the old database record, and the path and virtual
                // properties are reloaded.
                if (!FileServer.CompareFileNames(fullPathBeforeReg, fullPathAfterReg))
                {
                    ID = -1;
                    // When m_NCF is set and the proposed name begins with DATPrefix, column 15 of
                    // the row receives the name without its extension.
                    if (m_NCF && newFileNameWE.StartsWith(DATPrefix))
                        {
                        // ověření vnuceného názvu
                        m_Row[15] = newFileNameWE;
                    }

                    FilePath = fullPathAfterReg;
                    LoadVirtualProps(false);
                }



            }

            oDocReg = null;
        }

        #endregion

        /// <summary>
        /// ' Returns status name from status ID by language supplied.
        /// </summary>
        public string DisplayStatus(Language elang)
        {
            // Converts the numeric status into its display name for the given language through
            // StatusResolver.
            return StatusResolver.GetStatus(StatusID, elang);
        }

        /// <summary>
        /// The base method's return value is ignored; the result is whether file properties are
        /// loaded after custom properties have been resolved.
        /// </summary>
        public override bool File_ReadProps(bool bOnlySupported = true, bool bClearProps = true)
        {
            base.File_ReadProps(bOnlySupported, bClearProps);
            ResolveCustProps();
            return m_FilePropsloaded;
        }

        /// <summary>
        /// Copies status, revision, version, origin, parent and GUID from the file's custom
        /// properties onto the document and collects a message for each missing or invalid value.
        /// StatusID is assigned through base, bypassing the override, so reading the status does
        /// not rewrite the Status property.
        /// </summary>
        protected void ResolveCustProps()
        {
            string custP;
            // Files in the inOmezenyPristup location are always treated as External, and none of
            // their properties are read.
            if (FileServer.GetFileSMAPLocation(DisplayPath()) == FileServer.FileSMAPLocations.inOmezenyPristup)
            {
                base.StatusID = STATUS.External;
                return;
            }
            // Without loaded file properties nothing is changed, not even the status.
            if (!m_FilePropsloaded)
            {
                return;
            }

            string err = "";
            // The overridden Revision and Version setters write the parsed Major value back to the
            // file property. A missing property yields version 0, which is then written as "0".
            Revision = TestCPropsRevver(strRevision, ref err);

            Version = TestCPropsRevver(strVersion, ref err);


            if (Properties.HasCustom(strStatus))
            {
                try
                {
                    // A status name that StatusResolver cannot map falls back to External without
                    // adding a message; only a missing Status property is reported.
                    base.StatusID = (STATUS)StatusResolver.GetStatusID(Properties.GetCustom(strStatus));
                }
                catch (Exception)
                {
                    base.StatusID = STATUS.External;
                }
            }
            else
            {
                base.StatusID = STATUS.External;
                err = err + string.Format(LocalLRS.GetStr("impMissingProperty", null, Language.Czech), strStatus) + "\r\n";
            }
            if (Properties.HasCustom(strOriginDoc))
            {
                if (string.IsNullOrEmpty(Properties.GetCustom(strOriginDoc).Trim()))
                {
                    // Whitespace-only values count as empty and become "#".
                    SetVal(DOCATTRIB.origdoc, "#");
                }
                else
                {
                    SetVal(DOCATTRIB.origdoc, Properties.GetCustom(strOriginDoc));
                }
            }
            if (Properties.HasCustom(strParentDoc))
            {
                SetVal(DOCATTRIB.parentdoc, Properties.GetCustom(strParentDoc));
            }
            else
            {
                err = err + string.Format(LocalLRS.GetStr("impMissingProperty", null, Language.Czech), strParentDoc) + "\r\n";
            }
            if (Properties.HasCustom(strUserGUID))
            {
                // The GUID goes through a parse and format round trip so its text form is
                // normalised before the empty check.
                custP = GeneralBase.GuidToString(GeneralBase.GuidFromString(Properties.GetCustom(strUserGUID)));
                if (!GeneralBase.IsEmptyGuid(custP))
                {
                    // Only the GUID is replaced; the version is carried over from the current
                    // GUIDVer.
                    GUIDVer = new GUIDVer(custP, GUIDVer.Version);
                }
            }

            if (!string.IsNullOrEmpty(err))
                if (ResCPErrorOccured != null)
                    ResCPErrorOccured(DisplayPath(), err);
        }

        /// <summary>
        /// Returns the parsed value of a version-like custom property, or SmapVersion(0) when the
        /// property is missing or cannot be parsed. For example, a missing "Revision" adds a
        /// missing-property message and returns 0.
        /// </summary>
        private SmapVersion TestCPropsRevver(string propname, ref string err)
        {
            if (Properties.HasCustom(propname))
            {
                try
                {
                    return new SmapVersion(Properties.GetCustom(propname));
                }
                catch (InvalidVersionException versionErr)
                {
                    // The exception object itself is concatenated, so its full ToString text goes
                    // into the message.
                    err = err + versionErr + "\r\n";
                }
                catch (Exception)
                {
                }
            }
            else
            {
                err = err + string.Format(LocalLRS.GetStr("impMissingProperty", null, Language.Czech), propname) + "\r\n";
            }
            return new SmapVersion(0);
        }



        /// <summary>
        /// Setting a revision mirrors its Major part into the Revision custom property; a null
        /// value is stored in the base only.
        /// </summary>
        public override SmapVersion Revision
        {
            get
            {
                return base.Revision;
            }
            set
            {
                base.Revision = value;
                if (value is object)
                {
                    Properties.SetCustom(strRevision, value.Major.ToString());
                }
            }
        }

        /// <summary>
        /// Every assignment through this property also rewrites the Status custom property with the
        /// name in Settings.DefaultLanguage.
        /// </summary>
        public override STATUS StatusID
        {
            get
            {
                return base.StatusID;
            }
            set
            {
                base.StatusID = value;
                Properties.SetCustom(strStatus, DisplayStatus(Settings.DefaultLanguage));
            }
        }

        /// <summary>
        /// Same mirroring as Revision, writing the Major part into the Version custom property.
        /// </summary>
        [Obsolete("Use GUIDVer.Version instead.")]
        public override SmapVersion Version
        {
            get
            {
                return base.Version;
            }
            set
            {
                base.Version = value;
                if (value is object)
                {
                    Properties.SetCustom(strVersion, value.Major.ToString());
                }
            }
        }


        /// <summary>
        /// When the base class cannot resolve the value, column 15 falls back to the file name
        /// taken from val, and ncf_SetDefLink is called.
        /// </summary>
        protected override void ResolveNCF(string val)
        {
            try
            {
                base.ResolveNCF(val);
            }
            catch (FileDocument.NCFCannotResolveException)
            {
                m_Row[15] = FileServer.GetFileName(val);
                ncf_SetDefLink();
            }
        }

        /// <summary>
        /// After this document is deleted from the database, its parent may need the latest flag
        /// again. This only happens when the deleted row had column 13 equal to 1.
        /// </summary>
        protected override void OnAfterDBDelete()
        {
            // obnova aktuální revize předchozího dokumentu
            if (Convert.ToInt32(m_Row[13]) == 1)
            {
                string idDoc;
                // Column 12 holds the parent's file name; the parent is looked up by that name
                // without its extension, and "#" means none was found.
                idDoc = DBDoc.GetDocByFilename(FileServer.GetFileNameWithoutExtension(m_Row[12].ToString()));
                if (idDoc == "#")
                {
                    return;
                }

                string xxx;
                xxx = FileServer.GetExtensionName(m_Row[12].ToString());
                // The last three characters of the parent's extension are compared, so a parent
                // "X.asm_tp" is skipped while "X.dft" is handled.
                xxx = Strings.Right(xxx, 3);
                if (xxx == "_tp" || xxx == "_cr" || xxx == "_im" || xxx == "_in" || xxx == "_sa")
                {
                    return;
                }
                // The path found above is turned back into a document ID, and that document is
                // flagged as the latest revision.
                DBDoc.rvSetLastRev(DBDoc.Get_DocID_By_FilePath(idDoc), true);
            }
        }

        #region "Import - Replace"

        public bool Import()
        {
            return true;
        }

        public bool Import(SmapManagProperties pSMAPManagProps, ref string sErrMsg)
        {
            return true;
        }

        public bool Import(SmapManagProperties pSMAPManagProps, string sFileNameWE, bool bCheckOrgConfig, bool bRegisterToDB, ref string sErrMsg, string orgTemplate = null)
        {
            try
            {
                // The folder count is Settings.NumberOfFiles only when UseNumberOfFiles is set,
                // and 0 otherwise.
                FileServer.GetFolderByCount(Settings.WorkingFolder, Convert.ToInt64((Settings.UseNumberOfFiles ? Settings.NumberOfFiles : 0)), true);
            }
            catch (MultiLangException multiCk)
            {
                // Multilingual exceptions report only their message; any other exception reports
                // its full ToString text.
                sErrMsg = multiCk.Message;
                return false;
            }
            catch (Exception ex3)
            {
                sErrMsg = ex3.ToString();
                return false;
            }

            return true;
        }


        public bool Import(SmapManagProperties pSMAPManagProps, string sPath, string sFileName, FileServer.FILE_ATTRIBUTE eFileAttribute, ref string sErrMsg)
        {
            return true;
        }

        /// <summary>
        /// Returns false with a message when the source file is missing or its extension is
        /// excluded by the CAD manager. Otherwise it builds the target path, makes it unique if
        /// asked, and hands over to ImportFile; any exception becomes the returned message.
        /// </summary>
        public bool Import(SmapManagProperties pSMAPManagProps, bool bCheckOrgConfig, bool bRegisterToDB, string sPath, string sFileName, FileServer.FILE_ATTRIBUTE eFileAttribute, ref string sErrMsg, bool bCheckUnique = true, string orgTemplate = null)
        {
            string sNewFileName = null;
            if (FileServer.FileExists(FilePath))
            {
                if (!CadServer.CADMan.isExtNotToImport(Extension))
                {
                    try
                    {
                        FileServer.CreateDirIfNotExist(sPath);
                        sNewFileName = FileServer.BuildPath(sPath, sFileName);
                        // A single trailing dot is removed, so "C:\w\part." becomes "C:\w\part".
                        if ((Strings.Mid(sNewFileName, Strings.Len(sNewFileName), 1) ?? "") == ("." ?? ""))
                            sNewFileName = Strings.Mid(sNewFileName, 1, Strings.Len(sNewFileName) - 1);
                        if (bCheckUnique)
                        {
                            // The unique name is built with the configured separator prefix and
                            // suffix, so an existing target is not overwritten.
                            sNewFileName = FileServer.GetUniqueFileName(sNewFileName, Settings.SeparatorPrefix, Settings.SeparatorSuffix, true, false);
                        }
                        ImportFile(sNewFileName, pSMAPManagProps, bCheckOrgConfig, bRegisterToDB, eFileAttribute, orgTemplate);
                        return true;
                    }
                    catch (Exception ex)
                    {
                        sErrMsg = ex.ToString();
                        return false;
                    }
                }
                else
                {
                    sErrMsg = string.Format(LocalLRS.GetStr("strFileNotSupported", null, Language.Czech), FilePath);
                    return false;
                }
            }
            else
            {
                sErrMsg = string.Format(LocalLRS.GetStr("strFileNotFound", null, Language.Czech), FilePath);
                return false;
            }
        }

        #endregion


        #region "Change Status"

        /// <summary>
        /// Always applies the ReadOnly attribute. When the file does not exist, it returns false
        /// and leaves sErrMsg untouched.
        /// </summary>
        public bool ChangeStatus(string sDestinationFileName, SmapManagProperties pSMAPManagProps, ref string sErrMsg)
        {
            bool bSuccess = false;
            bSuccess = false;
            if (FileServer.FileExists(FilePath))
            {
                try
                {
                    ChangeStatusOfFile(sDestinationFileName, pSMAPManagProps, FileServer.FILE_ATTRIBUTE.ReadOnly);
                    bSuccess = true;
                }
                catch (MultiLangException eCk)
                {
                    sErrMsg = eCk.Message;
                }
                catch (Exception ex)
                {
                    sErrMsg = ex.ToString();
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Without bMoveThroughTemp, it writes the management properties, sets the attribute and
        /// copies to the destination in one step. With it, the steps below run in order, and the
        /// final result comes from Move.
        /// </summary>
        public bool ChangeStatus(string sDestinationFileName, SmapManagProperties pSMAPManagProps, bool bMoveThroughTemp, bool bUpdateInDB, FileServer.FILE_ATTRIBUTE eFileAttribute, ref string sErrMsg)
        {
            string sTempPath = null;
            bool bSuccess = false;
            bSuccess = false;
            if (FileServer.FileExists(FilePath))
            {
                string sSourceFileName;
                sSourceFileName = FilePath;
                try
                {
                    if (!bMoveThroughTemp)
                    {
                        ChangeStatusOfFile(sDestinationFileName, pSMAPManagProps, eFileAttribute);
                        bSuccess = true;
                    }
                    else
                    {
                        // The temp file takes the destination's file name inside the system temp
                        // directory; a stale copy there is deleted first, and failures of that
                        // deletion are ignored.
                        sTempPath = FileServer.BuildPath(FileServer.GetTempDirectory(), FileServer.GetFileName(sDestinationFileName));
                        try
                        {
                            FileServer.DeleteFile(sTempPath, true);
                        }
                        catch (Exception ex)
                        {
                        }
                        // This call writes the management properties into the current file before
                        // copying it to the temp path.
                        ChangeStatusOfFile(sTempPath, pSMAPManagProps, FileServer.FILE_ATTRIBUTE.ReadOnly);
                        try
                        {
                            // A second pass with null properties only sets the attribute and
                            // copies, so the properties are not written twice.
                            ChangeStatusOfFile(sDestinationFileName, null, eFileAttribute);
                            bSuccess = true;
                        }
                        catch (Exception ex)
                        {
                            // If that pass fails, the status property is set back to its old
                            // value, and the properties are written again without a template.
                            pSMAPManagProps.Status.SetValueByOldOne();
                            WriteManagementProps(pSMAPManagProps, "None", "None");
                        }
                        // Move overwrites bSuccess, so the outcome of the steps before it does not
                        // decide the result.
                        bSuccess = Move(sDestinationFileName, ref sErrMsg);
                    }
                }
                catch (MultiLangException eCk)
                {
                    sErrMsg = eCk.Message;
                }
                catch (Exception ex)
                {
                    sErrMsg = ex.ToString();
                }
            }
            else
            {
                sErrMsg = string.Format(LocalLRS.GetStr("strFileNotFound", null, Language.Czech), FilePath);
            }
            // The database is synchronized only after a successful change, and only when the
            // caller asks for it.
            if (bSuccess & bUpdateInDB)
            {
                Synchronize();
            }
            return bSuccess;
        }

        /// <summary>
        /// For a normal file, the CAD manager propagates the status from FilePath. For a link, the
        /// display path gets the same attribute instead.
        /// </summary>
        public void SetSystemFileStatus(FileServer.FILE_ATTRIBUTE eFileAttribute)
        {
            FileServer.SetFileAttribute(FilePath, eFileAttribute);
            if (!IsLink())
            {
                CadServer.CADMan.InheritFileStatus(FilePath);
            }
            else
            {
                FileServer.SetFileAttribute(DisplayPath(), eFileAttribute);
            }
        }



        #endregion


        #region "Management Properties"

        public void WriteSMAPManagProps(SmapManagProperties pSMAPManagProps, string sTemplateFileName)
        {
            string sTemplatePath;
            // "NoTemplate" is passed when the template file does not exist, and it is used both as
            // the template path and as the display path.
            sTemplatePath = "NoTemplate";
            if (FileServer.FileExists(sTemplateFileName))
            {
                sTemplatePath = sTemplateFileName;
            }
            WriteManagementProps(pSMAPManagProps, sTemplatePath, sTemplatePath);
        }

        public void ReplaceSMAPManagProps(UserDocument pUserDocReplaceFor)
        {
            string sValue = null;
            var mgmtProps = new SmapManagProperties(FunctionTypes.None, TemplateSuffixes.None);
            // Both documents have their file properties loaded before the management properties
            // are recreated.
            if (!(File_PropsLoaded ))
            {
                File_ReadProps(true);
            }
            if (!pUserDocReplaceFor.File_PropsLoaded )
            {
                pUserDocReplaceFor.File_ReadProps(true);
            }
            // Each property named in a default SmapManagProperties set is recreated through
            // NewCustom with a null value; failures are ignored.
            foreach (SmapManagProperty oMgmtProp in mgmtProps.SMAPManagementProperties )
            {
                try
                {
                    Properties.NewCustom(oMgmtProp.Name, sValue);
                }
                catch (Exception ex)
                {
                    // pokud property neexistují nemusí se pokoušet zapisovat
                }
            }
        }

        /// <summary>
        /// Applies each management property according to its State, then saves the file properties
        /// and re-reads them, so status, revision and references on the object match what was
        /// written.
        /// </summary>
        private void WriteManagementProps(SmapManagProperties pSMAPManagProps, string sTempFilePath, string sTempDisplayPath)
        {
            string sValue = null;
            if (!File_PropsLoaded)
            {
                File_ReadProps(true, true);
            }
            foreach (SmapManagProperty oMgmtProp in pSMAPManagProps.SMAPManagementProperties)
            {
                switch (oMgmtProp.State)
                {
                    case SmapManagProperty.SMAPManagPropStates.SetValue:
                        try
                        {
                            // The previous value is kept in OldValue, so a later SetValueByOldOne
                            // can restore it; an unreadable property leaves OldValue unchanged.
                            oMgmtProp.OldValue = Properties.GetCustom(oMgmtProp.Name);
                        }
                        catch (Exception)
                        {
                        }
                        Properties.NewCustom(oMgmtProp.Name, oMgmtProp.Value);
                        break;

                    case SmapManagProperty.SMAPManagPropStates.ChangeValue:
                        try
                        {
                            oMgmtProp.OldValue = Properties.GetCustom(oMgmtProp.Name);
                            // ChangeValue only updates a property that can be read; if GetCustom
                            // throws, the set is skipped too.
                            Properties.SetCustom(oMgmtProp.Name, oMgmtProp.Value);
                        }
                        catch (Exception)
                        {
                        }
                        break;

                    case SmapManagProperty.SMAPManagPropStates.Delete:
                        Properties.DeleteCustom(oMgmtProp.Name);
                        break;

                    case SmapManagProperty.SMAPManagPropStates.SetByNew:
                        Properties.NewCustom(oMgmtProp.Name, FileServer.GetFileName(FilePath));
                        break;

                    case SmapManagProperty.SMAPManagPropStates.SetByTemplate:
                        // With the "None" template path used by ChangeStatusOfFile, this stores
                        // "None" followed by the suffix.
                        Properties.NewCustom(oMgmtProp.Name, FileServer.GetFileName(sTempFilePath) + oMgmtProp.Suffix);
                        break;

                    case SmapManagProperty.SMAPManagPropStates.SetByExtension:
                        Properties.NewCustom(oMgmtProp.Name, Strings.UCase(DisplayExtension()));
                        break;

                    case SmapManagProperty.SMAPManagPropStates.Increase:
                        try
                        {
                            // A missing or empty value starts from "-1", so the first increase
                            // stores "0".
                            sValue = Properties.GetCustom(oMgmtProp.Name);
                        }
                        catch (Exception)
                        {
                            sValue = "-1";
                        }
                        if (string.IsNullOrEmpty(sValue))
                        {
                            sValue = "-1";
                        }
                        if (Information.IsNumeric(sValue))
                        {
                            // Numeric values are incremented by one, so "3" becomes "4".
                            Properties.NewCustom(oMgmtProp.Name, Convert.ToString(Conversion.Val(sValue) + 1d));
                        }
                        else
                        {
                            // Non-numeric values advance their first character only: "A" and "A1"
                            // both become "B".
                            Properties.NewCustom(oMgmtProp.Name, Strings.Chr(Strings.Asc(Strings.Mid(sValue, 1, 1)) + 1).ToString());
                        }
                        break;

                    case SmapManagProperty.SMAPManagPropStates.SetByTemplateFullPath:
                        Properties.NewCustom(oMgmtProp.Name, sTempDisplayPath);
                        break;

                    case SmapManagProperty.SMAPManagPropStates.KeepValue:
                        break;
                }
            }
            // Writing before resolving matters, because ResolveCustProps reads back the values
            // just set.
            File_WriteProps(true);
            ResolveCustProps();
        }

        #endregion


        #region Privates

        private void ImportFile(string sNewFileName, SmapManagProperties pSMAPManagProps, bool bCheckOrgConfig, bool bRegisterToDB, FileServer.FILE_ATTRIBUTE eFileAttribute, string orgTemplate = null)
        {
        }

        /// <summary>
        /// Writes the management properties when they are given, ignoring any failure, then sets
        /// the attribute the same way as SetSystemFileStatus.
        /// </summary>
        private void ChangeStatusOfFile(string sDestinationFileName, SmapManagProperties pSMAPManagProps, FileServer.FILE_ATTRIBUTE eFileAttribute)
        {
            // --management Properties
            try
            {
                if (pSMAPManagProps is object)
                {
                    WriteManagementProps(pSMAPManagProps, "None", "None");
                }
            }
            catch (Exception ex)
            {
                // nothing
            }

            FileServer.SetFileAttribute(FilePath, eFileAttribute);
            if (!IsLink())
            {
                CadServer.CADMan.InheritFileStatus(FilePath);
            }
            else
            {
                FileServer.SetFileAttribute(DisplayPath(), eFileAttribute);
            }
            // A destination other than the file itself receives a copy of the changed file.
            if (!FileServer.CompareFileNames(sDestinationFileName, FilePath))
            {
                Copy(sDestinationFileName, false);
            }
        }

        #endregion

        /// <summary>
        ///   Checks if all links are actual. (If linked versions are current)
        /// </summary>
        /// <remarks>There is no need to call SynchronizeLinks</remarks>
        public bool AreAllLinksActual(int level = int.MaxValue, bool bForceRead = false)
        {
            // A level below 1 checks nothing and counts as actual; otherwise this document's links
            // are read from the database first.
            if (level < 1)
            {
                return true;
            }
            DB_ReadAllLinks(bForceRead);

            return areLinksAct((UserLinkArray)Links, level, 1);
        }

        /// <summary>
        ///   Checks if I am actual with my links.
        /// </summary>
        public bool AmIActualWithLinks(int level = int.MaxValue)
        {
            // A negative level counts as actual, level 0 checks only this document's column 13
            // flag, and higher levels also check the links to that depth.
            if (level < 0)
            {
                return true;
            }
            if (level == 0)
            {
                return Convert.ToInt32(m_Row[13]) == 1;
            }
            return Convert.ToInt32(m_Row[13]) == 1 && AreAllLinksActual(level, false);
        }

        /// <summary>
        /// Recursive check: every linked document with a negative ID_Cat must have its column 13
        /// equal to 1, and so must its own links down to maxlevel. With maxlevel 1, only direct
        /// links are checked, because the nested call starts at level 2 and returns true at once.
        /// </summary>
        private bool areLinksAct(UserLinkArray L, int maxlevel, int currentlevel)
        {
            if (currentlevel > maxlevel)
            {
                return true;
            }
            UserDocument ud = null;
            foreach (DBDocument doc in L)
            {
                ud = null;
                // A negative ID_Cat marks a user document; this class's ID_Cat setter stores -1
                // whatever value is given.
                if (doc.ID_Cat < 0)
                {
                    ud = (UserDocument)doc;
                    if (Convert.ToInt32(ud.m_Row[13]) != 1)
                    {
                        return false;
                    }
                    // Deeper levels use the Links already held by each linked document; only this
                    // document's links are read from the database here.
                    if (ud.Links.Count() > 0 && !areLinksAct((UserLinkArray)ud.Links, maxlevel, currentlevel + 1))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// V případě, že dokument je typu DFT conroluje zda se jedná o poslední verzi a nahrazuje 
        /// Invetorový objekt UserDocument
        /// Doc je citelný jen pokud bylo zaregistrováno vícero verzí
        /// </summary>
        public UserDocument GetLastVersion()
        {
            // Only DFT documents are looked up; any other extension returns this object.
            if (Extension.ToUpper() != "DFT")
            {
                return this;
            }
            // An object without a database ID is first loaded by path; if it is still
            // unregistered, it is returned as it is.
            if (ID <= 0)
            {
                DBDoc.GetDoc(FilePath,this);
            }
            if (ID <= 0)
            {
                return this;
            }
            // A document with neither an origin (column 11) nor a parent (column 12) has no chain,
            // and one with an origin set is returned unchanged.
            if (m_Row[12].ToString() == "#" & m_Row[11].ToString() == "#")
            {
                return this;
            }
            if (m_Row[11].ToString() != "#")
            {
                return this;
            }

            // ' --testovaná větev
            if (m_Row[12].ToString() != "#")
            {
                UserDocArray LoL = new UserDocArray();     //LoL - list of lists		
                Int32 MaxVer = 0, iL = -1;
                UserDocument CurUD = null;
                // The chain is rebuilt from the original document down through all descendants by
                // parent file name. This object and the original are added if they are not already
                // listed.
                CurUD = rvGetOriginalDoc();
                // '--- ošetření VĚTVENÍ REVIZÍ
                if (CurUD == null) return this;
                rvFillDocArray(CurUD.FileName, ref LoL);

                if (LoL.Count == 0)
                {
                    return this; // --odchod kód, vrátí otevation document        
                }
                if (!(  LoL.Contains(this.ID) )) LoL.Add(this);
                if (!(  LoL.Contains(CurUD.ID) )) LoL.Add(CurUD);
                // across de revisions
                MaxVer = 0;
                iL = -1;
                foreach (System.Collections.DictionaryEntry ltA in LoL)
                {
                    CurUD = (UserDocument)ltA.Value;
                    // The result keeps this document's revision and takes the highest version
                    // within it. Because of >=, a later entry wins a tie. For example, with this
                    // at revision 2 version 1 and entries (2,3) and (3,0), the document at (2,3)
                    // is returned.
                    if (CurUD.Revision.ToInteger() == this.Revision.ToInteger() & CurUD.Version.ToInteger() >= MaxVer)
                    {
                        iL = CurUD.ID;
                        MaxVer = CurUD.Version.ToInteger();
                    }
                }

                if (iL == -1)
                {
                    return this;
                }
                // The collection is indexed by document ID, as the Contains checks on ID above
                // also assume.
                return (UserDocument)LoL[iL];
            }
            return this;
        }

        /// <summary>
        ///  Returns last doc revision (not regarding on version) parent relations
        /// </summary>

        public UserDocument GetLastRevision()
        {
            // Same chain collection as GetLastVersion, for any extension, but revision is compared
            // first.
            if (ID <= 0)
            {
                DBDoc.GetDoc(FilePath, this);
            }
            if (ID <= 0)
            {
                return this;
            }
            if (m_Row[12].ToString() == "#" & m_Row[11].ToString() == "#")
            {
                return this;
            }
            if (m_Row[11].ToString() != "#")
            {
                return this;
            }

            // ' --testovaná větev
            if (m_Row[12].ToString() != "#")
            {
                UserDocArray LoL = new UserDocArray();     //LoL - list of lists		
                Int32 MaxRev = 0, MaxVer = 0, iL = -1;
                UserDocument CurUD = null;
                CurUD = rvGetOriginalDoc();
                // '--- ošetření VĚTVENÍ REVIZÍ
                if (CurUD == null) return this;
                rvFillDocArray(CurUD.FileName, ref LoL);

                if (LoL.Count == 0)
                {
                    return this; // --odchod kód, vrátí otevation document        
                }
                if (!(LoL.Contains(this.ID))) LoL.Add(this);
                if (!(LoL.Contains(CurUD.ID))) LoL.Add(CurUD);
                // across de revisions
                MaxVer = 0;
                MaxRev = 0;
                iL = 0;
                foreach (System.Collections.DictionaryEntry ltA in LoL)
                {
                    CurUD = (UserDocument)ltA.Value;
                    // A higher revision wins; within the same revision the version must be at
                    // least the current maximum.
                    if (CurUD.Revision.ToInteger() > MaxRev |
                    (CurUD.Revision.ToInteger() == MaxRev & CurUD.Version.ToInteger() >= MaxVer))
                    {
                        iL = CurUD.ID;
                        MaxRev = CurUD.Revision.ToInteger();
                        MaxVer = CurUD.Version.ToInteger();
                    }
                }

                return (UserDocument)LoL[iL];
            }
            return this;
        }

        /// <summary>
        /// If online and this is parent Returns doc from server,
        /// In this case all attributes are read from the server
        /// If the server is not accessible this will return the same object
        /// 
        /// If not online or this doc is not parent returns offline DB as the original method
        /// 
        /// </summary>
        public UserDocArray GetAllRevisionVersion(bool online = false)
        {
            // The online flag is passed to the collection. An unregistered document yields a
            // collection holding only itself.
            UserDocArray UDA = new UserDocArray(online);
            if (ID <= 0)
            {
                DBDoc.GetDoc(FilePath, this);
            }
            if (ID <= 0)
            {
                UDA.Add(this);
                return UDA;
            }

            // ' větev pokud je this první v řadě
            if (m_Row[11].ToString() != "#")
            {
                var ud = new UserDocument();
                DBDoc.rvGetAllRevVerbyORIG(m_Row[11].ToString(), UDA);
                return UDA;
            }

            //--- větev pokud není první v řadě
            if (m_Row[12].ToString() != "#")
            {
                // With only a parent set, the result is the original document, all of its
                // descendants, and this object.
                UserDocument CurUD = null;
                CurUD = rvGetOriginalDoc();
                if (CurUD == null) UDA.Add(this);
                rvFillDocArray(CurUD.FileName, ref UDA);
                if (!(UDA.Contains(FilePath))) UDA.Add(this);
                if (!(UDA.Contains(CurUD.ID))) UDA.Add(CurUD);
                return UDA;
            }
            else { return UDA; }
        }

        /// <summary>
        /// Copies the documents into an array in enumeration order and sorts them ascending by
        /// revision, then by version. For example, (2,0), (1,3), (1,1) become (1,1), (1,3), (2,0).
        /// A null input returns null.
        /// </summary>
        public static UserDocument[] SortByRevisionVersion(UserDocArray userDocs)
        {
            if (userDocs is null)
            {
                return null;
            }

            var docs = new UserDocument[userDocs.Count];
            int i = 0;

            foreach (DictionaryEntry userDoc in userDocs)
            {
                docs[i] = (UserDocument)userDoc.Value;
                i += 1;
            }

            Array.Sort(docs, rvcComparer);

            return docs;
        }


        /// <summary>
        /// Depth-first walk that appends every document whose parent is the given file name, then
        /// that document's own children. When Add throws, the error is ignored, and that child's
        /// descendants are not visited.
        /// </summary>
        private void rvFillDocArray(string filename, ref UserDocArray allDocs)
        {
            UserDocArray children = new UserDocArray();
            UserDocument udcp = null;
            I_SMAPDocArray childArray = children;
            DBDoc.rvGetDocsByPARENT(filename, ref childArray);
            foreach (DictionaryEntry fsa in (UserDocArray)childArray)
            {
                udcp = (UserDocument)fsa.Value;
                try
                {
                    allDocs.Add(udcp);
                    rvFillDocArray(udcp.FileName, ref allDocs);
                }
                catch (Exception)
                {
                    // nothing
                }

            }
        }

        /// <summary>
        /// One shared comparer instance serves all sorts.
        /// </summary>
        protected static RVComparer rvcComparer = new RVComparer();

        /// <summary>
        /// Orders by Revision and uses Version only to break ties.
        /// </summary>
        protected class RVComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                UserDocument udLeft = (UserDocument)x;
                UserDocument udRight = (UserDocument)y;

                int result = udLeft.Revision.CompareTo(udRight.Revision);
                if (result == 0)
                {
                    return udLeft.Version.CompareTo(udRight.Version);
                }
                return result;
            }
        }

        /// <summary>
        /// Recomputes which document in this document's chain carries the latest-revision flag,
        /// both in the database and on the loaded objects. It does nothing for a document that
        /// cannot be found in the database.
        /// </summary>
        protected void rvCheckMyLastRev()
        {
            string idOrigD;
            var D = new DataSet();
            var ds = new DataSet();
            if (ID <= 0)
            {
                DBDoc.GetDoc(FilePath, this);
            }
            if (ID <= 0)
            {
                return;
            }
            idOrigD = m_Row[11].ToString();

            string idParentD;
            idParentD = m_Row[12].ToString();

            // ' Hledá v databázi, zda neexistuje soubor, jehož nová verze by byla aktuální místo mého souboru, 
            // ' buď : 1.když budu rearovaný doc, a tím níže navázané
            // '       2.když do databáze vkládám novou revizi původního dokumentu

            if (idOrigD != "#")
            {
                // ' Jsem první radý doc, či jsem některý beyond - zaregistrován v revizích za prvním

                D = DBDoc.rvGetDocsByORIG(idOrigD);
                for (int i = 0, loopTo = D.Tables[0].Rows.Count - 1; i <= loopTo; i++)
                {
                    // ' V revizích zaregistrovat beyond dokumenty jsou zaregistrovány až od sekundárních. Nelze updatovat nic k dokumentu, který není ve filereferenci

                    DBDoc.rvSetLastRev(Convert.ToInt32(D.Tables[0].Rows[i]["Id_doc"]), i == 0);
                }

                return;
            }

            // With only a parent set, the winner is chosen exactly as in GetLastRevision, and then
            // each document is flagged or cleared in the database and in its Last_rev attribute.
            if (m_Row[12].ToString() != "#")
            {
                var LoL = new UserDocArray();     // LoL - list of lists
                int MaxRev = 0;
                int MaxVer = 0;
                int iL = 0;
                UserDocument CurUD = null;
                CurUD = rvGetOriginalDoc();
                rvFillDocArray(CurUD.FileName, ref LoL);
                if (!LoL.Contains(this.ID))
                {
                    LoL.Add(this);
                }
                if (!LoL.Contains(CurUD.ID))
                {
                    LoL.Add(CurUD);
                }
                MaxVer = 0;
                MaxRev = 0;
                iL = 0;
                foreach (System.Collections.DictionaryEntry ltA in LoL)
                {
                    CurUD = (UserDocument)ltA.Value;
                    if (CurUD.Revision.ToInteger() > MaxRev |
                        (CurUD.Revision.ToInteger() == MaxRev & CurUD.Version.ToInteger() >= MaxVer))
                    {
                        iL = CurUD.ID;
                        MaxRev = CurUD.Revision.ToInteger();
                        MaxVer = CurUD.Version.ToInteger();
                    }
                }
                foreach (System.Collections.DictionaryEntry ltA in LoL)
                {
                    CurUD = (UserDocument)ltA.Value;
                    // Exactly one document, the one with ID iL, ends up with the flag set to 1.
                    if (CurUD.ID != iL)
                    {
                        DBDoc.rvSetLastRev(CurUD.ID, false);
                        CurUD.SetVal(DOCATTRIB.Last_rev, 0);
                    }
                    else
                    {
                        DBDoc.rvSetLastRev(CurUD.ID, true);
                        CurUD.SetVal(DOCATTRIB.Last_rev, 1);
                    }
                }
                return;
            }
        }

        /// <summary>
        ///   Returns original parent doc
        ///   which has the same original own and files these links
        ///   In case of branches, returns document which reprezents the latest revision
        /// </summary>
        public UserDocument rvGetOriginalDoc()
        {
            // Returns null when there is no chain at all. With an origin set, the database's
            // latest revision for that origin is returned, or null if none is registered.
            if (m_Row[12].ToString() == "#" & m_Row[11].ToString() == "#")
            {
                return null;
            }
            I_SMAPDocument d;
            if (m_Row[11].ToString() != "#")
            {
                d = (I_SMAPDocument)new UserDocument();
                DBDoc.rvGetLatestRevisionORIG(m_Row[11].ToString(),ref d);

            if (((I_Document)d).ID >0)
                return (UserDocument)d;
                return null;

            }
            // ' Code testován.Hrozi nekonečná smyčka.
            UserDocument udTmp = null, udThis = this;
            Int32 idPrev = -1;
            // Otherwise the code climbs parent links by file name until no parent is found, and
            // returns the topmost document reached. If the parent is this document again, or the
            // same ID as the previous step, it returns this instead.
            while (true)
            {
                udTmp = new UserDocument();
                string sss = FileServer.GetExtensionName(udThis.m_Row[12].ToString());
                // ' Odchylka => ---management logs
                sss = Strings.Right(sss, 3);
                bool v64_3_Allow;
                // Parents whose extension ends in one of these suffixes are not followed, so the
                // climb stops at the current document.
                if (sss == "_tp" || sss == "_cr" || sss == "_im" || sss == "_in" || sss == "_sa")
                {
                    v64_3_Allow = false;
                }
                else { v64_3_Allow = true; };
                if (v64_3_Allow)
                {
                    string sParentPath = DBDoc.GetDocByFilename(FileServer.GetFileNameWithoutExtension(udThis.m_Row[12].ToString()));
                    if (sParentPath != "#") DBDoc.GetDoc(sParentPath, udTmp);
                }
                if (udTmp.ID <= 0)
                {
                    return udThis;
                }
                if (udTmp.ID == ID)
                {
                    return this;
                }
                if (udTmp.ID == idPrev)
                {
                    return this;
                }
                // Intermediate documents loaded during the climb are disposed of once replaced,
                // but this object never is.
                if (udThis != this) udThis.Dispose();
                udThis = udTmp;
                idPrev = udTmp.ID;
                udTmp = null;
            }
        }



        #region "Events"

        public override int ID_Cat
        {
            get
            {
                return base.ID_Cat;
            }

            // Any assigned value is ignored and -1 is stored; areLinksAct relies on a negative
            // ID_Cat to recognise user documents.
            set
            {
                base.ID_Cat = -1;
            }
        }

        #endregion
    }

}
