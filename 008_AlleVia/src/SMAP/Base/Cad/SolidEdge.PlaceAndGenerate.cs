/*
 * Connects the CAD application to the base CAD interface. It places files into the active document
 * and decides whether a place or replace is allowed. It also reads and saves a document's link
 * list, and edits variables, attribute sets, family members, thread descriptions and features of
 * documents looked up by full path. Most methods fetch a COM document through oUnicad, cast it to
 * the part or sheet-metal type, walk from Models.Item(1) down to features or threads, and release
 * each wrapper in a finally block. Placing into a draft swaps the OnFileOpenUI handler and passes
 * the path through the shared field sPendingPath. rvmGetMainLinks keeps a call counter that forces
 * a restart flag on every hundredth call.
 */
using System;
using System.IO;
using System.Windows.Forms;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using SolidEdge.Part.Interop;
using SolidEdge.Part;
using SolidEdge.Framework;
using SolidEdge.Framework.Interop;
using AlleVia.SMAP.Base.Cad;
using AlleVia.Common.Streams;
using Microsoft.VisualBasic;
using SolidEdgeFramework = SolidEdge.Framework.Interop;
using SolidEdgeFrameworkSupport = SolidEdge.FrameworkSupport.Interop;
using SolidEdgeDraft = SolidEdge.Draft.Interop;

