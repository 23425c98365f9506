using AlleVia.Base;
using AlleVia.SMAP.Base.Unicad;
using SolidEdge.Draft.Interop;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Linq;
using System.Threading;

namespace AlleVia.SMAP.Base.Cad
{
    public partial class SolidEdge : BaseCad
    {
        #region Document Open Params

        /// <summary>
        /// Returns the value of the document open parameter UOP_DOCUMENT_PARAMS
        /// </summary>
        private bool getDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS param, int AssociatedAppIndex)
        {
            // Only application index 0 is handled; any other index returns false without querying.
            bool bRes = false;
            if (AssociatedAppIndex == 0) // Solid Edge
            {
                bRes = oUnicad.GetOpenDocumentParams(param);
            }
            return bRes;
        }

        /// <summary>
        /// Sets the value of the document open parameter UOP_DOCUMENT_PARAMS
        /// </summary>
        public void SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS param, int AssociatedAppIndex, bool Value)
        {
            // Only application index 0 is handled; other indexes are ignored.
            if (AssociatedAppIndex == 0) // Solid Edge
            {
                oUnicad.SetOpenDocumentParams(param, Value);
            }
        }

        #endregion

        #region IStdCAD

        /// <summary>
        /// Returns the CAD document type of the Active document
        /// </summary>
        public override CAD_Doc_Type DocumentType()
        {
            return DocumentType(-1);
        }

        /// <summary>
        /// Returns the CAD document type of the indexed document
        /// </summary>
        public override CAD_Doc_Type DocumentType(int Index)
        {
            CAD_Doc_Type iRes = CAD_Doc_Type.CAD_DOC_UNKNOWN;

            // Index -1 means the active document; any index larger than the open document count,
            // or having no documents open, gives CAD_DOC_UNKNOWN.
            if (oUnicad.CADAppCOMObject != null && ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).Documents.Count > 0 && Index <= ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).Documents.Count)
            {
                object oDoc = null;
                if (Index == -1)
                {
                    oDoc = ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).ActiveDocument;
                }
                else
                {
                    oDoc = ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).Documents.Item(Index);
                }
                // Synchronous and ordinary variants of the same kind map to one result, so callers
                // cannot tell them apart from this value.
                switch (Unicad.SEObjectFunctions.GetDocumentType(oDoc))
                {
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igAssemblyDocument:
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncAssemblyDocument:
                        iRes = CAD_Doc_Type.CAD_DOC_ASSY;
                        break;
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igDraftDocument:
                        iRes = CAD_Doc_Type.CAD_DOC_DRAFT;
                        break;
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igPartDocument:
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncPartDocument:
                        iRes = CAD_Doc_Type.CAD_DOC_PART;
                        break;
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSheetMetalDocument:
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncSheetMetalDocument:
                        iRes = CAD_Doc_Type.CAD_DOC_SHEETMETAL;
                        break;
                    case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igWeldmentDocument:
                        iRes = CAD_Doc_Type.CAD_DOC_WELDMENT;
                        break;
                    default:
                        iRes = CAD_Doc_Type.CAD_DOC_UNKNOWN;
                        break;
                }
            }

            return iRes;
        }

        /// <summary>
        /// Returns the file extensions corresponding to the specified document type
        /// </summary>
        public override string GetFileExtension(CAD_Doc_Type sTypeOfFile)
        {
            string strRes = null;
            strRes = "";
            switch (sTypeOfFile)
            {
                case CAD_Doc_Type.CAD_DOC_DRAFT:
                    {
                        strRes = "DFT";
                        break;
                    }

                case CAD_Doc_Type.CAD_DOC_ASSY:
                    {
                        strRes = "ASM";
                        break;
                    }

                case CAD_Doc_Type.CAD_DOC_PART:
                    {
                        strRes = "PAR";
                        break;
                    }

                case CAD_Doc_Type.CAD_DOC_SHEETMETAL:
                    {
                        strRes = "PSM";
                        break;
                    }

                case CAD_Doc_Type.CAD_DOC_WELDMENT:
                    {
                        strRes = "PWD";
                        break;
                    }

                case CAD_Doc_Type.CAD_DOC_ALL:
                    {
                        // CAD_DOC_ALL returns all extensions separated by single spaces, in the
                        // order DFT, ASM, PAR, PSM, PWD; any type not listed returns an empty
                        // string.
                        strRes = "DFT ASM PAR PSM PWD";
                        break;
                    }
            }

            return strRes;
        }

        /// <summary>
        /// Returns True if the file belongs to a Draft Document
        /// </summary>
        public override bool IsDraft(string sFileName)
        {
            // Upper-casing the extension makes the check case-insensitive, so "a.dft" and "A.DFT"
            // both count as drafts.
            return Strings.UCase(FileServer.GetExtensionName(sFileName)) == "DFT";
        }

        /// <summary>
        /// Returns True if the file belongs to an Assembly Document
        /// </summary>
        public override bool IsAssembly(string sFileName)
        {
            return Strings.UCase(FileServer.GetExtensionName(sFileName)) == "ASM";
        }

        /// <summary>
        /// Returns a collection with the file extensions supported by the CAD library.
        /// </summary>
        public override Collection GetCadDocFilter()
        {
            Collection vReturn = new Collection();
            foreach (string s in strExtSupp)
            {
                // Each extension is added with itself as key, so a duplicate entry in strExtSupp
                // would make Add throw.
                vReturn.Add(s, s);
            }

            return vReturn;
        }

        /// <summary>
        /// returns True if the file is locked by the CAD application
        /// </summary>
        public override bool Locked(string strDFTPath)
        {
            // On the file system the file's lock is checked; in a vault, being checked out counts
            // as locked; any other storage is reported as unlocked.
            switch (FileServer.GetFileSystem(strDFTPath))
            {
                case FILE_SYSTEM.LOCAL:
                    {
                        return FileServer.IsLocked(strDFTPath);
                    }

                case FILE_SYSTEM.MANAGED:
                    {
                        return FileServer.CheckOutState(strDFTPath) == FileServer.CHECK_OUT_STATE.CHK_OUT_ME;
                    }

                default:
                    {
                        return false;
                    }
            }
        }

        /// <summary>
        /// Close the CAD application
        /// </summary>
        public override void Quit()
        {
            oUnicad.CloseCADApplication();
        }

        /// <summary>
        /// Gets/sets whether the CAD application will display the CAD alerts messages
        /// </summary>
        public override bool DisplayAllerts
        {
            get
            {
                return oUnicad.CADAppDisplayAlerts;
            }

            set
            {
                oUnicad.CADAppDisplayAlerts = value;
            }
        }

        /// <summary>
        /// returns a collection with all the background sheets for the specified DFT document
        /// </summary>
        public override Collection ActiveDFTGetBackgroundsNames(int IndexDoc)
        {
            Section vSection = null;
            Collection vColRes = new Collection();
            // Index 0 selects the active document; any index above the open document count returns
            // an empty collection without touching the application.
            if (IndexDoc <= oUnicad.CADAppDocumentsCount)
            {
                object vDFT = null;
                if (IndexDoc == 0)
                {
                    vDFT = oUnicad.ActiveDocument;
                }
                else
                {
                    vDFT = oUnicad.GetDocumentCOMObjectByIndex(IndexDoc);
                }
                if (vDFT is global::SolidEdge.Draft.Interop.DraftDocument)
                {
                    try
                    {
                        // Draft sections are looked up by the name "Backgrounds" first; when that
                        // throws, position 2 is tried, and if that also fails the section stays
                        // null and an empty collection is returned.
                        vSection = ((global::SolidEdge.Draft.Interop.DraftDocument)vDFT).Sections.Item("Backgrounds");
                    }
                    catch (Exception)
                    {
                        try
                        {
                            vSection = ((global::SolidEdge.Draft.Interop.DraftDocument)vDFT).Sections.Item(2);
                        }
                        catch
                        {
                        }
                    }

                    if (vSection is object)
                    {
                        // Sheet collections in the CAD API are 1-based, so the loop runs from 1
                        // through Count inclusive.
                        for (int i = 1, loopTo = vSection.Sheets.Count; i <= loopTo; i++)
                            vColRes.Add(vSection.Sheets.Item(i).Name);
                    }
                }
            }

            return vColRes;
        }

        /// <summary>
        /// returns a collection with all the background sheets for the active DFT document
        /// </summary>
        public override Collection ActiveDFTGetActBackgroundsNames()
        {
            return ActiveDFTGetBackgroundsNames(0);
        }

        /// <summary>
        /// returns a collection with all the working sheets for the active DFT document
        /// </summary>
        public override Collection ActiveDFTGetActWorkingsNames()
        {
            Section vSection = null;
            Collection vColRes = new Collection();
            var vDoc = oUnicad.ActiveDocument;
            if (vDoc is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                try
                {
                    // Same name-then-position lookup as for backgrounds, using "Section1" and
                    // position 1 for the working sheets.
                    vSection = ((global::SolidEdge.Draft.Interop.DraftDocument)vDoc).Sections.Item("Section1");
                }
                catch (Exception)
                {
                    try
                    {
                        vSection = ((global::SolidEdge.Draft.Interop.DraftDocument)vDoc).Sections.Item(1);
                    }
                    catch
                    {
                    }
                }

                if (vSection is object)
                {
                    for (int i = 1, loopTo = vSection.Sheets.Count; i <= loopTo; i++)
                        vColRes.Add(vSection.Sheets.Item(i).Name);
                }
            }

            return vColRes;
        }

        /// <summary>
        /// Returns the name of the background sheet assigned to the specified working sheet
        /// </summary>
        public override string ActiveDFTGetSheetSetup(string sWorkingName)
        {
            try
            {
                if (oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
                {
                    // Any failure, such as an unknown sheet name, yields an empty string.
                    return ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Item(sWorkingName).Background.Name;
                }
                return "";
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// The companion .ssd file of a document: its path, and whether it is there.
        /// </summary>
        public static string GetSsd(string sFileName) => FileServer.ChangeExtension(sFileName, "ssd");

        public static bool HasSsd(string sFileName) => FileServer.FileExists(GetSsd(sFileName));

        /// <summary>
        /// moves all the files associated to the Document, do not call it on its own
        /// </summary>
        public override void im_Move_file(string OldName, string NewName)
        {
            // The main file is moved first and unguarded, so a failure here stops the method
            // before any companion file is moved.
            FileServer.Move(OldName, NewName);
            // An assembly has a companion "cfg" file that is moved alongside it; a failure there
            // is only logged so the main move still stands.
            if (FileServer.GetExtensionName(OldName).ToUpper() == "ASM")
            {
                try
                {
                    FileServer.Move(FileServer.ChangeExtension(OldName, "cfg"), FileServer.ChangeExtension(NewName, "cfg"));
                    // The moved companion file is reset to normal attributes.
                    FileServer.SetFileAttribute(FileServer.ChangeExtension(NewName, "cfg"), FileServer.FILE_ATTRIBUTE.NORMAL);
                }
                catch (Exception ex)
                {
                    Log.LogWarning(FileServer.ChangeExtension(NewName, "cfg"), ex.ToString());
                }
            }

            // The companion file is moved only when HasSsd reports one for the old name, and
            // failures are logged rather than thrown.
            if (HasSsd(OldName))
            {
                try
                {
                    FileServer.Move(GetSsd(OldName), GetSsd(NewName));
                    FileServer.SetFileAttribute(GetSsd(NewName), FileServer.FILE_ATTRIBUTE.NORMAL);
                }
                catch (Exception ex)
                {
                    Log.LogWarning(GetSsd(NewName), ex.ToString());
                }
            }
        }

        /// <summary>
        /// Returns True if the document is open in the CAD application
        /// </summary>
        public override bool Is_Path_Open(string sPath)
        {
            return oUnicad.GetDocumentCOMObjectByFullName(FileServer.GetCADPath(sPath)) is object;
        }

        public override void RestartCAD()
        {
            Process[] oSEProcess = null;
            try
            {
                // The process list is captured before Quit so the wait on the first entry can run
                // after the application has begun closing; if nothing named "Edge" is running,
                // indexing the empty array throws and control passes to the catch block.
                oSEProcess = Process.GetProcessesByName("Edge");
                Quit();
                // Waits at most 4000 ms; returning on timeout is not treated as a failure, so the
                // code goes on to create a new application object regardless.
                oSEProcess[0].WaitForExit(4000);
            }
            catch
            {
                // Reached when the list was empty, Quit threw, or the wait failed; the process
                // list is read again so only a process still present at this point is killed.
                oSEProcess = Process.GetProcessesByName("Edge");
                if (oSEProcess.Length > 0)
                {
                    // The 1500 ms pauses on either side of Kill give the process time to settle
                    // before and after termination; only the first matching process is killed.
                    Thread.Sleep(1500);
                    oSEProcess[0].Kill();
                    Thread.Sleep(1500);
                }
            }

            oSEProcess = null;
            // A short pause before CAD_Create_Object so the new instance is not requested while
            // the old one is still shutting down.
            Thread.Sleep(500);
            CAD_Create_Object();
        }

        /// <summary>
        ///  Returns a formatted string collection with the feature status of the document.
        ///  For each feature, two rows with the next format are added:
        ///   - Line1: FeatureName
        ///   - Line2: Status Value
        /// </summary>
        public override string GetDocFeatureInfo(string Path)
        {
            object vDoc = null;
            int i = 0;
            int j = 0;
            string vReturn = "";
            object vFeat = null;
            vDoc = oUnicad.GetDocumentCOMObjectByFullName(Path);
            // Only part documents are handled; any other document, or none found at the given
            // path, returns an empty string.
            if (!(vDoc is global::SolidEdge.Part.Interop.PartDocument || vDoc is global::SolidEdge.Part.Interop.PartDocument))
            {
                return "";
            }
            else if (vDoc is global::SolidEdge.Part.Interop.PartDocument)
            {
                var oDoc = (global::SolidEdge.Part.Interop.PartDocument)vDoc;
                // Each entry adds two lines, name then status, each ending in "\n"; for example
                // one feature named "A" with status 5 gives "A\n5\n".
                for (j = 1; j <= oDoc.Models.Count; j++)
                {
                    for (i = 1; i <= oDoc.Models.Item(j).Features.Count; i++)
                    {
                        vFeat = oDoc.Models.Item(j).Features.Item(i);
                        vReturn = vReturn 
                            + Unicad.SEObjectFunctions.GetObjectDisplayName(vFeat) + "\n" 
                            + Unicad.SEObjectFunctions.GetObjectStatus(vFeat).ToString() + "\n";
                    }
                }

                for (j = 1; j <= oDoc.SimplifiedModels.Count; j++)
                {
                    for (i = 1; i <= oDoc.SimplifiedModels.Item(j).Features.Count; i++)
                    {
                        vFeat = oDoc.SimplifiedModels.Item(j).Features.Item(i);
                        vReturn = vReturn 
                            + Unicad.SEObjectFunctions.GetObjectDisplayName(vFeat) + "\n" 
                            + Unicad.SEObjectFunctions.GetObjectStatus(vFeat).ToString() + "\n";
                    }
                }

                for (i = 1; i <= oDoc.Sketches.Count; i++)
                {
                    vFeat = oDoc.Sketches.Item(i);
                    vReturn = vReturn 
                        + Unicad.SEObjectFunctions.GetObjectName(vFeat) + "\n" 
                        + Unicad.SEObjectFunctions.GetObjectStatus(vFeat) + "\n";
                }

                var vvarlist = Unicad.SEObjectFunctions.GetVariableQuery(vDoc);
                for (i = 1; i <= vvarlist.Count; i++)
                {
                    vFeat = vvarlist.Item(i);
                    // Only variables of this object type are reported; their status is written as
                    // one of two fixed values, chosen by whether the dimension status equals 2.
                    if (Unicad.SEObjectFunctions.GetObjectType(vFeat) == 488188096)
                    {
                        if (Unicad.SEObjectFunctions.GetStatusOfDimension(vFeat) == 2)
                        {
                            vReturn = vReturn 
                                + Unicad.SEObjectFunctions.GetObjectName(vFeat) + "\n" 
                                + "1216476311" + "\n";
                        }
                        else
                        {
                            vReturn = vReturn 
                                + Unicad.SEObjectFunctions.GetObjectName(vFeat) + "\n" 
                                + "1216476310" + "\n";
                        }
                    }
                }
            }

            return vReturn;
        }

        #endregion

        #region ModelLink

        /// <summary>
        /// returns the name of the property that stores the density in the ModelLink
        /// </summary>
        public override string ActDocDensityPropertyName
        {
            get
            {
                try
                {
                    // The variable name is looked up in the installed application language, so the
                    // density variable is found under its localized name.
                    CADVariable var = oUnicad.GetVariable(oUnicad.ActiveDocument, LocalLRS.GetMulStr("strSEDensityVariable", oUnicad.CADAppInstallLanguge));
                    if (var is object)
                    {
                        return var.ExposeName;
                    }
                    else
                    {
                        return "";
                    }
                }
                catch (Exception)
                {
                    return "";
                }
            }
        }

        /// <summary>
        /// Returns the locale in which the document was created
        /// </summary>
        public override Common.Language ActDocCreationLocale
        {
            get { return oUnicad.GetDocumentCreationLocale(oUnicad.ActiveDocument); }
        }

        /// <summary>
        /// returns the file associated to the ModelLink in a user friendly format for be displayed
        /// </summary>
        public override string ActDocModelLinkFileName(int Index)
        {
            // The index is only checked against the upper bound; an index below the first link is
            // passed on to the API unchecked.
            if (oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument && ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).ModelLinks.Count >= Index)
            {
                return oUnicad.GetFileNameWithoutFamily(((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).ModelLinks.Item(Index).FileName);
            }
            return "";
        }

        /// <summary>
        /// Fits the active document
        /// </summary>
        public override void Fit()
        {
            // The window is set to state 2 and fitted before the fit command is sent.
            Utils.MagicWaitFor("edge");
            oUnicad.ActDocWindowState = 2;
            oUnicad.FitActiveDocumentWindow();
            StartCommand(StCommand.FitWindow);
        }

        /// <summary>
        /// Refreshes the active document
        /// </summary>
        public override void ActDocRefresh()
        {
            StartCommand(StCommand.Refresh);
        }

        /// <summary>
        /// Updates the model link in the active document
        /// </summary>
        public override void ActDocUpdateModelLink(int ModelLinkIndex)
        {
            if (oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).ModelLinks.Item(ModelLinkIndex).UpdateViews();
            }
        }

        /// <summary>
        /// Updates the BOM in the active document
        /// </summary>
        public override void ActDocUpdateBOM(int BOM)
        {
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).PartsLists.Item(BOM).Update();
            }
        }

        /// <summary>
        /// Removes the indexed object from the selection set, if the index selected is 0 all the objects are removed
        /// </summary>
        /// <param name="index">The index of the object over the selection set, 0 if all objects</param>
        public override void SelectSetClear(int index)
        {
            if (oUnicad.CADAppDocumentsCount > 0)
            {
                // Index 0 clears the whole selection; an index above the selection count is
                // ignored silently.
                if (index == 0)
                {
                    ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).ActiveSelectSet.RemoveAll();
                }
                else if (index <= ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Count)
                {
                    ((global::SolidEdge.Framework.Interop.Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Remove(index);
                }
            }
        }

        /// <summary>
        /// Returns the index of the occurrence originating the selection
        /// </summary>
        public override int pfaGetSelectSetOccIndex()
        {
            object oSelectedObject = null;
            try
            {
                // Only the first selected object is inspected; a reference selection returns 0,
                // the same value as no selection.
                if (oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument || oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                {
                    if (((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Count > 0)
                    {
                        oSelectedObject = ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Item(1);
                        if (oSelectedObject is global::SolidEdge.Framework.Interop.Reference)
                        {
                            // It is a reference object then the selection cannot handled
                            return 0;
                        }
                        else if (oSelectedObject is global::SolidEdge.Assembly.Interop.Occurrence)
                        {
                            return ((global::SolidEdge.Assembly.Interop.Occurrence)oSelectedObject).Index;
                        }
                    }
                }

                // Other than an assembly document open in environment or nothing is selected
                return 0;
            }
            finally
            {
                // The selected COM object is released on every exit path, including when an
                // occurrence index was returned.
                if (oSelectedObject is object)
                {
                    General.ReleaseComObject(oSelectedObject);
                }
            }
        }

        /// <summary>
        /// Returns a collection with the list of occurrence indexes that build a full path to the object selected
        /// </summary>
        public override StringCollection pfaGetSelectSetOccPath()
        {
            StringCollection vPath = new StringCollection();
            object oSelectedObject = null;
            try
            {
                if (oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument || oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                {
                    if (((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Count > 0)
                    {
                        oSelectedObject = ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Item(1);
                        if (oSelectedObject is global::SolidEdge.Framework.Interop.Reference oRef)
                        {
                            // The chain of references is followed upward through ImmediateParent,
                            // adding each index in order from the selected object to the top; the
                            // final non-reference parent is added last and ends the loop.
                            while (oRef is object)
                            {
                                vPath.Add(FileServer.GetCADPath(Convert.ToString(Unicad.SEObjectFunctions.GetObjectIndex(oRef.Object))));
                                if (oRef.ImmediateParent is global::SolidEdge.Framework.Interop.Reference)
                                {
                                    oRef = (global::SolidEdge.Framework.Interop.Reference)oRef.ImmediateParent;
                                }
                                else
                                {
                                    vPath.Add(FileServer.GetCADPath(Convert.ToString(Unicad.SEObjectFunctions.GetObjectIndex(oRef.ImmediateParent))));
                                    oRef = null;
                                }
                            }
                        }
                        else
                        {
                            vPath.Add(FileServer.GetCADPath(Convert.ToString(Unicad.SEObjectFunctions.GetObjectIndex(oSelectedObject))));
                        }
                    }
                }

                return vPath;
            }
            catch (Exception)
            {
                return vPath;
            }
            finally
            {
                if (oSelectedObject is object)
                {
                    General.ReleaseComObject(oSelectedObject);
                }
            }
        }

        /// <summary>
        /// replace the occurrence (occurrence number known)
        /// </summary>
        public override void ActDocOccurrenceReplace(int OccIndex, string sNewOccFileName, bool bReplaceAll, bool bColorize, ref UNICAD_ADD_DOCUMENT_ERRORS err)
        {
            try
            {
                if (oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument || oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                {
                    string sCADNewOccFileName = FileServer.GetCADPath(sNewOccFileName);
                    // The colour flag passed in is not used; true is always passed for it. A
                    // replacement that fails (no occurrence at the index, a missing file) gives
                    // null and is reported through err, as an exception is.
                    if (oUnicad.ASM_ReplaceOccurrence(oUnicad.ASM_GetOccurrenceByIndex(oUnicad.ActiveDocument, OccIndex), sCADNewOccFileName, bReplaceAll, true, err) == null)
                        err = UNICAD_ADD_DOCUMENT_ERRORS.REPLACE_FAILED;
                }
            }
            catch (Exception)
            {
                err = UNICAD_ADD_DOCUMENT_ERRORS.REPLACE_FAILED;
            }
        }

        /// <summary>
        /// replace the occurrence (occurrence name known)
        /// </summary>
        public override void ActDocOccurrenceReplace(string sOccName, string sNewOccFileName, bool bReplaceAll, bool bColour)
        {
            try
            {
                if (oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument || oUnicad.ActiveDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                {
                    var vErr = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
                    string sCADNewOccFileName = FileServer.GetCADPath(sNewOccFileName);
                    // This overload has no error output: a replacement that fails (no occurrence
                    // of that name, a missing file) gives null and is thrown to the caller, as an
                    // exception is.
                    if (oUnicad.ASM_ReplaceOccurrence(oUnicad.ASM_GetOccurrenceByName(oUnicad.ActiveDocument, sOccName), sCADNewOccFileName, bReplaceAll, true, vErr) == null)
                        throw new CADException("Occurrence '" + sOccName + "' was not replaced by '" + sNewOccFileName + "'");
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Applies a random color to the specified occurrence (occurrence number known)
        /// </summary>
        public override void ActDocOccurrenceRecolour(int OccIndex)
        {
        }

        /// <summary>
        /// Applies a random color to the specified occurrence (occurrence name known)
        /// </summary>
        public override void ActDocOccurrenceRecolour(string sOccName)
        {
        }

        /// <summary>
        /// Abort the current command or operation
        /// </summary>
        public override void CancelAction()
        {
            StartCommand(StCommand.Cancel);
        }

        /// <summary>
        /// Start a command in Solid Edge
        /// </summary>
        /// <param name="co">StandardCommandConstants command</param>
        private void StartCommand(StCommand co) => oUnicad.StartCommand((int)co);

        /// <summary>The Solid Edge commands started through StartCommand.</summary>
        private enum StCommand { FitWindow, Refresh, Cancel, Actualize, DFTViewBackgroundSheets }

        /// <summary>
        /// Actualize the active document
        /// </summary>
        public override void ActDocActualize()
        {
            StartCommand(StCommand.Actualize);
        }

        /// <summary>
        /// Display the Background sheet of the active document
        /// </summary>
        public override void ViewBackgroundSheets()
        {
            StartCommand(StCommand.DFTViewBackgroundSheets);
        }

        /// <summary>
        /// Retrieves list of file names of parts/assemblies contained in DFT document
        /// </summary>
        public override List<string> ActiveDFTGetModelLinksPath()
        {
            return oUnicad.DFT_GetDocumentModelLinksPath(oUnicad.ActiveDocument);
        }

        /// <summary>
        /// Activates the specified sheet of the active section of a DFT document
        /// </summary>
        public override void ActiveDFTActSectionSheetActivate(int iSheet)
        {
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).ActiveSection.Sheets.Item(iSheet).Activate();
            }
        }

        /// <summary>
        /// Returns the number of sheets inside the active section of a DFT document (active document)
        /// </summary>
        public override int ActiveDFTActSectionSheetsCount()
        {
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                return ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).ActiveSection.Sheets.Count;
            }
            return 0;
        }

        /// <summary>
        /// Returns the number of sheets in the active DFT document (active document)
        /// </summary>
        public override int ActiveDFTSheetsCount()
        {
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                return ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Count;
            }
            return 0;
        }

        /// <summary>
        /// Returns the number of drawing views in the specified sheet of the active DFT document
        /// </summary>
        public override int ActiveDFTSheetDrawingViewsCount(int SheetIndex)
        {
            // SheetIndex must be strictly less than the sheet count, so the last sheet by 1-based
            // count is never reached here.
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument && ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Count > SheetIndex)
            {
                return ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Item(SheetIndex).DrawingViews.Count;
            }
            return 0;
        }

        /// <summary>
        /// Returns True if the specified drawin view of the specified sheet have been calculated
        /// </summary>
        public override bool ActiveDFTSheetIsDrawingViewUpToDate(int SheetIndex, int DrawingViewIndex)
        {
            // The same strict bound on SheetIndex applies; any failed check returns false rather
            // than throwing.
            return oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument && ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Count > SheetIndex && ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Item(SheetIndex).DrawingViews.Count >= DrawingViewIndex && ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sheets.Item(SheetIndex).DrawingViews.Item(DrawingViewIndex).IsUpToDate;
        }

        /// <summary>
        /// Sets the specified background sheet to the specified working sheet
        /// </summary>
        public override void ActiveDFTSetSheetSetup(string sWorkingSheet, string sBackgroundSheet)
        {
            if (oUnicad.CADAppDocumentsCount > 0 && oUnicad.ActiveDocument is global::SolidEdge.Draft.Interop.DraftDocument)
            {
                Section vSecWS = null;
                Section vSecBG = null;
                try
                {
                    // The working section is looked up by the name "Section1" first and by
                    // position 1 when the name lookup throws; unlike the getters, a failure here
                    // is not caught and propagates to the caller.
                    vSecWS = ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sections.Item("Section1");
                }
                catch (Exception)
                {
                    vSecWS = ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sections.Item(1);
                }

                string vName = null;
                try
                {
                    // A missing working sheet or an unset background gives an empty name, so the
                    // comparison below treats it as different and the assignment is attempted.
                    vName = vSecWS.Sheets.Item(sWorkingSheet).Background.Name;
                }
                catch (Exception)
                {
                    vName = string.Empty;
                }

                // The comparison ignores case, so a background that differs only in letter case
                // counts as already assigned and nothing is changed or refreshed.
                if (string.Compare(vName, sBackgroundSheet, true) != 0)
                {
                    try
                    {
                        // Backgrounds are looked up by the name "Backgrounds" first and by
                        // position 2 as the fallback, matching ActiveDFTGetBackgroundsNames.
                        vSecBG = ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sections.Item("Backgrounds");
                    }
                    catch (Exception)
                    {
                        vSecBG = ((global::SolidEdge.Draft.Interop.DraftDocument)oUnicad.ActiveDocument).Sections.Item(2);
                    }
                    // The background is assigned first and the sheet setup values are copied
                    // afterwards, so the working sheet takes on the size option, paper units and
                    // precision of its new background.
                    vSecWS.Sheets.Item(sWorkingSheet).Background = vSecBG.Sheets.Item(sBackgroundSheet);
                    vSecWS.Sheets.Item(sWorkingSheet).SheetSetup.SheetSizeOption = vSecBG.Sheets.Item(sBackgroundSheet).SheetSetup.SheetSizeOption;
                    vSecWS.Sheets.Item(sWorkingSheet).SheetSetup.PaperUnits = vSecBG.Sheets.Item(sBackgroundSheet).SheetSetup.PaperUnits;
                    vSecWS.Sheets.Item(sWorkingSheet).SheetSetup.PaperUnitsPrecision = vSecBG.Sheets.Item(sBackgroundSheet).SheetSetup.PaperUnitsPrecision;
                    // The command is started only after all four properties are set, so it acts on
                    // the completed sheet setup.
                    oUnicad.StartCommand(33022);
                }
            }
        }

        /// <summary>
        /// Sets new timeout values used by the CAD application at the time of calling a method
        /// </summary>
        /// <param name="OLEServerBusyTimeout">The new value for the OLE_SERVERBUSY_TIMEOUT</param>
        /// <param name="OLERequestPendingTimeout">The new value for the OLE_REQUESTPENDING_TIMEOUT</param>
        public override void SetTimeouts(long OLEServerBusyTimeout, long OLERequestPendingTimeout)
        {
            try
            {
                // Convert.ToInt32 throws for values outside the int range, and that failure, like
                // any other, is swallowed so the timeouts stay unchanged.
                oUnicad.CADAppSetTimeouts(Convert.ToInt32(OLEServerBusyTimeout), Convert.ToInt32(OLERequestPendingTimeout));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// returns true if an assembly document is open
        /// </summary>
        public override bool IsAssemblyOpen()
        {
            return DocumentType() == CAD_Doc_Type.CAD_DOC_ASSY;
        }

        #endregion
    }
}
