/*
 * Keeps a document's database record in step with its file: scalar fields live in numbered m_Row
 * columns, part names can be held per language, and property values are read from and written to
 * the database through DBDoc and DBProp. Synchronize is the main write path: it fires
 * BeforeRegistate, lets DB_Update decide whether a write is needed, re-reads file properties when
 * required, rejects priority 0 in a standard folder, then writes the record and the property
 * values and fires AfterRegistrate. Links, references and connections are loaded on demand into
 * lazily created arrays, guarded by loaded flags and shared document arrays so repeated or
 * recursive reads reuse work. The nested PowerInformation class carries per-document status and
 * split/merge state.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.Document
{
    /// <summary>Represents a 3D file stored in DB</summary>
    public class DBDocument : FileDocument, SMAP.Base.I_ReferenceHolder, AlleVia.SMAP.Base.I_SMAPDocument, SMAP.Base.I_Document, SMAP.Base.I_SupportUpdate, SMAP.Base.I_MultiLang, SMAP.Base.I_ConnectionHolder
    {
        /// <summary>
        /// Loaded flags: m_dbloaded records whether the last record read or Synchronize succeeded,
        /// and m_dbPropsDefLoaded whether property values came from the database; DB_Delete and
        /// DB_Update reset them.
        /// </summary>
        protected bool m_dbloaded,
            m_dbPropsDefLoaded;
        /// <summary>
        /// When set, Synchronize ignores a cancel from BeforeRegistate and always re-reads
        /// properties from the file.
        /// </summary>
        protected bool m_AfterGener;
        /// <summary>
        /// When set, DB_Update returns true at once, skipping the ID lookup, file-existence and
        /// up-to-date checks.
        /// </summary>
        internal bool IDchange;
        /// <summary>
        /// Cache flag for DB_ReadMainReferences; bForceRead clears it.
        /// </summary>
        protected bool m_RefLoaded;

        #region MultiLanguage

        /// <summary>
        /// Keys have the form "PARTNAME@" plus the integer value of the language, so a language
        /// whose value is 3 is stored under "PARTNAME@3".
        /// </summary>
        protected System.Collections.Specialized.StringDictionary m_LangStr; // External Multilanguage string dictionary
        /// <summary>
        /// Created on first access; once it exists, HasLang answers from its keys only, even for
        /// the local language.
        /// </summary>
        internal StringDictionary LangStr { get { if (m_LangStr == null) { m_LangStr = new StringDictionary(); } return m_LangStr; } }
        protected AlleVia.Common.Language m_lang = SMAP.Base.LocalLRS.Lang;

        /// <summary>
        /// Without a dictionary only the local language counts as present; otherwise the matching
        /// "PARTNAME@" key must exist.
        /// </summary>
        public bool HasLang(AlleVia.Common.Language id_lang)
        {
            if (m_LangStr == null)
            { return id_lang == SMAP.Base.LocalLRS.Lang; }
            return m_LangStr.ContainsKey("PARTNAME@" + Convert.ToInt32(id_lang).ToString());
        }

        /// <summary>
        /// It changes the language for each document, 
        /// if fail, try load a preffered language defined by the user, else use the file name. 
        /// </summary>
        public AlleVia.Common.Language Lang
        {
            get { return m_lang; }
            // Tries the requested language first, then the default language from Settings; if
            // neither is present, both PartName and Lang stay unchanged.
            set
            {
                if (HasLang(value))
                {
                    this.PartName = LangStr["PARTNAME@" + Convert.ToInt32(value).ToString()];
                    m_lang = value;
                    return;
                }
                if (HasLang(SMAP.Base.Settings.DefaultLanguage))
                {
                    this.PartName = LangStr["PARTNAME@" + Convert.ToInt32(Settings.DefaultLanguage).ToString()];
                    m_lang = Settings.DefaultLanguage;
                }
            }
        }

        /// <summary>
        /// Aux function, to allow more flexibility
        /// </summary>
        /// <param name="aPartname"></param>
        /// <param name="id_lang"></param>
        public void AddLang(String aPartname, AlleVia.Common.Language id_lang)
        {
            // A duplicate language is ignored, so the first part name added for a language is
            // kept.
            if (!LangStr.ContainsKey("PARTNAME@" + Convert.ToInt32(id_lang).ToString()))
            {
                LangStr.Add("PARTNAME@" + Convert.ToInt32(id_lang).ToString(), aPartname);
            }
            // For the local language the raw row column behind PartName is written as well, even
            // when the dictionary already held that key.
            if (id_lang == SMAP.Base.LocalLRS.Lang)
            {
                this.m_Row[1] = aPartname;
            }
        }
        #endregion

        private INTERPARTLINK_STATUS m_interPartLinkStatus;
        public INTERPARTLINK_STATUS InterPartLinkStatus
        {
            get
            { return m_interPartLinkStatus; }
            set
            { m_interPartLinkStatus = value; }
        }

        /// <summary>
        /// Read-only views of the loaded flags, so callers can tell whether the record or the
        /// property values came from the database.
        /// </summary>
        public bool DB_Loaded { get { return m_dbloaded; } }
        public bool DB_PropsLoaded { get { return m_dbPropsDefLoaded; } }

        /// <summary>
        /// Each document gets its own status and split/merge state object.
        /// </summary>
        public PowerInformation PowerInfo = new PowerInformation();

        #region TempInterPartLinks (for TEXPLINKs)

        private List<TempInterPartLinks> interPartLinksTemp = new System.Collections.Generic.List<TempInterPartLinks>();
        protected bool mSetLUDAfterFW;
        protected bool mSetCLLUDAfterFW;

        #endregion
        #region Constructors

        #region Constructors DB Doc
        /// <summary>Default constructor</summary>
        public DBDocument(I_PropArray PropDef)
            : base(PropDef)
        {
            // Every constructor ends here so the row columns hold placeholder values before any
            // database read fills them.
            InitDoc();
        }
        /// <summary>
        /// An easy way to create a new instance of a DBDocument class with a filepath,
        /// Opened with the default layout for 3DModels.
        /// Use an specialized class to reuse DBDocuments
        /// </summary>
        public DBDocument(String aFilepath)
            : base(aFilepath)
        {
            InitDoc();
        }
        public DBDocument(String aFilepath, I_PropArray PropDef)
            : base(aFilepath, PropDef)
        {
            InitDoc();
        }
        public DBDocument()
            : base()
        {
            InitDoc();
        }
        protected void InitDoc()
        {
            // "#" marks part name, source path and row columns 11 and 12 as not yet read; iVariant
            // -1 and GUIDVer.EMPTY play the same role for the variant and version.
            this.PartName = "#";
            this.m_Rev = new SmapVersion(0);
            this.SourceFP = "#";
            iVariant = -1;
            PriorityID = 0;
            this.m_Row[11] = "#";
            this.m_Row[12] = "#";
            GUIDVer = SMAP.Base.GUIDVer.EMPTY;
        }

        #endregion
        #endregion
        #region SMAPDocument properties

        #region Scalar Type

        public string PartName
        {
            get
            {
                // For OUTDATED or OPEN documents, or any document with a category above 0, the raw
                // row value is returned; otherwise the name is derived from properties as chosen
                // in Settings.
                if ((StatusID == SMAP.Base.STATUS.OUTDATED) | (StatusID == SMAP.Base.STATUS.OPEN) | (ID_Cat > 0))
                {
                    return Convert.ToString(m_Row[1]);
                }
                else
                {
                    try
                    {
                        string DPPName = "";
                        if (Settings.DisplayPartNameFrom == Settings.EDisplayPartNameFrom.Standard)
                        {
                            // The standard property named in Settings is used; an empty value
                            // falls back to the file name of DisplayPath.
                            DPPName = this.Properties[Settings.DisplayPartNameFromStandard].StrVal;

                            if (string.IsNullOrEmpty(DPPName))
                            {
                                return FileServer.GetFileName(DisplayPath());
                            }
                            else
                            {
                                return DPPName;
                            }
                        }
                        else
                        {
                            // Uses the custom property named in Settings instead, with the same
                            // file-name fallback when it is empty.
                            DPPName = this.Properties.GetCustom(Settings.DisplayPartNameFromCustom);

                            if (string.IsNullOrEmpty(DPPName))
                            {
                                return FileServer.GetFileName(DisplayPath());
                            }
                            else
                            {
                                return DPPName;
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // Any failure while reading properties also falls back to the file name,
                        // so the getter does not throw from this branch.
                        return FileServer.GetFileName(DisplayPath());
                    }

                }
            }
            // Writes the raw column only; the getter may still return a property-derived name
            // depending on status and category.
            set { this.m_Row[1] = value; }
        }
        public int PriorityID
        {
            // Row column 7; Synchronize rejects a document in a standard folder whose value here
            // is 0.
            get { return System.Convert.ToInt32(this.m_Row[7]); }
            set { this.m_Row[7] = value; }
        }
        public string SourceFP
        {
            get
            {
                // A null column reads as an empty string rather than null.
                if (this.m_Row[3] == null)
                { return ""; }
                return System.Convert.ToString(this.m_Row[3]);
            }
            set { this.m_Row[3] = value; }
        }
        public int iVariant
        {
            get { return System.Convert.ToInt32(this.m_Row[10]); }
            set { this.m_Row[10] = value; }
        }
        int AlleVia.SMAP.Base.I_SMAPDocument.VariantID
        {
            get { return this.iVariant; }
        }
        public bool CopyToWorkingFolder
        {
            // Stored as a bool but read through Convert.ToInt32, so any non-zero value in the
            // column counts as true.
            get { return System.Convert.ToInt32(m_Row[22]) != 0; }
            set { m_Row[22] = value; }
        }
        /// <summary>From SMAPFlags - has links in SMAP DB</summary>
        public bool HasLinks
        {
            // Bit 1 of row column 18; with a flag value of 9, both HasLinks (bit 1) and
            // HasLinkedConnections (bit 8) report true.
            get { return (System.Convert.ToInt32(this.m_Row[18]) & 1) != 0; }
        }
        /// <summary>From SMAPFlags - has references in SMAP DB</summary>
        public bool HasReferences
        {
            get { return (System.Convert.ToInt32(this.m_Row[19]) & 1) != 0; }
        }
        /// <summary>From SMAPFlags - has links in SMAP DB</summary>
        public bool HasLinkedConnections
        {
            get { return (System.Convert.ToInt32(this.m_Row[18]) & 8) != 0; }
        }
        /// <summary>From SMAPFlags - has references in SMAP DB</summary>
        public bool HasReferencedConnections
        {
            get { return (System.Convert.ToInt32(this.m_Row[19]) & 8) != 0; }
        }
        /// <summary>Includes IPL references</summary>
        public bool HasNonDFTRefereces
        {
            // True when bit 1024 of column 19 is clear: a value of 1025 gives false, a value of 1
            // gives true.
            get { return (System.Convert.ToInt32(this.m_Row[19]) & 1024) == 0; }
        }
        public bool HasIpLinks
        {
            // Bit 2 of the link flags in column 18; HasIpRefereces tests the same bit in the
            // reference flags of column 19.
            get { return (Convert.ToInt32(m_Row[18]) & 2) != 0; }
        }
        public bool HasIpRefereces
        {
            get { return (Convert.ToInt32(m_Row[19]) & 2) != 0; }
        }
        #endregion

        #endregion

        #region SMAPFunctions
        /// <summary>Read the doc status from the SMAP DB</summary>
        public bool IsInDB()
        {
            // Only queries the ID for the current FilePath; neither ID nor the loaded flags are
            // changed.
            return DBDoc.Get_DocID_By_FilePath(FilePath) > 0;
        }
        public void DB_Read(Int32 ID_Doc)
        {
            // The old ID is kept so ID_Changed can be raised with it when loading this record
            // gives the document a different ID.
            Int32 idOld = ID;
            this.m_dbloaded = DBDoc.GetDoc(ID_Doc, this);
            if (ID != idOld && ID_Changed != null)
            {
                ID_Changed(idOld);
            }
        }
        public bool DB_Read_by_GUID(string docguid)
        {
            Int32 idOld = ID;
            // Same ID-change handling as DB_Read(Int32), but the loaded flag is also returned to
            // the caller.
            this.m_dbloaded = DBDoc.GetDoc_byGUID(docguid, this);
            if (ID != idOld && ID_Changed != null)
            {
                ID_Changed(idOld);
            }
            return m_dbloaded;
        }
        /// <summary>Read the doc status from the SMAP DB</summary>
        internal void DB_Read(string aFilePath)
        {
            // Loads by path without raising ID_Changed, even if the ID changes.
            this.m_dbloaded = DBDoc.GetDoc(aFilePath, this);
        }
        /// <summary>DB Read without Property conditions</summary>
        public void DB_Read()
        {
            this.m_dbloaded = DBDoc.GetDoc(FilePath, this);
        }
        /// <summary>Reads the doc record from SMAP DB</summary>
        public void DB_ReadPropVals(bool clearVals = true)
        {
            // Nothing is read for a document without a database ID; -1 as project means only the
            // document's own values are loaded.
            if (ID <= 0)
            { return; }
            DB_ReadPropValsCore(-1, clearVals);
            // Notifies property listeners after the values have been replaced or merged.
            onPropManValChange(0);
        }
        public void DB_ReadPropVals(int id_proj)
        {
            if (ID <= 0)
            { return; }
            DB_ReadPropValsCore(id_proj, true);
            onPropManValChange(0);
        }
        protected virtual void DB_ReadPropValsCore(int id_proj, bool clearVals)
        {
            if (clearVals)
            {
                // With clearVals the value dictionary is emptied first and the read does not
                // merge; without it the read merges into the existing values.
                this.Properties.vd.Clear();
            }

            AlleVia.SMAP.Base.I_ValArray x = Properties.vd;
            this.m_dbPropsDefLoaded = SMAP.Base.DB.DBProp.ReadDocProps(this.ID, ref x, !clearVals);
            // The ref parameter may hand back another instance, so the result is cast back to
            // ValsDict and reassigned.
            Properties.vd = (ValsDict)x;
            // File-loaded state follows the database result so callers do not re-read file
            // properties over these values.
            this.m_FilePropsloaded = this.m_dbPropsDefLoaded;
            // A negative project id is stored as 0, so -1 leaves ID_Prj at 0.
            Properties.ID_Prj = Math.Max(id_proj, 0);
            if (id_proj > 0)
            {
                x = Properties.vd;
                // Project-specific values are read after the document values, on top of them.
                SMAP.Base.DB.DBProp.ReadDocProjProps(this.ID, id_proj, ref x, !clearVals);
                Properties.vd = (ValsDict)x;
            }
        }
        /// <summary>Reads the doc record and the doc prop vals record from SMAP DB</summary>
        public void DB_ReadAll(bool clearPropVals = true)
        {
            // Database access is switched on first, then the record is read so ID is set before
            // the property read, which is skipped while ID is 0 or below.
            if (!DBCache.UseDB)
            {
                DBCache.UseDB = true;
            }
            DB_Read();
            DB_ReadPropVals(clearPropVals);
        }
        /// <summary>Write the doc record in SMAP DB</summary>
        internal virtual void DB_Write()
        {
            Int32 idOld = ID;
            // WriteDoc may assign a new ID on insert; ID_Changed then reports the previous ID.
            DBDoc.WriteDoc(this);
            if (ID != idOld && ID_Changed != null)
            {
                ID_Changed(idOld);
            }
        }
        /// <summary>Write the doc prop vals record in SMAP DB at the current database state conditions (based on attributed named with S. or NONSMAP.) </summary>
        public virtual void DB_Write_PropVals()
        {
            DuplicityException dbExpt = null;
            try
            {
                // A DuplicityException from Synchronize is held back so every reportable value is
                // still written; other exceptions propagate at once and nothing is written.
                Properties.Synchronize();
            }
            catch (DuplicityException e)
            {
                dbExpt = e;
            }

            // Marked as loaded before the writes, so the in-memory values count as database values
            // even if a write later fails.
            this.m_dbPropsDefLoaded = true;
            foreach (SMAP.Base.PropValTwin val in this.Properties)
            {
                // Only properties accepted by Document.IsReportableProp are written.
                if (Document.IsReportableProp(val.Name))
                {
                    SMAP.Base.DB.DBProp.WriteVal(this.ID, val, this.ID_Cat);
                }

            }

            // The category change is recorded after all values are written, then the held-back
            // duplicity error, if any, is rethrown.
            SMAP.Base.DB.Administrative.SetCatChange(ID_Cat);
            if (dbExpt != null)
            {
                throw dbExpt;
            }
        }
        /// <summary>Insert/Update of the document on SMAP DB</summary>
        public virtual void Synchronize()
        {
            // The ID before the write decides later whether onDocUpdated or onDocAdded is raised.
            var id = ID;
            if (!DBCache.UseDB)
            {
                DBCache.UseDB = true;
            }

            bool DBSyncCancel = false;
            DBDocument tempThis = this;
            // Handlers may set cancel; the cancel is honoured only when m_AfterGener is not set.
            if (BeforeRegistate != null)
            { BeforeRegistate(ref DBSyncCancel, ref tempThis); }
            if (DBSyncCancel && !m_AfterGener)
            { return; }

            // DB_Update returns false when the record is current or the file is missing, and the
            // method stops there.
            if (!DB_Update())
            {
                return;
            }

            // File properties are re-read when m_AfterGener is set or neither file nor database
            // properties are loaded; a failed read stops the method without writing.
            if ((m_AfterGener) | !(File_PropsLoaded | DB_PropsLoaded))
            {
                if (!File_ReadProps(true))
                {
                    return;
                }
            }
            ResolveUserProperty();
            // Priority 0 in a standard folder is refused: an existing record is deleted first, and
            // an exception is thrown in both cases after a warning is logged.
            if ((FileServer.IsStdFolder(FilePath) && (PriorityID == 0)))
            {
                if (ID > 0)
                {
                    DB_Delete();
                    Log.LogWarning(FilePath, LocalLRS.GetStr("dbaPriority0withDelete"));
                    throw new Exception("Priority 0, file deleted from DB during update");
                }

                Log.LogWarning(FilePath, LocalLRS.GetStr("dbaPriority0"));
                throw new Exception("Priority 0, file not added to DB");
            }
            // Failures while writing the record are logged and rethrown. The code after this checks ID > 0
            // to decide whether the property values and events still run.
            try
            {
                DB_Write();
            }
            catch (Exception e)
            {
                AlleVia.SMAP.Base.Log.LogWarning(FilePath, "Document record write failed   [" + e.ToString() + "] ");
                throw;
            }


            // An ID of 0 or below after the write means no record exists; in that case only the
            // ReadSEApps setting can still trigger AfterRegistrate.
            if (ID > 0)
            {
                // A DuplicityException from the property write is held back so that the loaded
                // flag, the AfterRegistrate event and the added/updated notice all happen first.
                // It is rethrown at the end. Any other failure is logged and rethrown at once.
                DuplicityException dbExpt = null;
                try
                {
                    DB_Write_PropVals(); // This is after DB write so we can have the autoupdate flag change to be overwritten with the proper one
                }
                catch (DuplicityException e)
                {
                    dbExpt = e;
                }
                catch (Exception e)
                {
                    SMAP.Base.Log.LogDebug("dbdocument.synchronize", e.Message);
                    throw;
                }
                this.m_dbloaded = true;
                if (AfterRegistrate != null)
                {
                    AfterRegistrate(this);
                }
                // Unchanged ID means an existing record was updated; a changed ID means one was
                // added.
                if (id == ID)
                {
                    DBDoc.onDocUpdated(this);
                }
                else
                {
                    DBDoc.onDocAdded(this);
                }
                if (dbExpt != null)
                {
                    throw dbExpt;
                }
            }
            else if (SMAP.Base.DB.Administrative.DBInfo.ReadSEApps)
            {
                if (AfterRegistrate != null)
                {
                    AfterRegistrate(this);
                }
            }
        }

        /// <summary> Updates custom values only. This way it is faster and will not create a cal to remove those props from the DB, will only update the current one if needed.</summary>
        public void DB_Update_PropVals()
        {
            // Custom props
            this.Properties.Synchronize();
            // Unlike DB_Write_PropVals, a DuplicityException from Synchronize is not held back,
            // values go through UpdateVal instead of WriteVal, and no category change is recorded.
            this.m_dbPropsDefLoaded = true;

            foreach (SMAP.Base.PropValTwin val in this.Properties)
            {
                if (Document.IsReportableProp(val.Name))
                {
                    SMAP.Base.DB.DBProp.UpdateVal(this.ID, val, this.ID_Cat);
                }
            }
        }
        /// <summary>Deletes the document on SMAP DB</summary>
        /// <param name="KillLinks">Delete related links on SMAP DB</param>
        public bool DB_Delete()
        {
            // The public overload always removes the related links as well.
            return DB_Delete(true);
        }
        internal bool DB_Delete(bool KillLinks)
        {
            // Returns false without any change when no database ID can be found for the document.
            if (!CheckDBload())
            { return false; }
            SMAP.Base.DB.DBDoc.RemoveDoc(ID, KillLinks);
            m_dbloaded = false;
            m_dbPropsDefLoaded = false;
            // ID -1 and cleared flags leave the instance in a not-in-database state;
            // OnAfterDBDelete then lets subclasses react.
            ID = -1;
            OnAfterDBDelete();
            return true;
        }
        protected virtual void OnAfterDBDelete() { }

        /// <summary>
        /// Switches database use on, resolves ID from FilePath unless the record is already loaded,
        /// and returns whether the ID is above 0.
        /// </summary>
        private bool CheckDBload(bool verbose = true)
        {
            if (!DBCache.UseDB)
            {
                DBCache.UseDB = true;
            }
            if (!DB_Loaded)
            {
                ID = SMAP.Base.DB.DBDoc.Get_DocID_By_FilePath(FilePath);
            }
            if (ID <= 0)
            { return false; }
            return true;
        }
        protected virtual bool DB_Update()
        {
            // An ID with no record is resolved from FilePath first so the following checks work on
            // the stored record.
            if (IDchange)
            { return true; }
            if (ID <= 0)
            {
                Int32 id = DBDoc.Get_DocID_By_FilePath(FilePath);
                if (id > 0)
                { this.ID = id; }
            }
            // Both FilePath and DisplayPath must exist; the non-short-circuit & checks both paths.
            if (!((FileServer.FileExists(FilePath)) & (FileServer.FileExists(DisplayPath()))))
            {
                // With the PFA setting, a missing file is reloaded from the database, logged as a
                // status change, stored as NOT_FOUND and announced; in every case false stops
                // Synchronize.
                if (SMAP.Base.Settings.PFA)
                {
                    SMAP.Base.DB.DBDoc.GetDoc(FilePath, this);
                    SMAP.Base.Log.LogInformation(FriendlyPath(), StatusResolver.GetStatus(StatusID) + " >> " + StatusResolver.GetStatus(SMAP.Base.STATUS.NOT_FOUND));
                    StatusID = SMAP.Base.STATUS.NOT_FOUND;

                    DBDoc.UpdateStatus(ID, Convert.ToInt32(StatusID));
                    OnDataChange(new EventArgs());
                    DBDoc.onDocUpdated(this);
                }
                return false;
            }
            if (this.ID > 0)
            {
                // A NOT_FOUND record whose file now exists skips the up-to-date test and falls
                // through to the new-document handling below.
                if (!(this.StatusID == SMAP.Base.STATUS.NOT_FOUND && FileServer.FileExists(FilePath)))
                {
                    // status == not found because it is a new version of a placeholder doc

                    if (DoNotCheckUpToDate)
                    { return true; }
                    // A write is needed only when the stored last-update time differs from the
                    // file's; DoNotCheckUpToDate forces it.
                    return !IsUpToDate();
                }
            }
            // else  DB not loaded or no ID

            if (m_dbPropsDefLoaded)
            {
                // Database property values are dropped so Synchronize sees nothing loaded and
                // re-reads properties from the file.
                m_FilePropsloaded = false;
                m_dbPropsDefLoaded = false;
                this.Properties.Clear();
            }
            return true;
        }

        // Checks whether the last modified time from the file is older then the one stored on DB.
        public bool IsUpToDate()
        {
            // Compares the last-modified time stored in the database with the file's, after
            // resolving ID and refreshing the file time.
            PrepareUpToDate();
            return IsUpToDateCore();
        }
        public bool IsUpToDateWithLinks()
        {
            // Runs the same steps as IsUpToDate.
            PrepareUpToDate();
            return IsUpToDateCore();
        }
        protected void PrepareUpToDate()
        {
            // An ID below 1 is looked up by FilePath first, so the comparison uses the stored
            // record.
            if (ID < 1)
            {
                ID = DBDoc.Get_DocID_By_FilePath(FilePath);
            }

            // The file time is reloaded unless the document is OPEN and already has a time; -1
            // means no time is loaded yet.
            if ((int)StatusID != (int)STATUS.OPEN || LastModified == -1)
            {
                LoadLastModifiedFromFile();
            }
        }
        protected bool IsUpToDateCore()
        {
            // Exact equality: any difference, earlier or later, counts as not up to date.
            return DBDoc.getLUDbyID(ID) == LastModified;
        }
        public void setUpdateTime()
        {
            PrepareUpToDate();

            // Stores the file's current time as the database time, so an immediate IsUpToDate
            // returns true.
            DBDoc.setLUDbyID(ID, LastModified);
        }

        public string CheckedOutTo()
        {
            // Both checkout queries go to FileServer by FilePath and do not touch the database.
            return FileServer.CheckedOutTo(FilePath);
        }
        public FileServer.CHECK_OUT_STATE CheckOutState()
        {
            return FileServer.CheckOutState(FilePath);
        }

        public override int ID
        {
            get { return base.ID; }
            set { base.ID = value; }
        }

        protected override void OnBeforeFileWrite(bool docChanged, bool linksChanged)
        {
            // Decided before the write: only a document that was unchanged and up to date gets its
            // stored time refreshed after the write, so saving the file alone does not make it
            // look outdated.
            mSetLUDAfterFW = !docChanged && IsUpToDate();
            mSetCLLUDAfterFW = !linksChanged;
            base.OnBeforeFileWrite(docChanged, linksChanged);
        }
        protected override void OnAfterFileWrite()
        {
            base.OnAfterFileWrite();
            if (mSetLUDAfterFW)
            {
                // Runs after the base write so the new file time is the one stored.
                this.setUpdateTime();
            }
        }

        #region Links

        /// <summary>Returns the links array, In DB way</summary>
        protected override SMAP.Base.I_LinkArray GetLinkArray()
        {
            // Link arrays are DBLinkArray instances; the casts in the link and reference walks
            // below depend on this.
            return new DBLinkArray();
        }
        /// <summary>Retuns a new Document array, In DB way</summary>
        protected override SMAP.Base.I_DocArray GetNewArray()
        {
            return new DBDocArray();
        }

        public int DB_ReadMainLinks(bool bForceRead = false)
        {
            // Uses a fresh document array, so documents are not shared with any other read.
            return DB_ReadMainLinks((SMAP.Base.I_SMAPDocArray)GetNewArray(), bForceRead);
        }
        public int DB_ReadMainLinks(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Returns -1 when the document is not in the database; otherwise the count of links
            // plus inter-part links, e.g. 3 links and 1 inter-part link give 4.
            if (!CheckDBload())
            { return -1; }

            // A forced read empties both collections and the cache flag so the database is queried
            // again.
            if (bForceRead)
            {
                this.Links.Clear();
                this.InterPLinks.Clear();
                m_LinksLoadedMain = false;
            }
            if (m_LinksLoadedMain)
            { return this.Links.Count() + this.InterPLinks.Count(); }

            DBDoc.GetLinkedFiles(this, DA);

            m_LinksLoadedMain = true;
            return this.Links.Count() + this.InterPLinks.Count();
        }
        /// <summary>Read all Links of this 3dDocument and calls DB_ReadAllLinks(W) for each link (Tree DB Graph)</summary>
        /// <returns>True for success</returns>
        public bool DB_ReadAllLinks(bool bForceRead = false)
        {
            // The document is added to the array first so that links pointing back to it resolve
            // to this entry.
            SMAP.Base.I_SMAPDocArray DA = (SMAP.Base.I_SMAPDocArray)GetNewArray();
            DA.Add(this);
            if (DB_ReadMainLinks(DA, bForceRead) == -1)
            { return false; }
            foreach (DBDocument W in (DBLinkArray)Links)
            {
                // Recursion descends only into children with no links yet, so a child that already
                // holds links is not expanded again.
                if (W.Links.Count() == 0)
                    DB_ReadAllLinks(W, DA, bForceRead);
            }
            DA = null;
            return true;
        }

        /// <summary>Read all Links of this 3dDocument and calls DB_ReadAllLinks(W) for each link (Tree DB Graph)</summary>
        /// <returns>True for success</returns>
        public bool DB_ReadAllLinks(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Adds this document only when the caller's array does not already hold its ID.
            if (!DA.Contains(ID))
            { DA.Add(this); }
            if (DB_ReadMainLinks(DA, bForceRead) == -1)
            { return false; }
            foreach (DBDocument W in (DBLinkArray)Links)
            {
                if (W.Links.Count() == 0)
                { DB_ReadAllLinks(W, DA, bForceRead); }
            }
            return true;
        }
        /// <summary>Read all links of a given 3dDocument and calls DB_ReadAllLinks for any links found (Tree DB-Graph)</summary>
        /// <returns>True for success</returns>
        protected bool DB_ReadAllLinks(DBDocument W, SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Each level reads its own links into the shared array, then recurses into children
            // that have no links yet.
            if (W.DB_ReadMainLinks(DA, bForceRead) == -1)
            { return false; }
            foreach (DBDocument L in (DBLinkArray)W.Links)
            {
                if (L.Links.Count() == 0)
                { DB_ReadAllLinks(L, DA, bForceRead); }
            }
            return true;
        }

        /// <summary>Read all Links of this 3dDocument and calls File_DB_ReadAllLinks(W) for each link</summary>
        /// <returns>True for success</returns>
        public bool File_DB_ReadAllLinks(bool bForceRead = false, bool bReadIPLinkLinks = false)
        {
            I_DocArray DA = GetNewDPArray();
            DA.Add(this);
            // The top-level call seeds a display array with this document and looks up children by
            // display path.
            return File_DB_ReadAllLinks(DA, new StringCollection(), bForceRead, true, bReadIPLinkLinks);
        }
        /// <summary>Read all links of this Document and any links found</summary>
        /// <returns>True for success</returns>
        public bool File_DB_ReadAllLinks(I_DocArray DA, bool bForceRead = false, bool bReadIPLinkLinks = false)
        {
            // Looks up linked documents by file path instead of display path.
            return File_DB_ReadAllLinks(DA, new StringCollection(), bForceRead, false, bReadIPLinkLinks);
        }
        public bool File_DB_ReadAllLinks(I_DocArray DA, StringCollection mainAsmColl, bool bForceRead, bool UseDisplayP, bool ReadIPLinkLinks)
        {
            bool retVal = false;
            // Documents whose display extension the CAD manager does not support, or active CAD
            // documents, are not read and give false.
            if (!SMAP.Base.Cad.CadServer.CADMan.IsExtensionSupported(DisplayExtension()) || m_CadActDoc)
            { return retVal; }

            // A full read that already included inter-part links is reused unless a forced read is
            // asked for.
            if (m_LinksLoadedAll && !bForceRead)
            { return true; }

            bool IsInDB = CheckDBload();

            this.Links.Clear();
            this.InterPLinks.Clear();
            if (IsInDB)
            {
                // Database records are used when present; otherwise links are read from the CAD
                // file itself.
                DBDoc.GetLinkedFiles(this, DA, UseDisplayP);
                retVal = true;
            }
            else
            {
                bool IsShattered = false, readFromVault = false;
                retVal = SMAP.Base.Cad.CadServer.CADMan.rvmGetMainLinks(this, false, false, DA, ref IsShattered, ref readFromVault);
                // A shattered link raises OnShatteredLink, and the handler can cancel the whole
                // read.
                if (IsShattered)
                {
                    bool CancelDocRead = false;
                    OnShatteredLink(this, ref CancelDocRead);
                    if (CancelDocRead)
                    { return false; }
                }
            }
            // When ChecklnkExist reports true for either collection, the method returns false
            // before the links are marked loaded.
            if (ChecklnkExist(this.Links))
            { return false; }
            if (ChecklnkExist(this.InterPLinks))
            { return false; }
            this.m_LinksLoadedMain = true;

            //Flat Design
            fdr_ReadLinkedLinks(Links, DA, bForceRead, mainAsmColl, UseDisplayP, ReadIPLinkLinks);
            if (ReadIPLinkLinks)
            {
                fdr_ReadLinkedLinks(InterPLinks, DA, bForceRead, mainAsmColl, UseDisplayP, ReadIPLinkLinks);
            }
            // Marked complete only when inter-part links were walked too, so a call without them
            // repeats the walk next time.
            m_LinksLoadedAll = ReadIPLinkLinks;
            return retVal;
        }

        protected void fdr_ReadLinkedLinks(SMAP.Base.I_LinkArray iL, I_DocArray DA, bool bForceRead, StringCollection mainAsmColl, bool bUseDisplayP, bool ReadIPLinkLinks)
        {
            DBDocument tmpDoc = null;
            string tmpPath = null;
            // Each link is looked up in DA under its display path or file path, matching how the
            // array was filled; the entry is cast to DBDocument.
            for (int i = 0; i <= iL.Count() - 1; i++)
            {
                if (bUseDisplayP)
                { tmpPath = ((I_DocDisplay)iL[i]).DisplayPath(); }
                else
                { tmpPath = iL[i].FilePath; }

                tmpDoc = (DBDocument)DA[tmpPath];
                // mainAsmColl records each file path already expanded, so a document shared by
                // several assemblies is walked once.
                if (!mainAsmColl.Contains(tmpDoc.FilePath))//Flat Design
                {
                    mainAsmColl.Add(tmpDoc.FilePath);
                    tmpDoc.File_DB_ReadAllLinks(DA, mainAsmColl, bForceRead, bUseDisplayP, ReadIPLinkLinks);
                }
            }
        }

        #endregion
        #region References

        public int DB_ReadMainReferences(bool bForceRead = false)
        {
            return DB_ReadMainReferences((SMAP.Base.I_SMAPDocArray)GetNewArray(), bForceRead);
        }
        public int DB_ReadMainReferences(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Same pattern as DB_ReadMainLinks: -1 when not in the database, else references plus
            // inter-part references, cached until a forced read.
            if (!CheckDBload())
            { return -1; }

            if (bForceRead)
            {
                this.References.Clear();
                this.IntPReferences.Clear();
                m_RefLoaded = false;
            }
            if (m_RefLoaded)
            { return this.References.Count() + this.IntPReferences.Count(); }

            DBDoc.GetReferecedFiles(this, DA);
            m_RefLoaded = true;
            return this.References.Count() + this.IntPReferences.Count();
        }

        /// <summary>
        /// Created lazily through GetLinkArray by the References and IntPReferences properties.
        /// </summary>
        protected SMAP.Base.I_SmapLinkArray m_References,
        /// <summary>
        /// m_IntRef is used to store the documents drafts
        /// </summary>
        m_IntRef;

        public SMAP.Base.I_SmapLinkArray References
        {
            get
            {
                if (m_References == null)
                {
                    m_References = (I_SmapLinkArray)GetLinkArray();
                }
                return m_References;
            }
        }
        public SMAP.Base.I_SmapLinkArray IntPReferences
        {
            get
            {
                if (m_IntRef == null)
                {
                    m_IntRef = (I_SmapLinkArray)GetLinkArray();
                }
                return m_IntRef;
            }
        }

        public bool DB_ReferencesLoaded
        {
            get { return m_RefLoaded; }
        }
        /// <summary>Read all References of this 3dDocument and calls DB_ReadAllReferences(W) for each reference (Tree DB Graph)</summary >
        /// <returns>True for success</returns>
        public bool DB_ReadAllReferences(bool bForceRead = false)
        {
            // Reads this document's references, then walks downward through each referenced
            // document's references.
            if (DB_ReadMainReferences(false) == -1)
            { return false; }
            foreach (DBDocument W in (DBLinkArray)this.References)
            {
                W.DB_ReadAllReferences(W, bForceRead);
            }

            return true;
        }
        /// <summary>Read all References of this 3dDocument and calls DB_ReadAllReferences(W) for each reference (Tree DB Graph)</summary>
        /// <returns>True for success</returns>
        public bool DB_ReadAllReferences(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Passes the shared array down so every level resolves referenced documents through
            // the same collection.
            if (DB_ReadMainReferences(DA, bForceRead) == -1)
            { return false; }
            foreach (DBDocument W in (DBLinkArray)this.References)
            {
                W.DB_ReadAllReferences(W, DA, bForceRead);
            }

            return true;
        }
        /// <summary>Read all connections of a given 3dDocument and calls DB_ReadAllReferences3d for any connections found (Tree Graph)</summary>
        /// <returns>True for success</returns>
        protected bool DB_ReadAllReferences(DBDocument W, bool bForceRead = false)
        {
            // Depth-first: reads W's references, then calls the same walk on each referenced
            // document.
            if (W.DB_ReadMainReferences(bForceRead) == -1)
            { return false; }
            foreach (DBDocument L in (DBLinkArray)W.References)
            {
                L.DB_ReadAllReferences(L, bForceRead);
            }

            return true;
        }
        /// <summary>Read all connections of a given 3dDocument and calls DB_ReadAllConnectionReferences for any connections found (Tree Graph)</summary>
        /// <returns>True for success</returns>
        protected bool DB_ReadAllReferences(DBDocument W, SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            if (W.DB_ReadMainReferences(DA, bForceRead) == -1)
            { return false; }
            foreach (DBDocument L in (DBLinkArray)W.References)
            {
                L.DB_ReadAllReferences(L, DA, bForceRead);
            }

            return true;
        }

        #endregion
        #region Links = Parents (legacy...)


        /// <summary>
        /// Created on first access, so the property never returns null.
        /// </summary>
        public SMAP.Base.I_SmapLinkArray ConnectionLinks
        {
            get
            {
                if (m_ConnLinks == null)
                {
                    m_ConnLinks = (I_SmapLinkArray)GetLinkArray();
                }
                return m_ConnLinks;
            }
        }
        public SMAP.Base.I_SmapLinkArray ConnectionReferences
        {
            get
            {
                if (m_ConnRefs == null)
                {
                    m_ConnRefs = (I_SmapLinkArray)GetLinkArray();
                }
                return m_ConnRefs;
            }
        }

        protected SMAP.Base.I_SmapLinkArray m_Links,
        m_ConnLinks,
        m_ConnRefs;

        protected bool m_ConnLinksLoaded,
            m_ConnRefsLoaded;
        /// <summary>Read the Connection Links of this document linked group from DB</summary>
        public int DB_ReadMainConnectionLinks(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Counts connection links only; the cache flag and bForceRead behave as in
            // DB_ReadMainLinks.
            if (!CheckDBload())
            { return -1; }
            if (bForceRead)
            {
                this.ConnectionLinks.Clear();
                m_ConnLinksLoaded = false;
            }
            if (m_ConnLinksLoaded)
            { return this.ConnectionLinks.Count(); }

            DBDoc.GetLinkedConnections(this, DA);
            m_ConnLinksLoaded = true;
            return this.ConnectionLinks.Count();
        }
        /// <summary>Read the Connection References of this document linked group from DB</summary>
        public int DB_ReadMainConnectionReferences(SMAP.Base.I_SMAPDocArray DA, bool bForceRead = false)
        {
            // Same pattern for connection references, with its own cache flag.
            if (!CheckDBload())
            { return -1; }
            if (bForceRead)
            {
                this.ConnectionReferences.Clear();
                m_ConnRefsLoaded = false;
            }
            if (m_ConnRefsLoaded)
            { return this.ConnectionReferences.Count(); }

            DBDoc.GetReferencedConnections(this, DA);
            m_ConnRefsLoaded = true;
            return this.ConnectionReferences.Count();
        }

        #endregion
        #region Physical UI Data

        /// <summary>Write all parents of this 3dDocument with CAD.Active/ObjectID_3D</summary>
        public void DB_UpdateMainLinks()
        {
        }

        public void DB_ReadFlags()
        {
            SMAP.Base.DB.DBDoc.ReadDocFlags(this);
        }

        #endregion

        #region Connections

        public void AddConnections(SMAP.Base.I_DocArray connDocs, List<string> errFiles = null)
        {
            // Each entry's value is taken as a Document; a link is saved only when TestDBInsert
            // accepts it, otherwise its display path goes to errFiles if a list was passed.
            foreach (DictionaryEntry d in connDocs)
            {
                SMAP.Document.Document pConDoc = (SMAP.Document.Document)d.Value;
                SMAPLink sLnk = new SMAPLink((SMAP.Document.Document)this, pConDoc, SMAP.Base.LinkType.CONNECTION);
                if (sLnk.TestDBInsert())
                    sLnk.Save();
                else if (errFiles != null)
                    errFiles.Add(pConDoc.DisplayPath());
            }
        }

        public void RemoveConnection(SMAP.Document.Document doc)
        {
            // Builds the same CONNECTION link as AddConnections, so the pair identifies the link
            // to delete.
            SMAPLink sLnk = new SMAPLink((SMAP.Document.Document)this, doc, SMAP.Base.LinkType.CONNECTION);
            sLnk.Delete();
        }

        public bool TestAddConnections(SMAP.Base.I_DocArray connDocs, List<string> errFiles = null)
        {
            foreach (DictionaryEntry d in connDocs)
            {
                SMAP.Document.Document pConDoc = (SMAP.Document.Document)d.Value;
                SMAPLink sLnk = new SMAPLink((SMAP.Document.Document)this, pConDoc, SMAP.Base.LinkType.CONNECTION);
                // Without errFiles the first insertable link returns true; with errFiles every
                // document is tested and its failures listed.
                if (sLnk.TestDBInsert())
                {
                    if (errFiles != null)
                        continue;
                    return true; //If detailed is not needed and cursory is enough stop on first true.
                }
                else if (errFiles != null)
                    errFiles.Add(pConDoc.DisplayPath());
            }
            // True when at least one document can be inserted: 3 documents with 1 failure give 3 >
            // 1. The comparison includes entries already in errFiles, so pass an empty list.
            if (errFiles != null)
                return (connDocs.Count > errFiles.Count);
            return false;
        }

        #endregion

        #region Cleaning

        public void DisposeLinksRefs()
        {
            // Links, inter-part links and references are disposed before their collections are
            // cleared.
            foreach (DBDocument W in this.Links)
            {
                W.Dispose();
            }
            foreach (DBDocument W in this.InterPLinks)
            {
                W.Dispose();
            }
            foreach (DBDocument W in this.References)
            {
                W.Dispose();
            }

            this.References.Clear();
            this.Links.Clear();
            this.InterPLinks.Clear();
        }

        #endregion

        #region DBDetailes

        protected override SMAP.Base.I_DocArray GetNewDPArray()
        {
            // Display arrays used by File_DB_ReadAllLinks are DBDisplayArray instances.
            return new DBDisplayArray();
        }
        public override string DisplayPriority()
        {
            // The display text comes from the cached priority table for PriorityID.
            return DBCache.Priorities.GetPriorityStr(this.PriorityID);
        }
        public override String DisplayRevision()
        {
            // Revision is shown as "?" for documents not in the database, modified or not found.
            if ((this.StatusID == SMAP.Base.STATUS.NOT_IN_DB)
                | (this.StatusID == SMAP.Base.STATUS.MODIFLED)
                | (this.StatusID == SMAP.Base.STATUS.NOT_FOUND))
                return "?";
            return Revision.Major.ToString();
        }
        public override string DisplayVersion()
        {
            // OPEN and OUTDATED show the full version; other known states show only the major
            // number.
            switch (StatusID)
            {
                case SMAP.Base.STATUS.NOT_IN_DB:
                case SMAP.Base.STATUS.MODIFLED:
                case SMAP.Base.STATUS.NOT_FOUND:
                    return "?";
                case SMAP.Base.STATUS.OPEN:
                case SMAP.Base.STATUS.OUTDATED:
                    return GUIDVer.Version.ToString();
                default:
                    return GUIDVer.Version.Major.ToString();
            }
        }
        public override string ViewPath()
        {
            // An OPEN document is shown by its source path, others by FilePath or FileServer's
            // display path.
            if (StatusID == STATUS.OPEN)
            { return this.SourceFP; }
            else
            { return this.FilePath; }
        }
        public override string FriendlyPath()
        {
            if (StatusID == STATUS.OPEN)
            { return this.SourceFP; }
            else
            { return FileServer.GetDisplayPath(this.FilePath); }
        }

        #endregion

        public virtual DBDocument ReregActDoc
        {
            get
            {
                // Each get returns a new empty document; subclasses can override to supply their
                // own type.
                return new DBDocument();
            }
        }

        public void DB_Update_Virt_Props()
        {
            // Resolves ID by path; a document not in the database is skipped.
            if (ID <= 0)
            { ID = DBDoc.Get_DocID_By_FilePath(FilePath); }
            if (ID <= 0)
            { return; }
            LoadVirtualProps(false);
            foreach (SMAP.Base.PropValTwin val in this.Properties)
            {
                // Only virtual-class properties are updated, then the category change is recorded.
                if (val.SmapTyp == PROP_CLASS.VIRTUAL)
                {
                    SMAP.Base.DB.DBProp.UpdateVal(this.ID, val, this.ID_Cat);
                }
            }
            SMAP.Base.DB.Administrative.SetCatChange(ID_Cat);
        }
        public void DB_Update_File_Props()
        {
            if (ID <= 0)
            { ID = DBDoc.Get_DocID_By_FilePath(FilePath); }
            if (ID <= 0)
            { return; }
            LoadVirtualProps(false);
            // Non-SMAP property rows are removed before the full write, so properties that no
            // longer exist do not stay behind. Write errors are logged and rethrown.
            DBDoc.RemoveDocPropertiesNONSMAP(ID, ID_Cat);
            try
            {
                DB_Write_PropVals();
            }
            catch (Exception e)
            {
                SMAP.Base.Log.LogDebug("DBDocument.DB_Update_All_Props", e.ToString());
                throw;
            }
        }
        public override bool IsInvisibleChar(int id_prop)
        {
            // True only when the category/property pair exists in the cache and its definition is
            // marked hidden.
            return DBCache.CatProp.Contains(ID_Cat, id_prop) && ((SMAPPropDef)DBCache.CatProp[ID_Cat, id_prop]).IsHidden;
        }
        #endregion

        #region enum and structs

        #region Former SharedCorePowerProxies

        /// <summary>
        /// Per-document status and split/merge state kept next to the database record and separate
        /// from it.
        /// </summary>
        public class PowerInformation
        {
            public enum DocumentTypes
            {
                Link = 0,
                RefDraft = 1,
                Connection = 2
            }

            private AlleVia.SMAP.Base.INTERPARTLINK_STATUS m_interPartLinkStatus;
            public AlleVia.SMAP.Base.INTERPARTLINK_STATUS InterPartLinkStatus
            {
                get
                { return m_interPartLinkStatus; }
                set
                { m_interPartLinkStatus = value; }
            }

            public PowerInformation()
            {
                // The row collections start empty and the user-document references start null.
                pRows = new IntegerCollection();
                pILinkRows = new PowerInfoCollection();
                pIRefRows = new PowerInfoCollection();
                pUserDocBackUp = null;
                pUserDocDoubleDFT = null;
            }

            #region SubClasses
            public class IntegerCollection : System.Collections.CollectionBase
            {
                public int this[int Index]
                {
                    // Values are stored as objects and converted back with Convert.ToInt32 on
                    // read.
                    get { return System.Convert.ToInt32(base.List[Index]); }
                    set { base.List[Index] = value; }
                }
                public int Add(int Value)
                {
                    return base.List.Add(Value);
                }

            }
            public class PowerInfoCollection : System.Collections.CollectionBase
            {
                public PowerInformation this[int Index]
                {
                    get { return (PowerInformation)base.List[Index]; }
                    set { base.List[Index] = value; }
                }
                public int Add(PowerInformation Value)
                {
                    return base.List.Add(Value);
                }
            }
            #endregion

            #region Variables
            private UserDocument pUserDocBackUp;
            private UserDocument pUserDocDoubleDFT;
            private SMAP.Base.ADVANCED_STATUS eStatus;
            private string sOrgStream,
                sDisplStatus,
                sOriginFileName,
                sLastVerFileName;
            private bool bChecked,
                bOrgIsLoaded,
                bSplited,
                bCompleted,
                bDisabled,
                bIsRefDraft,
                bIsConnection,
                bOrgIsChanged,
                bOutOfDate;
            private IntegerCollection pRows;
            private PowerInfoCollection pILinkRows; // (LocatedInTPs)List of type TP_InterPartLinks_IT - Doc as parents   ___ pLinkRows in DBUpgD_2010 (VLDocument.cs)
            private PowerInfoCollection pIRefRows; // (BlockingTPs)List of type TP_InterPartLinks_IT - Doc as References ___ pRefRows in DBUpgD_2010 (VLDocument.cs)

            #endregion
            #region Properties

            public UserDocument UserDocBackUp
            {
                get { return pUserDocBackUp; }
                set { pUserDocBackUp = value; }
            }
            public SMAP.Base.ADVANCED_STATUS Status
            {
                get { return eStatus; }
            }
            public string DisplayStatus
            {
                get
                {
                    return sDisplStatus;
                }
            }
            public bool DocumentIsDisabled
            {
                get
                {
                    return bDisabled;
                }
                set { bDisabled = value; }
            }
            public string OrganizerStream
            {
                get { return sOrgStream; }
                set { sOrgStream = value; }
            }
            public bool Checked
            {
                get { return bChecked; }
                set { bChecked = value; }
            }
            public bool OrganizerIsLoaded
            {
                get { return bOrgIsLoaded; }
                set { bOrgIsLoaded = value; }
            }
            public bool OrganizerIsChanged
            {
                get { return bOrgIsChanged; }
                set { bOrgIsChanged = value; }
            }
            public bool PartsAreSplited
            {
                get { return bSplited; }
                set { bSplited = value; }
            }
            public bool ActionCompleted
            {
                get { return bCompleted; }
                set { bCompleted = value; }
            }
            public IntegerCollection ConnectedRows
            {
                get { return pRows; }
                set { pRows = value; }
            }
            public PowerInfoCollection ILinkRows
            {
                get { return pILinkRows; }
                set { pILinkRows = value; }
            }
            public PowerInfoCollection IRefRows
            {
                get { return pIRefRows; }
                set { pIRefRows = value; }
            }
            public bool IsReferencedDraft
            {
                get { return bIsRefDraft; }
                set { bIsRefDraft = value; }
            }
            public bool IsSMAPConnection
            {
                get { return bIsConnection; }
                set { bIsConnection = value; }
            }
            public string OriginFileName
            {
                get { return sOriginFileName; }
                set { sOriginFileName = value; }
            }
            public bool DocumentIsOutOfDate
            {
                get { return bOutOfDate; }
                set { bOutOfDate = value; }
            }
            public UserDocument DoubleDraftDoc
            {
                get { return pUserDocDoubleDFT; }
                set { pUserDocDoubleDFT = value; }
            }
            public string LastVersionFileName
            {
                get { return sLastVerFileName; }
                set { sLastVerFileName = value; }
            }
            public DocumentTypes DocumentType
            {
                get
                {
                    // A referenced draft wins over a connection; a document with neither flag
                    // counts as a link.
                    if (bIsRefDraft)
                    { return DocumentTypes.RefDraft; }
                    else if (bIsConnection)
                    { return DocumentTypes.Connection; }
                    else
                    { return DocumentTypes.Link; }
                }
            }

            #region Plant Infra

            [System.ComponentModel.DefaultValue(FileDocument.PowerPipType.None)]
            public PowerPipType PipingType
            {
                get { return ePipType; }
                set { ePipType = value; }
            }

            public bool IsPipingObject
            {
                get
                {
                    // Tests the integer value of the piping type against bounds 1 and 4 through
                    // GeneralBase.IsInRange.
                    return SMAP.Base.GeneralBase.IsInRange((int)ePipType, 1, 4);
                }
            }
            public bool IsPipingDocument
            {
                get
                {
                    return ePipType == PowerPipType.PTDocument;
                }
            }
            private PowerPipType ePipType = PowerPipType.None;
            #endregion

            #endregion

            #region Methods


            /// <summary>
            /// Maps a database status to an advanced status; unlisted statuses from
            /// REG_REFERENCE_DRAW to REG_REFERENCE_DRAW + 16 inclusive become Completed, e.g.
            /// REG_REFERENCE_DRAW + 5, and any others become Obsolete.
            /// </summary>
            public static SMAP.Base.ADVANCED_STATUS GetAdvancedStatus(SMAP.Base.STATUS status)
            {
                switch (status)
                {
                    case SMAP.Base.STATUS.IN_WORK:
                        return SMAP.Base.ADVANCED_STATUS.InWork;
                    case SMAP.Base.STATUS.OUTDATED:
                        return SMAP.Base.ADVANCED_STATUS.NonUpdate;
                    case SMAP.Base.STATUS.OVERDRAFT_31K:
                        return SMAP.Base.ADVANCED_STATUS.Missing;
                    case SMAP.Base.STATUS.NOT_FOUND:
                        return SMAP.Base.ADVANCED_STATUS.Other;
                    case SMAP.Base.STATUS.OPEN:
                        return SMAP.Base.ADVANCED_STATUS.NonUpdate;
                    case SMAP.Base.STATUS.NSTD_FOLDER:
                        return SMAP.Base.ADVANCED_STATUS.ReadyForUpdate;
                    case SMAP.Base.STATUS.MODIFLED:
                        return SMAP.Base.ADVANCED_STATUS.Obsolete;
                    case SMAP.Base.STATUS.OLD_VERSION:
                        return SMAP.Base.ADVANCED_STATUS.ReadyForUpdate;
                    default:
                        if (Convert.ToInt32(status) >= Convert.ToInt32(SMAP.Base.STATUS.REG_REFERENCE_DRAW) &
                            Convert.ToInt32(status) <= Convert.ToInt32(SMAP.Base.STATUS.REG_REFERENCE_DRAW) + 16)
                        { return SMAP.Base.ADVANCED_STATUS.Completed; }
                        return SMAP.Base.ADVANCED_STATUS.Obsolete;
                }
            }
            public void SetStatus(SMAP.Base.STATUS eDBStatus, string sDisplayStatus)
            {
                // Same mapping as GetAdvancedStatus, except OLD_VERSION has no case here and goes
                // through the range check, and an unmatched status outside the range leaves
                // eStatus unchanged.
                switch (eDBStatus)
                {
                    case SMAP.Base.STATUS.IN_WORK:
                        eStatus = SMAP.Base.ADVANCED_STATUS.InWork;
                        break;
                    case SMAP.Base.STATUS.OUTDATED:
                        eStatus = SMAP.Base.ADVANCED_STATUS.NonUpdate;
                        break;
                    case SMAP.Base.STATUS.OVERDRAFT_31K:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Missing;
                        break;
                    case SMAP.Base.STATUS.NOT_FOUND:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Other;
                        break;
                    case SMAP.Base.STATUS.OPEN:
                        eStatus = SMAP.Base.ADVANCED_STATUS.NonUpdate;
                        break;
                    case SMAP.Base.STATUS.NSTD_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.ReadyForUpdate;
                        break;
                    case SMAP.Base.STATUS.MODIFLED:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Obsolete;
                        break;
                    default:
                        if (Convert.ToInt32(eDBStatus) >= Convert.ToInt32(SMAP.Base.STATUS.REG_REFERENCE_DRAW) &
                            Convert.ToInt32(eDBStatus) <= Convert.ToInt32(SMAP.Base.STATUS.REG_REFERENCE_DRAW) + 16)
                        { eStatus = SMAP.Base.ADVANCED_STATUS.Completed; }
                        break;
                }
                // The display text is stored whatever branch was taken.
                sDisplStatus = sDisplayStatus;

            }
            public void SetStatus(SMAP.Base.FileServer.FileSMAPLocations eFileLocation, string sDisplayStatus)
            {
                // Location-based status; a location not listed leaves eStatus unchanged.
                switch (eFileLocation)
                {
                    #region Gray Area Set
                    case SMAP.Base.FileServer.FileSMAPLocations.OLD_VER_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.ReadyForUpdate;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.OLD_VER_STD_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.UpdatedToStd;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.BOUND_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Other;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.NOT_BOUND_STD_FOLDER:
                    case SMAP.Base.FileServer.FileSMAPLocations.UNSORTED_STD_FOLDER:
                    case SMAP.Base.FileServer.FileSMAPLocations.STD_MODEL_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Completed;
                        break;
                    #endregion
                    case SMAP.Base.FileServer.FileSMAPLocations.NSTD_MODELL_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.NonUpdate;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.WORK_FOLDER:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Obsolete;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.TMP_FOLDERS:
                        eStatus = SMAP.Base.ADVANCED_STATUS.InWork;
                        break;
                    case SMAP.Base.FileServer.FileSMAPLocations.NOT_FOUND:
                        eStatus = SMAP.Base.ADVANCED_STATUS.Missing;
                        break;
                }
            }
            public void SetPropsForSplit()
            {
                // Requires UserDocBackUp to be set; state is copied from its PowerInfo, with the
                // organizer state reset and the split flag set.
                eStatus = pUserDocBackUp.PowerInfo.Status;
                sDisplStatus = pUserDocBackUp.PowerInfo.DisplayStatus;
                bDisabled = pUserDocBackUp.PowerInfo.DocumentIsDisabled;
                sOrgStream = "";
                bChecked = pUserDocBackUp.PowerInfo.Checked;
                bOrgIsLoaded = false;
                bOrgIsChanged = false;
                bSplited = true;
                bCompleted = pUserDocBackUp.PowerInfo.ActionCompleted;
                bOutOfDate = pUserDocBackUp.PowerInfo.DocumentIsOutOfDate;
                pUserDocDoubleDFT = pUserDocBackUp.PowerInfo.DoubleDraftDoc;
                sLastVerFileName = pUserDocBackUp.PowerInfo.LastVersionFileName;
                bIsRefDraft = pUserDocBackUp.PowerInfo.IsReferencedDraft;
                bIsConnection = pUserDocBackUp.PowerInfo.IsSMAPConnection;
                // The row collections are assigned, not copied, so both objects share the same
                // collection instances afterwards.
                pILinkRows = pUserDocBackUp.PowerInfo.ILinkRows;
                pIRefRows = pUserDocBackUp.PowerInfo.IRefRows;
                ePipType = pUserDocBackUp.PowerInfo.PipingType; // Preserve the Plant Infra information.
            }
            public void SetPropsForMerge()
            {
                // Resets the organizer state, clears the split flag and marks the document as
                // checked.
                sOrgStream = "";
                bChecked = true;
                bOrgIsLoaded = false;
                bOrgIsChanged = false;
                bSplited = false;
            }

            #endregion
        }

        #endregion

        /// <summary>Contains event info</summary>
        public class DocumentEventArgs
            : EventArgs
        {
            public DocumentEventArgs() { }
            /// <summary>
            /// Carries the document the event refers to; the parameterless form leaves it null.
            /// </summary>
            public DocumentEventArgs(DBDocument document)
                : this()
            {
                this.mDoc = document;
            }

            protected DBDocument mDoc;
            /// <summary>Gets the doc associated to event</summary>
            public DBDocument Document
            {
                get { return this.mDoc; }
            }
        }
        /// <summary>Contains Cancellable event info</summary>
        public class DocumentCancelEventArgs
            : DocumentEventArgs
        {
            public DocumentCancelEventArgs() { }
            public DocumentCancelEventArgs(DBDocument document)
                : base(document) { }

            protected bool mCancel;
            /// <summary>
            /// Handlers set this to ask the raiser to stop the action.
            /// </summary>
            public bool Cancel
            {
                get { return this.mCancel; }
                set { this.mCancel = value; }
            }
        }

        /// <summary>Represents the method that will handle <see cref="DocumentEventArgs"/> events</summary>
        public delegate void DocumentEventHandler(object sender, DocumentEventArgs e);
        /// <summary>Represents the method that will handle <see cref="DocumentCancelEventArgs"/> events</summary>
        public delegate void DocumentCancelEventHandler(object sender, DocumentCancelEventArgs e);

        #endregion

        /// <summary>
        /// Raised by DB_Read(Int32), DB_Read_by_GUID and DB_Write with the previous ID when the
        /// document's ID changes.
        /// </summary>
        public event SMAP.Base.ID_ChangedEventHandler ID_Changed;
        /// <summary>
        /// Handlers get the cancel flag and the document by reference; Synchronize honours the
        /// cancel only when m_AfterGener is not set.
        /// </summary>
        public delegate void BeforeRegistateEventhandler(ref bool cancel, ref DBDocument sender);
        public event BeforeRegistateEventhandler BeforeRegistate;
        /// <summary>
        /// Raised by Synchronize after a successful record and property write, or when no record
        /// exists but the ReadSEApps setting is on.
        /// </summary>
        public delegate void AfterRegistrateEventHandler(DBDocument sender);
        public event AfterRegistrateEventHandler AfterRegistrate;

        #region UpToDate

        /// <summary>
        /// When true, DB_Update treats an existing record as needing a write without comparing
        /// update times.
        /// </summary>
        public bool DoNotCheckUpToDate { get { return m_DoNotCheckUpToDate; } set { m_DoNotCheckUpToDate = value; } }
        protected bool m_DoNotCheckUpToDate = false;

        #endregion
    }
}