namespace AlleVia.SMAP.Base.Cad
{
    public partial class SolidEdge : BaseCad
    {
        /// <summary>
        /// Acts only when the active document is a part or sheet-metal document; other document
        /// types are left untouched. Any COM failure is swallowed, so the caller gets no signal
        /// either way. Type.Missing fills the optional COM arguments.
        /// </summary>
        private void pf_Place_TO_ParPsmPwd(string sPath)
        {
            try
            {
                if (oUnicad.ActiveDocument is PartDocument)
                {
                    // The model count chooses the route. A fresh part with 0 models receives the
                    // file through Models.AddCopiedPart. Once a model exists, the file goes in
                    // through Constructions.CopyConstructions.Add instead.
                    if(((PartDocument)oUnicad.ActiveDocument).Models.Count == 0)
                    {
                        ((PartDocument)oUnicad.ActiveDocument).Models.AddCopiedPart(sPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    }
                    else
                    {
                        ((PartDocument)oUnicad.ActiveDocument).Constructions.CopyConstructions.Add(sPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    }
                }
                else if (oUnicad.ActiveDocument is SheetMetalDocument)
                {
                    // Same rule as the part branch: 0 models means AddCopiedPart, otherwise a copy
                    // construction is added.
                    if(((SheetMetalDocument)oUnicad.ActiveDocument).Models.Count == 0)
                    {
                        ((SheetMetalDocument)oUnicad.ActiveDocument).Models.AddCopiedPart(sPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    }
                    else
                    {
                        ((SheetMetalDocument)oUnicad.ActiveDocument).Constructions.CopyConstructions.Add(sPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Draft placement cannot pass the path straight to the command. The path is parked in
        /// sPendingPath and the normal open handler is swapped for FileUIHandlerForPlace. When the
        /// command raises OnFileOpenUI, the handler supplies that path as the filename.
        /// </summary>
        private void pf_PlaceAP_TO_Draft(string sPath)
        {
            try
            {
                sPendingPath = sPath;
                // The removal comes first so that only the placement handler answers the open
                // prompt while the command runs.
                oUnicad.OnFileOpenUI -= new OnFileOpenUIEventHandler(this.oUnicad_OnFileOpenUI);
                oUnicad.OnFileOpenUI += new OnFileOpenUIEventHandler(this.FileUIHandlerForPlace);

                SolidEdgeCommands oSE = new SolidEdgeCommands(oUnicad);
                // The command runs synchronously, so the handler swap is still in effect when the
                // file prompt is raised.
                oSE.RunSynchronizedCommand(25101, false, 10, 100, 200);
            }
            catch (Exception) { }
            finally
            {
                // Runs even when the command throws, so the regular open handler is always put
                // back after a placement attempt.
                oUnicad.OnFileOpenUI -= new OnFileOpenUIEventHandler(this.FileUIHandlerForPlace); 
                oUnicad.OnFileOpenUI += new OnFileOpenUIEventHandler(this.oUnicad_OnFileOpenUI);
            }
        }
        

        /// <summary>
        /// Returns true only when the file's extension is accepted for the target document type.
        /// Example: "bracket.par" into a draft gives sExt "PAR" and returns true, while the same
        /// file into a weldment returns false.
        /// </summary>
        public override bool pf_CanPlace(string sPath, CAD_Doc_Type c)
        {
            try
            {
                // Upper-casing both sides makes the extension and path comparisons
                // case-insensitive.
                string sExt = Strings.UCase(FileServer.GetExtensionName(sPath));
                // Refuses to place a document into itself.
                if (FileServer.CompareFileNames(Strings.UCase(sPath), Strings.UCase(oUnicad.GetDocumentFullName(oUnicad.ActiveDocument))))
                {
                    return false;
                }
                // CAD_DOC_UNKNOWN is resolved from the active document, so callers may pass it
                // when they do not know the type.
                if (c == CAD_Doc_Type.CAD_DOC_UNKNOWN)
                {
                    c = DocumentType();
                }
                switch (c)
                {
                    case CAD_Doc_Type.CAD_DOC_DRAFT:
                        if (sExt == "DOC" | sExt == "XLS" | sExt == "PAR" | sExt == "ASM" | sExt == "PSM" | sExt == "PWD")
                            return true;
                        else
                            return false;
                    case CAD_Doc_Type.CAD_DOC_ASSY:
                        if (sExt == "PAR" | sExt == "ASM" | sExt == "PSM" | sExt == "PWD")
                            return true;
                        else
                            return false;
                    case CAD_Doc_Type.CAD_DOC_WELDMENT:
                        if (sExt == "ASM")
                            return true;
                        else
                            return false;
                    // cSubMold refuses a part document in synchronous modeling mode; otherwise it
                    // accepts ASM, PAR and PSM.
                    case CAD_Doc_Type.cSubMold:
                        try
                        {
                            // If the active document is not a part, the cast throws and control
                            // moves to the catch.
                            if (((PartDocument)oUnicad.ActiveDocument).ModelingMode == ModelingModeConstants.seModelingModeSynchronous)
                                return false;
                        }
                        catch (Exception)
                        {
                            // The catch tells the two failures apart. If the document really is a
                            // part, only reading ModelingMode failed, and the answer is false. If
                            // it is some other type, the extension check below still decides.
                            if (oUnicad.ActiveDocument is PartDocument)
                                return false;
                        }
                        if ((sExt == "ASM" | sExt == "PAR" | sExt == "PSM"))
                            return true;
                        else
                            return false;
                    // Mirrors cSubMold for sheet-metal documents, with the same cast-then-recheck
                    // pattern.
                    case CAD_Doc_Type.cSubCutter:
                        try
                        {
                            if (((SheetMetalDocument)oUnicad.ActiveDocument).ModelingMode == ModelingModeConstants.seModelingModeSynchronous)
                                return false;
                        }
                        catch (Exception)
                        {
                            if (oUnicad.ActiveDocument is SheetMetalDocument)
                                return false;
                        }
                        if ((sExt == "ASM" | sExt == "PAR" | sExt == "PSM"))
                            return true;
                        else
                            return false;
                    default:
                        return false;
                }
            }
            catch (Exception)
            {
                // Any failure, such as having no active document, yields false.
                return false;
            }

        }

        /// <summary>
        /// Unlike pf_CanPlace, this method has no exception handling, so COM errors reach the
        /// caller. It compares against ActDocFullName rather than asking oUnicad for the active
        /// document's name.
        /// </summary>
        public override bool pf_CanReplace(string sPath)
        {
            const int refPlaneType = -1020639365;
            const int faceType = -1879909117;
            const int edgeType = -1879909116;
            string sExt = Strings.UCase(FileServer.GetExtensionName(sPath));
            CAD_Doc_Type dType = DocumentType();
            if (FileServer.CompareFileNames(Strings.UCase(sPath), Strings.UCase(ActDocFullName)))
            {
                return false;
            }
            // Replacement is allowed only in an assembly whose first selected object has one of
            // the three occurrence type codes above, and only for the listed file types.
            if (dType == CAD_Doc_Type.CAD_DOC_ASSY && SelectSetCount > 0)
            {
                // The select set is one-based, so Item(1) is the first selected object.
                int objecttype = SEObjectFunctions.GetObjectType(SEObjectFunctions.GetDocumentSelectSet(oUnicad.ActiveDocument).Item(1));
                if (objecttype == refPlaneType || objecttype == faceType || objecttype == edgeType)
                {
                    if (sExt == "PAR" | sExt == "ASM" | sExt == "PSM" | sExt == "PWD")
                        return true;
                }
            }
            return false;
        }

        public override bool pf_CanGenerate()
        {
            return true;
        }

        /// <summary>
        /// Returns the occurrence index of the selected object at the given one-based position, or
        /// -1. The result is -1 when there is no application or no open document, when index
        /// exceeds the selection count, when the active document is a draft, when the item is a
        /// Reference, or when anything throws. Example: with 2 objects selected, index 3 returns
        /// -1.
        /// </summary>
        public override int pf_SelectSetOccIndex(short index)
        {
            try
            {
                if (oUnicad.CADAppCOMObject != null &&
                    ((SolidEdgeFramework.Application)oUnicad.CADAppCOMObject).Documents.Count != 0
                    && index <= ((SolidEdgeFramework.Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Count)
                {

                    object oSelSet = ((SolidEdgeFramework.Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(index);
                    if (!(((SolidEdgeFramework.Application)oUnicad.CADAppCOMObject).ActiveDocument is SolidEdgeDraft.DraftDocument))
                    {
                        // A Reference wraps an object inside an occurrence rather than the
                        // occurrence itself, so no index is returned for it.
                        if (oSelSet is SolidEdgeFramework.Reference)
                        {
                            return -1;
                        }
                        else
                        {
                            return SEObjectFunctions.GetObjectIndex(oSelSet);
                        }
                    }
                    else
                    {
                        return -1;
                    }
                }else
                    return -1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>
        /// Forwards only the file path to Pf_place_TO_Asm, with the flag false and ErrCode passed
        /// by reference.
        /// </summary>
        public override void pf_PlaceVarPar_to_ASM(string filepath, string Variable, string Value, string Unit, bool simplify, UNICAD_ADD_DOCUMENT_ERRORS ErrCode = UNICAD_ADD_DOCUMENT_ERRORS.NONE)
        {
            Pf_place_TO_Asm(filepath, false, ref ErrCode);
        }

        /// <summary>
        /// Consumes sPendingPath once: it brings the application forward, hands over the path, and
        /// clears the field. A later prompt then keeps the filename the application proposed. An
        /// empty field leaves filename as it is.
        /// </summary>
        private void FileUIHandlerForPlace(ref string filename,  ref string AppendToTitle)
        {
            if (!string.IsNullOrEmpty(sPendingPath))
            {
                oUnicad.CADAppActivate();
                filename = sPendingPath;
                sPendingPath = "";
            }
        }

        public override void rvmStartRMApp()
        {
            oUnicad.REV_StartRMApp();
        }

        public override void rvmStopRMApp()
        {
            oUnicad.REV_StopRMApp();
        }

        
        /// <summary>
        /// With bRestartRM false, relative paths and no shared collection, links are created from
        /// Doc.Links.
        /// </summary>
        public override bool rvmGetMainLinks(I_LinkHolder Doc, bool bDamagedLinksFound = false, bool bRelativeLinkCheck = false)
        {
            return rvmGetMainLinks(Doc, false, false, null, bDamagedLinksFound, bRelativeLinkCheck);
        }

        /// <summary>
        /// Counts calls to the full overload across all documents handled by this instance. It
        /// drives the periodic restart flag.
        /// </summary>
        private int rvmGetMainLinksCount;

        /// <summary>
        /// Returns false when the document file is missing or the CAD link read throws, and true
        /// otherwise. Each link string is unmarked, mapped to a managed path when that file exists,
        /// and turned into a document object. The object is shared through GlogLnkCOll when that
        /// collection is given. It is then added to InterPLinks or to Links.
        /// </summary>
        public override bool rvmGetMainLinks(I_LinkHolder Doc, bool bRestartRM, bool bAbsolutePath, I_DocArray GlogLnkCOll, bool bDamagedLinksFound = false, bool bRelativeLinkCheck = false)
        {
            bool tempRvmGetMainLinks = false;
            // The increment comes before the existence check, so calls for missing files also
            // count toward the hundred.
            rvmGetMainLinksCount++;
            if (!FileServer.FileExists(Doc.FilePath))
            {
                return false;
            }

            tempRvmGetMainLinks = true;
            Collection Col = null;
            try
            {
                // Every hundredth call passes true for the restart argument whatever bRestartRM
                // says. Example: the 100th and 200th calls restart; the 101st uses the caller's
                // flag.
                if (rvmGetMainLinksCount % 100 == 0)
                {
                    Col = oUnicad.REV_GetMainLinks(FileServer.GetCADPath(Doc.FilePath, FileServer.CAD_ACTION.CAD_Open), true, bAbsolutePath, false, ref bDamagedLinksFound, ref bRelativeLinkCheck);
                }
                else
                {
                    Col = oUnicad.REV_GetMainLinks(FileServer.GetCADPath(Doc.FilePath, FileServer.CAD_ACTION.CAD_Open), bRestartRM, bAbsolutePath, false, ref bDamagedLinksFound, ref bRelativeLinkCheck);
                }
            }
            catch (Exception)
            {
                return false;
            }
            I_Document oDoc = null;
            string sLink = null;
            bool bintlLink = false;
            // Microsoft.VisualBasic.Collection is one-based, hence the loop from 1 to Count.
            for (int iLink = 1; iLink <= Col.Count; iLink++)
            {
                sLink = Convert.ToString(Col[iLink]);
                // A leading '*' marks an inter-part link, the same marker rvmSaveMainLinks writes.
                // Example: "*hinge.par" sets bintlLink and becomes "hinge.par"; TrimStart strips
                // every leading '*'.
                bintlLink = sLink.StartsWith("*");
                if (bintlLink)
                {
                    sLink = sLink.TrimStart('*');
                }
                // The mapped path is adopted only when a file exists there; otherwise the raw link
                // is kept.
                string mappedSLink = FileServer.GetManagedPath(sLink, false);
                if (FileServer.FileExists(mappedSLink))
                {
                    sLink = mappedSLink;
                }
                if (GlogLnkCOll != null)
                {
                    // Lookup is by path, so two documents linking the same file share one object
                    // in the global collection.
                    if (!GlogLnkCOll.Contains(sLink))
                    {
                        oDoc = GlogLnkCOll.getNew();
                        try
                        {
                            // A failed FilePath assignment is ignored; the object is still added
                            // below.
                            oDoc.FilePath = sLink;
                        }
                        catch (Exception)
                        { }
                        GlogLnkCOll.Add(oDoc);

                    }
                    else
                    {
                        oDoc = ((I_DocEnumerable)GlogLnkCOll)[sLink];
                    }
                }
                else
                {
                    oDoc = Doc.Links.getNew();
                    try
                    {
                        oDoc.FilePath = sLink;
                    }
                    catch (Exception)
                    { }

                }
                // The marker read earlier decides the target list. A document may receive the same
                // shared object in different holders.
                if (bintlLink)
                {
                    Doc.InterPLinks.Add(oDoc);
                }
                else
                {
                    Doc.Links.Add(oDoc);
                }
            }

            return tempRvmGetMainLinks;
        }

        /// <summary>
        /// For local files, only the link at iLink is rewritten, and the CAD call receives iLink+1
        /// as its position. If that single save reports failure, the whole list is written from the
        /// display paths in Doc.Links. Managed files always take the full rewrite through
        /// rvmSaveMainLinks. Other file systems do nothing.
        /// </summary>
        public override void rvmSaveLink(I_LinkHolder Doc, int iLink, string oldLinkName)
        {
            Collection Col = new Collection();
            FILE_SYSTEM fsys = FileServer.GetFileSystem(Doc.FilePath);
            switch (fsys)
            {

                case FILE_SYSTEM.LOCAL:
                    if (!oUnicad.REV_SaveLink(Doc.FilePath, oldLinkName, iLink+1, ((I_DocDisplay)Doc.Links[iLink]).DisplayPath(), true))
                    {
                        foreach (I_DocDisplay doc in Doc.Links)
                        {
                            Col.Add(doc.DisplayPath(), null, null, null);
                        }

                        oUnicad.REV_SaveMainLinks(Doc.FilePath, Col, true);
                    }
                    break;
                case FILE_SYSTEM.MANAGED:
                    rvmSaveMainLinks(Doc);
                    break;

            }
        }

        /// <summary>
        /// Writes every link in order: Links first, then InterPLinks prefixed with '*'.
        /// rvmGetMainLinks reads that marker back as inter-part.
        /// </summary>
        public override void rvmSaveMainLinks(I_LinkHolder Doc)
        {
            Collection Col = new Collection();
            FILE_SYSTEM fsys = FileServer.GetFileSystem(Doc.FilePath);
            switch (fsys)
            {

                case FILE_SYSTEM.LOCAL:
                    foreach (I_DocDisplay doc in Doc.Links)
                    {
                        Col.Add(doc.DisplayPath(), null, null, null);
                    }
                    foreach (I_DocDisplay doc in Doc.InterPLinks)
                    {
                        Col.Add("*" + doc.DisplayPath(), null, null, null);
                    }
                    oUnicad.REV_SaveMainLinks(Doc.FilePath, Col, true);
                    break;
                case FILE_SYSTEM.MANAGED:
                    // For managed storage, both the document path and the link paths are converted
                    // to local paths before writing.
                    foreach (I_DocDisplay doc in Doc.Links)
                    {
                        Col.Add(FileServer.GetLocalPath(doc.DisplayPath()), null, null, null);
                    }
                    foreach (I_DocDisplay doc in Doc.InterPLinks)
                    {
                        Col.Add("*" + FileServer.GetLocalPath(doc.DisplayPath()), null, null, null);
                    }
                    // The order matters: the file is downloaded for edit, its local copy is
                    // rewritten, and then it is uploaded. Writing before the download would target
                    // a stale or missing local file.
                    FileServer.DownloadForEdit(Doc.FilePath);
                    oUnicad.REV_SaveMainLinks(FileServer.GetLocalPath(Doc.FilePath), Col, true);
                    FileServer.UploadAfterEdit(Doc.FilePath);
                    break;

            }
        }

        /// <summary>
        /// Adds an attribute set named sName to the variable or dimension called sVariable in the
        /// document at path. If the item is neither type, oAttrs stays null, and the Add throws
        /// into the catch with nothing added. Wrappers are released in reverse order of
        /// acquisition.
        /// </summary>
        public override void g_AddVarDAS(string sVariable, string sName, string path)
        {
            Variables oVars = null;
            object oVar = null;
            AttributeSets oAttrs = null;
            try
            {
                oVars = (Variables)((SolidEdgeDocument)oUnicad.GetDocumentCOMObjectByFullName(path)).Variables;
                oVar = oVars.Item(sVariable);
                if (oVar is variable)
                {
                    oAttrs = (AttributeSets)((variable)oVar).AttributeSets;
                }
                else if (oVar is SolidEdgeFrameworkSupport.Dimension)
                {
                    oAttrs = (AttributeSets)((SolidEdgeFrameworkSupport.Dimension)oVar).AttributeSets;
                }

                oAttrs.Add(sName);
            }
            catch (Exception)
            {
            }
            finally
            {
                if (oAttrs != null)
                    General.ReleaseComObject(oAttrs);
                if (oVar != null)
                    General.ReleaseComObject(oVar);
                if (oVars != null)
                    General.ReleaseComObject(oVars);
            }
        }

        /// <summary>
        /// Sets attribute sName in attribute set sDAS of variable sVariable to sValue as a string,
        /// creating the attribute when it is missing. Unlike g_AddVarDAS, this path casts only to
        /// variable, so a dimension ends in the outer catch with nothing written.
        /// </summary>
        public override void g_AddVarDynamic(string sVariable, string sDAS, string sName, string sValue, string path)
        {
            AttributeSet oAttrSet = null;
            SolidEdgeFramework.Attribute oAttr = null;
            try
            {
                var Doc = oUnicad.GetDocumentCOMObjectByFullName(path);
                try
                {
                    oAttrSet = ((AttributeSets)((variable)((Variables)((SolidEdgeDocument)Doc).Variables).Item(sVariable)).AttributeSets).Item(sDAS);
                    oAttr = (SolidEdgeFramework.Attribute)oAttrSet.Item(sName);
                }
                catch (Exception)
                {
                    // Reached when the inner lookup throws. If the attribute set itself was found,
                    // the attribute is created as a string attribute. If the failure came earlier,
                    // oAttrSet is null, and this Add throws to the outer catch.
                    oAttr = (SolidEdgeFramework.Attribute)oAttrSet.Add(sName, AttributeTypeConstants.igStringAttribute);
                }
                // Both the found and the newly created attribute get the value here.
                oAttr.Value = sValue;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (oAttr != null)
                    General.ReleaseComObject(oAttr);
                if (oAttrSet != null)
                    General.ReleaseComObject(oAttrSet);
            } 
        }
        
        /// <summary>
        /// Adds a family member named sName to a part or sheet-metal document. For other document
        /// types oFamMembers stays null, so the Add throws and is swallowed.
        /// </summary>
        public override void g_AddFamilyMember(string sName, string Path)
        {
            FamilyMembers oFamMembers = null;

            try
            {
                var oDoc = oUnicad.GetDocumentCOMObjectByFullName(Path);
                if (oDoc == null)
                {
                    return;
                }
                if (oDoc is PartDocument)
                {
                    oFamMembers = ((PartDocument)oDoc).FamilyMembers;
                }
                else if (oDoc is SheetMetalDocument)
                {
                    oFamMembers = ((SheetMetalDocument)oDoc).FamilyMembers;
                }
                oFamMembers.Add(sName);
            }
            catch
            {
            }
            finally
            {
                if (oFamMembers != null)
                    General.ReleaseComObject(oFamMembers);
            }
        }

        /// <summary>
        /// Maps the numeric value of a UNIT_CLASS to the CAD unit-type code. The listed classes 1,
        /// 2, 3, 64 and 127, and every unlisted value, give -1. Example: class 7 returns 1 and
        /// class 13 returns 3.
        /// </summary>
        public int UnitClassToCAD(UNIT_CLASS uc)
        {
            switch ((int)uc)
            {
                case 1:
                    return -1;
                case 2:
                    return -1;
                case 3:
                    return -1;
                case 64:
                    return -1;
                case 127:
                    return -1;
                case 4:
                    return 58;
                case 5:
                    return 2;
                case 6:
                    return 4;
                case 7:
                    return 1;
                case 8:
                    return 13;
                case 9:
                    return 56;
                case 10:
                    return 37;
                case 11:
                    return 35;
                case 12:
                    return 57;
                case 13:
                    return 3;
                case 14:
                    return 16;
                case 15:
                    return 26;
                case 16:
                    return 46;
                case 17:
                    return 43;
                case 18:
                    return 61;
                case 19:
                    return 23;
                case 20:
                    return 48;
                case 21:
                    return 55;
                case 22:
                    return 5;
                case 23:
                    return 45;
                default:
                    return -1; //in modo che si capisca senza dubbio che è sbagliato. 
            }
        }

        /// <summary>
        /// Passes the document found by path to oUnicad.SetVariable and returns its result.
        /// </summary>
        public override bool g_VariableEdit(string sName, string sValue, string sUnit, UNIT_CLASS uc, string Path)
        {
            return oUnicad.SetVariable(oUnicad.GetDocumentCOMObjectByFullName(Path), sName, sValue, sUnit);
        }

        /// <summary>
        /// Writes every variable's formula back onto itself, or its value when there is no formula,
        /// then recomputes the document once. Each variable is handled in its own try, so one
        /// failing variable does not stop the rest.
        /// </summary>
        public override void g_UpdateVariables(string Path)
        {
            Variables oVariables = null;
            object oVar = null;
            try
            {
                var DocReal = oUnicad.GetDocumentCOMObjectByFullName(Path);
                if (DocReal != null)
                {
                    oVariables = SEObjectFunctions.GetDocumentVariables(DocReal);
                    if (oVariables != null)
                    {
                        for (int iVar = 1; iVar <= oVariables.Count; iVar++)
                        {
                            oVar = oVariables.Item(iVar);
                            try
                            {
                                if (oVar is variable)
                                {
                                    // Both physical-property variables are left out of the
                                    // rewrite; all others are reassigned.
                                    if (((variable)oVar).Name != "PhysicalProperties_Density" & ((variable)oVar).Name != "PhysicalProperties_Accuracy")
                                    {
                                        // An empty formula means the variable holds a plain value,
                                        // so the value is reassigned instead.
                                        if (((variable)oVar).Formula.Length > 0)
                                            ((variable)oVar).Formula = ((variable)oVar).Formula;
                                        else
                                            ((variable)oVar).Value = ((variable)oVar).Value;
                                    }
                                }
                                else if (oVar is SolidEdgeFrameworkSupport.Dimension)
                                {
                                    // Dimensions follow the same rule and the same two exclusions
                                    // as variables.
                                    if (((SolidEdgeFrameworkSupport.Dimension)oVar).Name != "PhysicalProperties_Density" & ((SolidEdgeFrameworkSupport.Dimension)oVar).Name != "PhysicalProperties_Accuracy")
                                    {
                                        if (((SolidEdgeFrameworkSupport.Dimension)oVar).Formula.Length > 0)
                                            ((SolidEdgeFrameworkSupport.Dimension)oVar).Formula = ((SolidEdgeFrameworkSupport.Dimension)oVar).Formula;
                                        else
                                            ((SolidEdgeFrameworkSupport.Dimension)oVar).Value = ((SolidEdgeFrameworkSupport.Dimension)oVar).Value;
                                    }
                                }
                            }
                            catch (Exception)
                            { }
                            finally
                            {
                                if (oVar != null)
                                {
                                    General.ReleaseComObject(oVar);
                                }
                            }
                        }
                        // The recompute runs only after the loop, and only when the variables
                        // collection was obtained.
                        SEObjectFunctions.DocumentRecompute(DocReal);
                    }
                }
            }
            catch (Exception)
            { }
            finally
            {
                if (oVariables != null)
                    General.ReleaseComObject(oVariables);
            }
        }

        /// <summary>
        /// Da sapere se è ok la feature. 
        /// </summary>
        public override bool gen_IsFeatureOK(int index, ref string FeatureName, string Path)
        {
            // Looks up the feature at the given one-based index in the first model of a part or
            // sheet-metal document. It writes the feature's name to FeatureName and returns true
            // only when its status equals featureStatusOK. Other document types and any failure
            // return false; FeatureName changes only when the feature was reached.
            const int featureStatusOK = 1216476310;
            object oFeats = null;
            object oFeat = null;
            object oModels = null;
            object oModel = null;
            try
            {
                var oSEDoc = oUnicad.GetDocumentCOMObjectByFullName(Path);
                if(oSEDoc is PartDocument)
                {
                    oModels = ((PartDocument)oSEDoc).Models;
                    oModel = ((Models)oModels).Item(1);
                    oFeats = ((Model)oModel).Features;
                    oFeat = ((Features)oFeats).Item(index);
                }
                else if(oSEDoc is SheetMetalDocument)
                {
                    oModels = ((SheetMetalDocument)oSEDoc).Models;
                    oModel = ((Models)oModels).Item(1);
                    oFeats = ((Model)oModel).Features;
                    oFeat = ((Features)oFeats).Item(index);
                }
                else
                {
                    return false;
                }

                object str = SEObjectFunctions.GetObjectName(oFeat);
                FeatureName = Convert.ToString(str);
                return SEObjectFunctions.GetObjectStatus(oFeat) == featureStatusOK;
                                
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                if (oFeat != null)
                    General.ReleaseComObject(oFeat);
                if (oFeats != null)
                    General.ReleaseComObject(oFeats);
                if (oModel != null)
                    General.ReleaseComObject(oModel);
                if (oModels != null)
                    General.ReleaseComObject(oModels);

            }
        }

        /// <summary>
        /// Tries four spellings of the same thread. Example: sName "M6_x_1" and sValue "6.0" give
        /// ("M6 x 1","6,0"), ("M6 x 1","6.0"), ("M6_x_1","6,0") and ("M6_x_1","6.0"). Each call
        /// swallows its own errors, so all four always run.
        /// </summary>
        public override void gen_SetThreadDesc(string sName, string sValue, string Path)
        {
            var oDoc = oUnicad.GetDocumentCOMObjectByFullName(Path);
            try
            {
                locSetThreadDesc(sName.Replace('_',' '), sValue.Replace('.',','), oDoc);
                locSetThreadDesc(sName.Replace('_',' '), sValue.Replace(',','.'), oDoc);
                locSetThreadDesc(sName.Replace(' ','_'), sValue.Replace('.',','), oDoc);
                locSetThreadDesc(sName.Replace(' ','_'), sValue.Replace(',','.'), oDoc);

            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Works only on part documents. It scans the first model's threads for the first whose
        /// name equals sName, then fetches that thread again and sets its hole data from the
        /// description. iThread stays 0 when no name matches, and then nothing is written.
        /// </summary>
        private void locSetThreadDesc(string sName, string sValue, object oDoc)
        {
            object oThreads = null;
            object oThread = null;
            object oHolData = null;
            object oModels = null;
            object oModel = null;
            try
            {
                int iThread = 0;
                if(oDoc is PartDocument)
                {
                    oModels = ((PartDocument)oDoc).Models;
                    oModel = ((Models)oModels).Item(1);
                    oThreads = ((Model)oModel).Threads;
                    for(int ind =1;ind <= ((Threads)oThreads).Count; ind++)
                    {
                        oThread = ((Threads)oThreads).Item(ind);
                        if(((Thread)oThread).Name as string == sName)
                        {
                            iThread = ind;
                            break;
                        }
                        // Non-matching thread wrappers are released as the scan moves on.
                        if (oThread != null)
                            General.ReleaseComObject(oThread);
                    }
                    if(iThread != 0)
                    {
                        oThread = ((Threads)oThreads).Item(iThread);
                        oHolData = ((Thread)oThread).HoleData;
                        ((HoleData)oHolData).ThreadDataByDescription = sValue;
                    }
                }
            }
            catch (Exception)
            { }
            finally
            {
                if (oHolData != null)
                    General.ReleaseComObject(oHolData);
                if (oThread != null)
                    General.ReleaseComObject(oThread);
                if (oThreads != null)
                    General.ReleaseComObject(oThreads);
                if (oModel != null)
                    General.ReleaseComObject(oModel);
                if (oModels != null)
                    General.ReleaseComObject(oModels);
            }
        }

        /// <summary>
        /// Returns the feature count of the first model of a part or sheet-metal document, or 0 for
        /// other types and on failure. The finally block still releases the wrappers after the
        /// return value is computed.
        /// </summary>
        public virtual int gen_FeaturesCount(string Path)
        {
            object oFeats = null;
            object oModels = null;
            object oModel = null;
            try
            {
                var oDoc = oUnicad.GetDocumentCOMObjectByFullName(Path);
                if (oDoc is PartDocument)
                {

                    oModels = ((PartDocument)oDoc).Models;
                    oModel = ((Models)oModels).Item(1);
                    oFeats = ((Model)oModel).Features;
                    return ((Features)oFeats).Count;
                }
                else if (oDoc is SheetMetalDocument)
                {

                    oModels = ((SheetMetalDocument)oDoc).Models;
                    oModel = ((Models)oModels).Item(1);
                    oFeats = ((Model)oModel).Features;
                    return ((Features)oFeats).Count;
                }
                else
                    return 0;
            }
            catch (Exception)
            {
                return 0;
            }
            finally
            {
                if (oFeats != null)
                    General.ReleaseComObject(oFeats);
                if (oModel != null)
                    General.ReleaseComObject(oModel);
                if (oModels != null)
                    General.ReleaseComObject(oModels);
            }
        }

        /// <summary>
        /// OpenVisible selects the second argument, 0 when true and 8 when false. Failures are
        /// swallowed.
        /// </summary>
        public override void g_DocOpen(string path, bool OpenVisible)
        {
            try
            {
                ((SolidEdgeFramework.Application)oUnicad.CADAppCOMObject).Documents.Open(path, OpenVisible ? 0 : 8);
            }
            catch (Exception)
            {

            }
        }


        /// <summary>
        /// Fits the view of the document's first window. A missing document does nothing, and a
        /// missing window throws into the catch.
        /// </summary>
        public override void g_Fit(string path)
        {
            try
            {
                var oDocReal = oUnicad.GetDocumentCOMObjectByFullName(path);
                if(oDocReal != null)
                ((SolidEdgeFramework.Window)((SolidEdgeDocument)oDocReal).Windows.Item(1)).View.Fit();
            }
            catch (Exception)
            {
            }
        }


        /// <summary>
        /// Saves the document under newname. When preserveStatus is set, it restores the status and
        /// saves once more. The status is read before SaveDocumentAs, so the value written back is
        /// the one the document had before the save.
        /// </summary>
        public override void g_SaveAs(string path, string newname, bool preserveStatus = true)
        {
            try
            {
                var oDocReal = oUnicad.GetDocumentCOMObjectByFullName(path);
                if (oDocReal != null)
                {
                    int stat = (int)((SolidEdgeDocument)oDocReal).Status;
                    oUnicad.SaveDocumentAs(oDocReal, newname, oUnicad.CADAppDisplayAlerts);
                    if (preserveStatus)
                    {
                        ((SolidEdgeDocument)oDocReal).Status = (SolidEdgeFramework.DocumentStatus)stat;
                        oUnicad.SaveDocument(oDocReal, oUnicad.CADAppDisplayAlerts);
                    }
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
