/*
 * Manages Solid Edge documents from outside the editor. It rewrites and saves the links stored in
 * a document through the Revision Manager automation object, and reads and writes application-wide
 * open options. It also edits a document's selection, copies files together with their linked
 * documents or companion cfg and ssd files, and reports whether a file is open, read-only or
 * writable. Revision Manager work goes through _seRevMan, which REV_TestRM and REV_StartRMApp
 * start again when it stops answering; editor work goes through oApp, connected on demand by
 * ConnectToCADApplication. Documents opened through the Revision Manager are released with
 * General.ReleaseComObject once used.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;

using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using SolidEdge.RevisionManager.Interop;

using Microsoft.VisualBasic;

using Document = SolidEdge.RevisionManager.Interop.Document;
using File = System.IO.File;

namespace AlleVia.SMAP.Base.Unicad;

/// <summary>
/// Implementation module of the SolidEdge CAD manager
/// </summary>
/// <remarks></remarks>
public partial class SolidEdge : IDisposable, ICAD
{
	#region Fields

	/// <summary>
	/// Single instance, created when the class is first initialized.
	/// </summary>
	private static readonly SolidEdge oInstance = new();

    internal static int CAD_ID_MAX = 5;

    public static string[] SupportedVersions =
    [
        "102",
        "103"
    ];

    #endregion
    #region Public Methods

    /// <summary>
    /// Save links to the passed destination document names
    /// </summary>
    /// <param name="sFileName">string</param>
    /// <param name="clDestinationNames">Microsoft.VisualBasic.Collection</param>
    /// <remarks>Used for PDF publishing </remarks>
    public void REV_SaveMainLinks(string sFileName, Collection clDestinationNames, bool bRestartOnException = true)
    {
        // Declared outside the try so the finally block can release whichever document and link
        // list are held when an exception leaves the method.
        global::SolidEdge.RevisionManager.Interop.Document oRevDoc = null;
        LinkedDocuments oMainLinks = null;

        try
        {
            int n = 0;
            int j = 0;
            Collection cSavePath = null;
            Collection cSavePathDraft = null;

            // Probes the Revision Manager first and restarts it if the probe fails, so the Open
            // below runs against a live instance.
            REV_TestRM();
            oRevDoc = (Document)_seRevMan.Open(sFileName);
            // Main links are the documents this file references; drawing links are handled in a
            // second pass further down.
            oMainLinks = (LinkedDocuments)oRevDoc.get_LinkedDocuments(LinkTypeConstants.igLinkMain);
            cSavePath = new Collection();
            cSavePathDraft = new Collection();

            // Check if all OK and get Parents path if neds
            for (n = 1; n <= clDestinationNames.Count; n++)
            {
                try
                {
                    // Destination names are indexed from 1. A name starting with '*' is a draft
                    // destination and is stored without the asterisk; any other name is a
                    // main-link destination, kept in input order. For example, 'a.par' and
                    // '*a.dft' give cSavePath = [a.par] and cSavePathDraft = [a.dft]. An entry
                    // that fails to convert is skipped.
                    if (Strings.Left(Convert.ToString(clDestinationNames[n]), 1) != "*")
                    {
                        cSavePath.Add(clDestinationNames[n]);
                    }
                    else
                    {
                        cSavePathDraft.Add(Strings.Mid(Convert.ToString(clDestinationNames[n]), 2));
                    }
                }
                catch (Exception e)
                {
                    // ignored
                }
            }

            //Save Parent Links
            if (oMainLinks.Count <= cSavePath.Count)
            {
                // With at least as many destinations as links, link n simply takes destination n.
                // Extra destinations are ignored, and a link whose SetPath throws keeps its old
                // path.
                for (n = 1; n <= oMainLinks.Count; n++)
                {
                    try
                    {
                        ((Document)oMainLinks[n]).SetPath(Convert.ToString(cSavePath[n]));
                    }
                    catch (Exception e)
                    {
                        // ignored
                    }
                }
            }
            else //More links cases than from 1 to 1
            {
                // With fewer destinations than links, links whose names match after
                // GetFileNameWithoutFamily share one destination. For each link n, every later
                // link j with the same name gets a copy of destination n at position j, shifting
                // later destinations down. Example: links P1 and P2 share a name, then Q, with
                // destinations [X, Y]. At n=1, j=2 matches and X is inserted before position 2,
                // giving [X, X, Y], so the links get X, X and Y.
                for (n = 1; n <= oMainLinks.Count; n++)
                {
                    for (j = n + 1; j <= oMainLinks.Count; j++)
                    {
                        try
                        {
                            if (GetFileNameWithoutFamily(((Document)oMainLinks[n]).FullName) ==
                                GetFileNameWithoutFamily(((Document)oMainLinks[j]).FullName))
                            {
                                //Add copy to list
                                if (j > cSavePath.Count)
                                {
                                    cSavePath.Add(cSavePath[n]);
                                }
                                else
                                {
                                    // Collection.Add with Before = j inserts ahead of the current
                                    // item j, so the copied destination lines up with link j; past
                                    // the end it is appended instead.
                                    cSavePath.Add(cSavePath[n], null, j);
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            // ignored
                        }
                    }

                    ((Document)oMainLinks[n]).SetPath(Convert.ToString(cSavePath[n]));
                }
            }

            // Writes the new main-link paths into the file before it is reopened for the drawing
            // links.
            oRevDoc.SaveAllLinks();

            //'Save Draft Links
            if (oRevDoc != null)
            {
                // Released here because both variables are reassigned just below to the reopened
                // document and its drawing links.
                General.ReleaseComObject(oRevDoc);
            }

            if (oMainLinks != null)
            {
                General.ReleaseComObject(oMainLinks);
            }

            oRevDoc = (Document)_seRevMan.Open(sFileName);
            // The second open reads the links to drawings, which are matched by position against
            // the '*' destinations.
            oMainLinks = (LinkedDocuments)oRevDoc.get_LinkedDocuments(LinkTypeConstants.igLinkDrawings);

            // Drawing links are changed only when there are enough draft destinations; otherwise
            // they keep their paths. They are then saved with SaveAllLinks.
            if (oMainLinks.Count <= cSavePathDraft.Count)
            {
                for (n = 1; n <= oMainLinks.Count; n++)
                {
                    try
                    {
                        ((Document)oMainLinks[n]).SetPath(Convert.ToString(cSavePathDraft[n]));
                    }
                    catch (Exception e)
                    {
                        // ignored
                    }
                }
            }

            oRevDoc.SaveAllLinks();
        }
        catch (Exception e)
        {
            // On failure the Revision Manager is restarted and the whole operation is retried
            // once. The retry passes false, so a second failure ends without further recursion.
            if (bRestartOnException)
            {
                REV_StartRMApp();
                REV_SaveMainLinks(sFileName, clDestinationNames, false);
            }
        }
        finally
        {
            // Releases whatever is still held, which after the second open is the reopened
            // document and its drawing links.
            if (oRevDoc != null)
            {
                General.ReleaseComObject(oRevDoc);
            }

            if (oMainLinks != null)
            {
                General.ReleaseComObject(oMainLinks);
            }
        }
    }

    /// <summary>
    /// Sure that CAD runs ok
    /// </summary>
    /// <remarks> </remarks>
    public void REV_TestRM()
    {
        // Reading Visible is only a liveness probe; any exception means the Revision Manager
        // connection is gone, and it is started again.
        try
        {
            var _ = _seRevMan.Visible;
        }
        catch (Exception e)
        {
            REV_StartRMApp();
        }
    }

    /// <summary>
    /// Maps each option to the matching Solid Edge global parameter and reads it as a boolean.
    /// Returns false when no application is connected.
    /// </summary>
    public bool GetOpenDocumentParams(UNICAD_OPEN_DOCUMENT_PARAMS Param)
    {
        if (oApp == null)
        {
            return false;
        }

        object varTmp = null;

        switch (Param)
        {
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_ASSEMBLY_PLACED_FILES_AS_READ_ONLY:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalLoadAsReadOnlyFileFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_ASSEMBLY_FILES_AS_READ_ONLY:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyAsmFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_SHHETMTL_FILES_AS_READ_ONLY:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlySheetMetalFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_FILES_AS_READ_ONLY:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyPartFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_DRAFT_FILES_AS_READ_ONLY:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyDraftFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_IN_PART_DOCUMENT:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenPartInPrtDocFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_IN_WINDOW:
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenPartInDocWindowFlag,
                    ref varTmp);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_AUTO_MANAGE_DOCUMENT_ATTRIBUTES:
                //seApplicationGlobalAutoManageDocumentAttributes = 60 '- IDM   allows 'Edit Document Attributes' command disabled
                oApp.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalAutoManageDocumentAttributes,
                    ref varTmp);
                break;
            default:
                break;
        }

        // varTmp stays null for an unmapped option or an unset parameter, and both are reported as
        // false rather than converted.
        return varTmp != null && Convert.ToBoolean(varTmp);
    }

    /// <summary>
    /// Writes the option through the same mapping as GetOpenDocumentParams. With no connected
    /// application, or an option that has no case, nothing happens.
    /// </summary>
    public void SetOpenDocumentParams(UNICAD_OPEN_DOCUMENT_PARAMS Param, bool Value)
    {
        if (oApp == null)
        {
            return;
        }

        switch (Param)
        {
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_ASSEMBLY_PLACED_FILES_AS_READ_ONLY:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalLoadAsReadOnlyFileFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_ASSEMBLY_FILES_AS_READ_ONLY:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyAsmFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_SHHETMTL_FILES_AS_READ_ONLY:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlySheetMetalFlag,
                    Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_FILES_AS_READ_ONLY:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyPartFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_DRAFT_FILES_AS_READ_ONLY:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenAsReadOnlyDraftFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_IN_PART_DOCUMENT:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenPartInPrtDocFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_OPEN_PART_IN_WINDOW:
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalOpenPartInDocWindowFlag, Value);
                break;
            case UNICAD_OPEN_DOCUMENT_PARAMS.UDOP_AUTO_MANAGE_DOCUMENT_ATTRIBUTES:
                //seApplicationGlobalAutoManageDocumentAttributes = 60 '- IDM   allows 'Edit Document Attributes' command disabled
                oApp.SetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalAutoManageDocumentAttributes,
                    Value);
                break;
        }
    }

    /// <summary>
    /// Adds oObject to the selection of the document that owns oDoc, falling back to the active
    /// document when no owner is found. Returns true once the object is added, and false if any
    /// step throws.
    /// </summary>
    public bool SelectSetAddObject(object oDoc, object oOwner, object oObject, bool bReplace)
    {
        try
        {
            var x = (SolidEdgeDocument)SEObjectFunctions.GetObjectDocument(oDoc);
            if (x == null)
            {
                x = (SolidEdgeDocument)ActiveDocument;
            }

            if (bReplace)
            {
                // Clearing first makes oObject the only selected item; without bReplace it joins
                // the current selection.
                x.SelectSet.RemoveAll();
            }

            x.SelectSet.Add(oObject);

            return true;
        }
        catch (Exception e)
        {
            // ignored
        }

        return false;
    }

    /// <summary>
    /// Get the 'Use BiDM folding' switch
    /// </summary>
    /// <param name="bGet"></param>
    /// <param name="bValue"></param>
    public void Get_Set_UseBiDM_SEOption(bool bGet, out bool bValue)
    {
        // Connects to the editor on demand, then passes the request through to oApp unchanged.
        if (oApp == null)
        {
            ConnectToCADApplication(true);
        }

        oApp.Get_Set_UseBiDM_SEOption(bGet, out bValue);
    }

    /// <summary>
    /// Get the 'Use Standard File Naming Rules' switch
    /// </summary>
    /// <param name="bGet"></param>
    /// <param name="bValue"></param>
    public void Get_Set_FileNamingRule(bool bGet, out bool bValue)
    {
        // Same on-demand connection as Get_Set_UseBiDM_SEOption before delegating to oApp.
        if (oApp == null)
        {
            ConnectToCADApplication(true);
        }

        oApp.Get_Set_FileNamingRule(bGet, out bValue);
    }

    public int GetNextDocumentNumbers(int countOfFiles, out object pVarPrefix, out object pVarDocNumbs)
    {
        // Connects on demand, then returns whatever oApp reports, with both out values filled by
        // it.
        if (oApp == null)
        {
            ConnectToCADApplication(true);
        }

        return oApp.GetNextDocumentNumbers(countOfFiles, out pVarPrefix, out pVarDocNumbs);
    }

    public List<object> ASM_GetOccurrenceRelations(object oOcc)
    {
        return [];
    }

    public bool ASM_SetOccurrenceFaceStyle(List<object> cObjectPath, double R, double G, double B, double Transparency, bool bAlsoForModelDoc)
    {
        return true;
    }

    public bool ASM_CheckRelation(object oRelation)
    {
        return SEObjectFunctions.IsRelationOK(oRelation);
    }

    public bool ASM_GetOccurrenceFaceStyle(List<object> cObjectPath, ref double R, ref double G, ref double B, ref double Transparency)
    {
        return true;
    }

    /// <summary>
    /// True if given occurrence has a ground relation
    /// </summary>
    /// <param name="oOcc"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    public bool ASM_IsOccurrenceGrounded(object oOcc)
    {
        // Scans the occurrence's 3D relations, indexed from 1, and returns true on the first
        // ground relation. Anything that is not an Occurrence, or has no relations, gives false.
        if (oOcc is Occurrence)
        {
            global::SolidEdge.Assembly.Interop.Relations3d oGeomRels = null;
            oGeomRels = (global::SolidEdge.Assembly.Interop.Relations3d)((Occurrence)oOcc).Relations3d;
            if (oGeomRels != null)
            {
                for (int i = 1; i <= oGeomRels.Count; i++)
                {
                    if (oGeomRels.Item(i) is GroundRelation3d)
                    {
                        return true;
                    }
                }
            }
        }
        else if (oOcc is Occurrence)
        {
            global::SolidEdge.Assembly.Interop.Relations3d oGeomRels = null;
            oGeomRels = (global::SolidEdge.Assembly.Interop.Relations3d)((Occurrence)oOcc).Relations3d;
            if (oGeomRels != null)
            {
                for (int i = 1; i <= oGeomRels.Count; i++)
                {
                    if (oGeomRels.Item(i) is GroundRelation3d)
                    {
                        return true;
                    }
                }
            }
        }

        return false;
    }

	/// <summary>
	/// Copies one file. For an assembly with copyAllLinks, every document it links to is first
	/// copied into the destination's folder. Returns DestinationFullFileName whether or not the
	/// copy happened or succeeded.
	/// </summary>
	public string CopyFile(string SourceFullFileName, string DestinationFullFileName, bool copyAllLinks, bool overwriteOlderFiles = false)
    {
        // Linked documents are copied into this folder, next to the assembly copy.
        var destPath = FileServer.GetParentFolderName(DestinationFullFileName);
        try
        {
            var isCopy = true;
            // With overwriteOlderFiles, an existing destination is kept when it is at least as new
            // as the source. Example: a source last written at 10:00 and a destination at 11:00
            // give srcDt.CompareTo(dstDt) < 0, so nothing is copied. A source and destination
            // naming the same file, compared without case, are still copied.
            if (overwriteOlderFiles && FileServer.FileExists(DestinationFullFileName))
            {
                var srcDt = FileServer.GetFileTime(SourceFullFileName, FileServer.FILE_TIME.LastWriteTime);
                var dstDt = FileServer.GetFileTime(DestinationFullFileName, FileServer.FILE_TIME.LastWriteTime);

                if (String.Compare(SourceFullFileName, DestinationFullFileName, true) !=
                    0 && srcDt.CompareTo(dstDt) <= 0)
                {
                    isCopy = false;
                }
            }

            if (isCopy)
            {
                // Upper-cased names of linked documents already handled, shared by reference
                // through every recursion level so each link is copied once.
                var checkedLinks = new SortedSet<string>();
                Dictionary<string, string> checkedLinksWithPath = [];

                // Only assemblies with copyAllLinks go through the Revision Manager; any other
                // type, or copyAllLinks false, gets a plain file copy honouring
                // overwriteOlderFiles.
                if (copyAllLinks && GetDocumentType(SourceFullFileName) == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
                {
                    if (_seRevMan == null)
                    {
                        REV_StartRMApp();
                    }

                    // Links are copied first, then the assembly itself is opened and copied with
                    // the Revision Manager's Document.Copy.
                    copyAllRelevantLinks(SourceFullFileName, destPath, overwriteOlderFiles, ref checkedLinks);
                    var doc = (Document)_seRevMan.Open(SourceFullFileName);
                    doc.Copy(DestinationFullFileName);
                    General.ReleaseComObject(doc);
                }
                else
                {
                    FileServer.Copy(SourceFullFileName, DestinationFullFileName, overwriteOlderFiles);
                }
            }
        }
        catch (Exception exception)
        {
            // ignored
        }

        return DestinationFullFileName;
    }

    /// <summary>
    /// Recursively copies the main links of inDoc into destPath, keeping only each link's file
    /// name, so the whole tree lands in one flat folder. checkedLinks carries across calls the
    /// names already handled, which stops repeats and loops between assemblies that reference each
    /// other.
    /// </summary>
    private void copyAllRelevantLinks(string inDoc, string destPath, bool overwriteOlderFiles, ref SortedSet<string> checkedLinks)
    {
        // Accepts a null set so a caller can start the walk without creating one.
        if (checkedLinks == null)
        {
            checkedLinks = [];
        }

        global::SolidEdge.RevisionManager.Interop.Document inDocument = null;
        LinkedDocuments linkedDocuments = null;
        try
        {
            if (_seRevMan == null)
            {
                REV_StartRMApp();
            }

            inDocument = (global::SolidEdge.RevisionManager.Interop.Document)_seRevMan.Open(inDoc);
            linkedDocuments = (LinkedDocuments)inDocument.get_LinkedDocuments(LinkTypeConstants.igLinkMain);
            foreach (Document rmDoc in linkedDocuments)
            {
                try
                {
                    // Names are compared after GetFileNameWithoutFamily and upper-casing, so links
                    // that differ only in that part or in case count as one file.
                    var fileName = GetFileNameWithoutFamily(rmDoc.FullName);

                    if (!String.IsNullOrEmpty(fileName))
                    {
                        var key = fileName.ToUpper();
                        if (!checkedLinks.Contains(key))
                        {
                            checkedLinks.Add(key);
                            var fileName_Dest = FileServer.BuildPath(destPath, FileServer.GetFileName(fileName));

                            // With overwriteOlderFiles, an existing target is replaced only when
                            // the source is strictly newer; otherwise the link is copied
                            // regardless of any file already there.
                            if (overwriteOlderFiles && FileServer.FileExists(fileName_Dest))
                            {
                                var srcDt = FileServer.GetFileTime(fileName, FileServer.FILE_TIME.LastWriteTime);
                                var dstDt = FileServer.GetFileTime(fileName_Dest, FileServer.FILE_TIME.LastWriteTime);

                                if (srcDt.CompareTo(dstDt) > 0)
                                {
                                    rmDoc.Copy(fileName_Dest);
                                }
                            }
                            else
                            {
                                rmDoc.Copy(fileName_Dest);
                            }

                            // Sub-assemblies are walked in turn with the same checkedLinks, so one
                            // reached twice is not copied twice.
                            if (GetDocumentType(rmDoc.FullName) == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
                            {
                                copyAllRelevantLinks(fileName, destPath, overwriteOlderFiles, ref checkedLinks);
                            }
                        }
                    }
                }
                finally
                {
                    // Each linked document is released even when its copy or recursion throws.
                    General.ReleaseComObject(rmDoc);
                }
            }
        }
        catch (Exception e)
        {
            // ignored
        }
        finally
        {
            General.ReleaseComObject(inDocument);
            General.ReleaseComObject(linkedDocuments);
        }
    }

    /// <summary>
    /// Copy SE doc to the destination together with its cfg and ssd files
    /// </summary>
    /// <param name="SourceFullFileName"></param>
    /// <param name="DestinationPath"></param>
    /// <param name="copyAllLinks"></param> 
    /// <param name="overwriteOlderFiles"></param>
    /// <returns></returns>
    /// <remarks></remarks>
    public string CopyFile2(string SourceFullFileName, string DestinationPath, bool copyAllLinks, bool overwriteOlderFiles = false)

    {
        // Copies the file itself with overwrite on. DestinationPath is used as a full file name,
        // since the companion files take their names from it by changing the extension.
        AlleVia.SMAP.Base.FileServer.Copy(SourceFullFileName, DestinationPath, true);
        // Only assemblies copy a cfg file. The copy is made writable with the NORMAL attribute,
        // and any failure is logged as a warning instead of stopping the copy.
        if (AlleVia.SMAP.Base.FileServer.GetExtensionName(SourceFullFileName).ToUpper() == "ASM")
        {
            // Copy regular files + copy CFG to standart copied name
            try
            {
                AlleVia.SMAP.Base.FileServer.Copy(AlleVia.SMAP.Base.FileServer.ChangeExtension(SourceFullFileName, "cfg"), AlleVia.SMAP.Base.FileServer.ChangeExtension(DestinationPath, "cfg"), true);
                AlleVia.SMAP.Base.FileServer.SetFileAttribute(AlleVia.SMAP.Base.FileServer.ChangeExtension(DestinationPath, "cfg"), AlleVia.SMAP.Base.FileServer.FILE_ATTRIBUTE.NORMAL);
            }
            catch (Exception ex) 
            {
                AlleVia.SMAP.Base.Log.LogWarning(AlleVia.SMAP.Base.FileServer.ChangeExtension(DestinationPath, "cfg"), ex.ToString());
            }
        }
        // The ssd file is copied only when the source reports one and it exists on disk. It is
        // made writable the same way, and failures are logged.
        string sSourceSSD = AlleVia.SMAP.Base.Cad.SolidEdge.GetSsd(SourceFullFileName);
        if (AlleVia.SMAP.Base.Cad.SolidEdge.HasSsd(SourceFullFileName) && AlleVia.SMAP.Base.FileServer.FileExists(sSourceSSD))
        {
            string lDestinationSSD = AlleVia.SMAP.Base.Cad.SolidEdge.GetSsd(DestinationPath);
            try
            {
                AlleVia.SMAP.Base.FileServer.Copy(sSourceSSD, lDestinationSSD,true);
                AlleVia.SMAP.Base.FileServer.SetFileAttribute(lDestinationSSD, AlleVia.SMAP.Base.FileServer.FILE_ATTRIBUTE.NORMAL);
            }
            catch (Exception ex)
            {
                AlleVia.SMAP.Base.Log.LogWarning(lDestinationSSD, ex.ToString());
            }
        }        
        return DestinationPath;
    }

    /// <summary>
    /// Get SE specific file RW status     
    /// </summary>
    /// <returns></returns>
    /// <remarks></remarks>
    public AlleVia.SMAP.Base.DocumentStatus GetDocumentRWStatus(string sFile)
    {
        // Checks run in order: a missing file, then a document open in the editor, then the file's
        // read-only attribute.
        if (!FileServer.FileExists(sFile))
        {
            return AlleVia.SMAP.Base.DocumentStatus.NOT_EXIST;
        }

        if (oApp == null)
        {
            // Connects with false, unlike the option methods, which pass true; if oApp is still
            // null, the open-document check is skipped.
            ConnectToCADApplication(false);
        }

        if (oApp != null)
        {
            if (GetDocumentCOMObjectByFullName(sFile) is SolidEdgeDocument oSeDoc)
            {
                // An open document counts as read-only when it was opened read-only or its status
                // is released, whatever the file attribute says.
                if (oSeDoc.ReadOnly || oSeDoc.Status == global::SolidEdge.Framework.Interop.DocumentStatus.igStatusReleased)
                {
                    return AlleVia.SMAP.Base.DocumentStatus.OPEN_READ_ONLY;
                }
                else
                {
                    return AlleVia.SMAP.Base.DocumentStatus.OPEN_READ_WRITE;
                }
            }
        }

        // A file that is not open in the editor falls back to its read-only attribute.
        if (!FileServer.IsReadOnly(sFile))
        {
            return AlleVia.SMAP.Base.DocumentStatus.CLOSED_READ_WRITE;
        }
        else
        {
            return AlleVia.SMAP.Base.DocumentStatus.CLOSED_READ_ONLY;
        }
    }

    #endregion
    #region Types

    public delegate void BeforeDeleteEventHandler(object Sender, string sObject, UNICAD_OBJECT_TYPE ObjType);

    private enum PropertySetsResultStatus
    {
        OK = 0,
        Error = 1,
        OldVersion = 2
    }

    #endregion
}
