/*
 * Wraps the Solid Edge interop API for a CAD abstraction: assembly occurrences, the document
 * select set, 3D relations, coordinate systems, and text streams kept as document properties. Most
 * methods catch every exception and return a neutral value ("", -1, 0, false or null), so a failed
 * COM call surfaces only as that value. SEObjectFunctions helpers resolve the owning document, its
 * select set, relation collections and numeric object types, and those type values decide how a
 * selected item is handled. Object paths are lists with the selected object first and the element
 * that yields the select set last. locCreateReferenceFromObjPath turns such a path into a
 * Reference when it can; otherwise the first element is used directly.
 */
using System;
using AlleVia.SMAP.Base;
using System.Collections.Generic;
using System.Collections;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using SolidEdge.Assembly.Interop;
using SolidEdge.Draft.Interop;
using System.Reflection;
using System.Windows.Forms;
using CoordinateSystems = SolidEdge.Part.Interop.CoordinateSystems;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SolidEdge : ICAD, IDisposable
    {
        #region Assembly Support

        /// <summary>
        /// Reads the face style name and ID only when no Reference can be built from the path and
        /// its first element is an Occurrence. When a Reference is built, it reports "" and -1. A
        /// null path leaves both ref arguments as the caller passed them, and an exception reports
        /// "" and -1.
        /// </summary>
        public void ASM_GetOccurrenceFaceStyle(List<object> cCOMOccPath, ref string sFaceName, ref int FaceIndex)
        {
            try
            {
                if (cCOMOccPath!=null)
                {
                    if (locCreateReferenceFromObjPath(cCOMOccPath) == null)
                    {
                        if (cCOMOccPath[0] is Occurrence oOcc)
                        {
                            sFaceName = oOcc.FaceStyle.StyleName;
                            FaceIndex = oOcc.FaceStyle.StyleID;
                        }
                    }
                    else
                    {
                        sFaceName = "";
                        FaceIndex = -1;
                    }
                }
            }
            catch (Exception ex)
            {
                sFaceName = "";
                FaceIndex = -1;
            }
        }
        /// <summary>
        /// Returns 0 when the helper does not give back a CoordinateSystems collection, for example
        /// for a document type without one.
        /// </summary>
        public int GetGeomCSCount(object oDoc)
        {
            if (SEObjectFunctions.GetDocumentCoordinateSystems(oDoc) is CoordinateSystems oCS)
            {
                return oCS.Count;
            }
            return 0;
        }
        /// <summary>
        /// Searches the collection from index 1 to its count and returns the 1-based index of the
        /// first system whose EdgebarName matches, ignoring case. A null document, an empty name,
        /// no match or an exception gives -1. For example, searching "base" against names "Base"
        /// and "Top" returns 1.
        /// </summary>
        public int GetGeomCSIndexByName(object oDoc, string sName)
        {
            int i;
            int ii;
            object oCS;

            i = -1;
            try
            {
                if ((oDoc != null & !string.IsNullOrEmpty(sName)))
                {
                    oCS = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                    for (ii = 1; ii <= SEObjectFunctions.GetObjectCount(oCS); ii++)
                    {
                        if (oCS is CoordinateSystems oCS1)
                        {
                            if ((sName.ToLower().Equals(oCS1.Item(ii).EdgebarName.ToLower())))
                            {
                                i = ii;
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                return -1;
            }
            return i;
        }
        /// <summary>
        /// Index is passed straight to Item, so it follows the collection's 1-based numbering. An
        /// out-of-range index throws inside the try and yields "".
        /// </summary>
        public string GetGeomCSNameByIndex(object oDoc, int Index)
        {
            object oCS;
            try
            {
                oCS = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                if (oCS is CoordinateSystems oCS1)
                {
                    return oCS1.Item(Index).EdgebarName;
                }
                return "";
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        #endregion
        #region Stream Functions
        /// <summary>
        /// Stores the text as a property named after the stream, encoded by Utils.CodeText.
        /// LoadStreamText reverses this with locGetDecodedXML, so text should be written and read
        /// only through this pair.
        /// </summary>
        public bool SaveStreamText(object oDoc, string sStreamXMLText, string sStreamName)
        {
            try
            {
                return SetProperty(oDoc, sStreamName, Utils.CodeText(sStreamXMLText));
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Same as the document overload, but it addresses the file by name and passes true as the
        /// extra SetProperty argument. Any exception gives false.
        /// </summary>
        public bool SaveStreamText(string sFileName, string sStreamXMLText, string sStreamName)
        {
            try
            {
                return SetProperty(sFileName, sStreamName, Utils.CodeText(sStreamXMLText), true);
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Reads the property named sStreamName and decodes it. The emptiness check always passes
        /// because the variable has just been set to "", so the property is read on every call.
        /// </summary>
        public string LoadStreamText(object oDoc, string sStreamName)
        {
            try
            {
                string sTextToReturn="";

                if (string.IsNullOrEmpty(sTextToReturn))
                {
                    sTextToReturn = GetProperty(oDoc, sStreamName);
                }

                return locGetDecodedXML(sTextToReturn);
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// Reads the stream property from a file on disk by name and decodes it. The same true flag
        /// is passed as in the file overload of SaveStreamText. Any exception gives "".
        /// </summary>
        public string LoadStreamText(string sFileName, string sStreamName)
        {
            try
            {
                string sTextToReturn = GetProperty(sFileName, sStreamName, true);
                return locGetDecodedXML(sTextToReturn);
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// Has no try/catch, so a failure in DelCustomProperty reaches the caller, unlike the other
        /// stream methods.
        /// </summary>
        public void DeleteStream(object oDoc, string sStreamName)
        {
            DelCustomProperty(oDoc, sStreamName);
        }
        #endregion
        #region Occurrence Support

        public UNICAD_CAD_OCC_TYPE ASM_GetOccurrenceType(object oOcc)
        {
            try
            {
                // iType is the numeric type returned by the helper. Only the values listed below
                // are mapped; the first maps to a part and the next two to an assembly.
                int iType = SEObjectFunctions.GetObjectType(oOcc);
                // Only the type values listed here map to occurrence kinds. Any other type, or an
                // error, gives uc_OCC_none.
                switch (iType)
                {
                    case -1879909117:
                        return UNICAD_CAD_OCC_TYPE.UNICAD_OC_PART;
                    case -1879909116:
                    case -1020639365:
                        return UNICAD_CAD_OCC_TYPE.UNICAD_OC_ASSEMBLY;
                    default:
                        return UNICAD_CAD_OCC_TYPE.uc_OCC_none;
                }
            }
            catch (Exception ex)
            {
                return UNICAD_CAD_OCC_TYPE.uc_OCC_none;
            }
        }
        /// <summary>
        /// Returns false both for an object that is not an Occurrence and on any COM error. A false
        /// result therefore does not prove the occurrence is hidden.
        /// </summary>
        public bool ASM_GetOccurrenceVisibility(object oOcc)
        {
            try
            {
                if (oOcc is Occurrence oOcc1)
                {
                    return oOcc1.Visible;
                }
                return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Quietly does nothing when the object is not an Occurrence or setting Visible throws.
        /// </summary>
        public void ASM_SetOccurrenceVisibility(object oOcc, bool bValue)
        {
            try
            {
                if (oOcc is Occurrence oOcc1)
                {
                    oOcc1.Visible = bValue;
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Turns each select-set item into a path list, using the item's type to choose how. The
        /// first group of types gets a full reference path from GetReferenceObjectsPath, which
        /// applies bIgnoreParts and bOnlyVisible. The second group gets a three-element list: the
        /// item, its parent and its grandparent. Items of any other type give an empty list and are
        /// left out, so the result can be shorter than the select set. If an exception occurs
        /// partway through, the items already collected are returned.
        /// </summary>
        public List<ArrayList> SelectSetGetAllItems(object oDoc, bool bIgnoreParts = false, bool bOnlyVisible = true)
        {
            List<ArrayList> cAllSS = new List<ArrayList>();
            SelectSet oSS;
            Object oOcc;
            ArrayList cOccPath;
            try
            {
                oSS = SEObjectFunctions.GetDocumentSelectSet(oDoc);
                if (oSS != null)
                {
                    // The select set is indexed from 1 to Count, as COM collections are here.
                    for (int i = 1; i <= oSS.Count; i++)
                    {
                        oOcc = oSS.Item(i);
                        cOccPath = new ArrayList();
                        switch (SEObjectFunctions.GetObjectType(oOcc))
                        {
                            case -1879909117:
                            case -1879909116:
                            case -1020639365:
                            case -768828720:
                            case 1189339109:
                                cOccPath = SEObjectFunctions.GetReferenceObjectsPath(oDoc, oOcc, bIgnoreParts, bOnlyVisible);
                                break;
                            case -1871757644:
                            case -848873917:
                            case 462094706:
                            case 462094710:
                            case 462094714:
                            case 462094718:
                            case 462094722:
                            case 462094738:
                                cOccPath.Add(oOcc);
                                cOccPath.Add(SEObjectFunctions.GetObjectParent(oOcc));
                                cOccPath.Add(SEObjectFunctions.GetObjectParent(SEObjectFunctions.GetObjectParent(oOcc)));
                                break;
                            default:
                                break;
                        }

                        // Leaves out empty paths, which come from unlisted types or from an empty
                        // reference path.
                        if (cOccPath.Count > 0)
                        {
                            cAllSS.Add(cOccPath);
                        }
                    }
                }

                return cAllSS;
            }
            catch (Exception ex)
            {
                return cAllSS;
            }
        }
        /// <summary>
        /// Builds one path for the 1-based select-set index, using the same type rules as
        /// SelectSetGetAllItems. An unlisted type returns an empty list, while any exception, such
        /// as a bad index or a missing select set, returns null.
        /// </summary>
        public ArrayList SelectSetGetItem(object oDoc, int Index, bool bIgnoreParts = false, bool bOnlyVisible = true)
        {
            ArrayList cReturn = null;
            try
            {
                cReturn = new ArrayList();
                var oOcc = SEObjectFunctions.GetDocumentSelectSet(oDoc).Item(Index);
                switch (SEObjectFunctions.GetObjectType(oOcc))
                {
                    case -1879909117:
                    case -1879909116:
                    case -1020639365:
                    case -768828720:
                    case 1189339109:
                        cReturn = SEObjectFunctions.GetReferenceObjectsPath(oDoc, oOcc, bIgnoreParts, bOnlyVisible);
                        break;
                    case -1871757644:
                    case -848873917:
                    case 462094706:
                    case 462094710:
                    case 462094714:
                    case 462094718:
                    case 462094722:
                    case 462094738:
                        cReturn.Add(oOcc);
                        cReturn.Add(SEObjectFunctions.GetObjectParent(oOcc));
                        cReturn.Add(SEObjectFunctions.GetObjectParent(SEObjectFunctions.GetObjectParent(oOcc)));
                        break;
                }
                return cReturn;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// Each element of cOccObjPaths is itself a 1-based VB Collection holding one object path.
        /// When no Reference can be built for a path, its first element (index 1) is added as it
        /// is. If an exception occurs partway through, the paths added so far stay in the select
        /// set and the method returns false. A null argument also gives false.
        /// </summary>
        public bool ASM_SelectSetAddOccObjectPathCollection(object oDoc, Microsoft.VisualBasic.Collection cOccObjPaths, bool bReplace = false)
        {
            Reference oRef = null;
            SelectSet oSS;
            Microsoft.VisualBasic.Collection cOccObj1 = null;
            try
            {
                if (cOccObjPaths != null)
                {
                    oSS = SEObjectFunctions.GetDocumentSelectSet(oDoc);
                    // Clears the set before the loop so that, with bReplace, only the new paths
                    // remain.
                    if (bReplace)
                    {
                        oSS.RemoveAll();
                    }

                    for (int i = 1; i <= cOccObjPaths.Count; i++)
                    {
                        cOccObj1 = (Microsoft.VisualBasic.Collection)cOccObjPaths[i];
                        oRef = locCreateReferenceFromObjPath(cOccObj1);
                        if (oRef != null)
                        {
                            oSS.Add(oRef);
                        }
                        else
                        {
                            oSS.Add(cOccObj1[1]);
                        }
                    }

                    return true;
                }
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// Items 1 to Count-1 are selected through Occurrence.Select, and only when the top
        /// document is an assembly; a failure on one of them is swallowed. The last item goes into
        /// the select set through oSS.Add. For example, with Count 3, items 1 and 2 are selected
        /// and item 3 is added. An empty collection makes cOcc[cOcc.Count] throw, so the method
        /// returns false.
        /// </summary>
        public bool ASM_SelectSetAddTopOccCollection(object oTopDoc, Microsoft.VisualBasic.Collection cOcc, bool bReplace = false)
        {
            SelectSet oSS;
            int i;
            try
            {
                oSS = SEObjectFunctions.GetDocumentSelectSet(oTopDoc);
                if (bReplace)
                {
                    oSS.RemoveAll();
                }

                for (i = 1; i <= cOcc.Count - 1; i++)
                {
                    try
                    {
                        if (oTopDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument oAsm)
                        {
                            ((Occurrence)cOcc[i]).Select(false);
                        }
                    }
                    catch (Exception ex)
                    {
                    }
                }

                oSS.Add(cOcc[cOcc.Count]);
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Index 0 clears the whole select set; any other value removes that 1-based entry. Errors
        /// such as an out-of-range index are swallowed.
        /// </summary>
        public void ASM_SelectSetRemoveOccurrence(object oDoc, int Index)
        {
            try
            {
                SelectSet oSS = SEObjectFunctions.GetDocumentSelectSet(oDoc);
                if (Index == 0)
                {
                    oSS.RemoveAll();
                }
                else
                {
                    oSS.Remove(Index);
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// The last path element supplies the select set, and the first is the object to select.
        /// When no Reference can be built, an occurrence in the active document is selected with
        /// Select, and the display is refreshed so the change shows. In another document, the
        /// object is added to the set directly. A null path returns true without doing anything.
        /// </summary>
        public bool ASM_SelectSetAddOccurrence(List<object> cObjectPath, bool bReplace = false)
        {
            Reference oRef;

            try
            {
                if (cObjectPath != null)
                {
                    var oSS = SEObjectFunctions.GetDocumentSelectSet(cObjectPath[cObjectPath.Count - 1]);
                    oRef = locCreateReferenceFromObjPath(cObjectPath);

                    if (oRef != null)
                    {
                        if (bReplace)
                        {
                            oSS.RemoveAll();
                        }

                        oSS.Add(oRef);
                    }
                    else
                    {
                        if (bReplace)
                        {
                            oSS.RemoveAll();
                        }

                        // Compares object identity between the active document and the last path
                        // element.
                        if (oApp.ActiveDocument == cObjectPath[cObjectPath.Count - 1])
                        {
                            ((Occurrence)cObjectPath[0]).Select(bReplace);
                            oSS.RefreshDisplay();
                        }
                        else
                        {
                            oSS.Add(cObjectPath[0]);
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Mirrors ASM_SelectSetAddOccurrence: it removes the Reference built from the path, or the
        /// first element when no Reference can be built. Errors are swallowed.
        /// </summary>
        public void ASM_SelectSetRemoveOccurrence(List<object> cObjectPath)
        {
            Reference oRef;

            try
            {
                if (cObjectPath != null)
                {
                    var oSS = SEObjectFunctions.GetDocumentSelectSet(cObjectPath[cObjectPath.Count - 1]);
                    oRef = locCreateReferenceFromObjPath(cObjectPath);

                    if (oRef != null)
                    {
                        oSS.Remove(oRef);
                    }
                    else
                    {
                        oSS.Remove(cObjectPath[0]);
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Returns 0 when the document has no select set or the call throws.
        /// </summary>
        public int SelectSetCount(object oDoc)
        {
            try
            {
                return SEObjectFunctions.GetDocumentSelectSet(oDoc).Count;
            }
            catch (Exception ex)
            {
            }
            return 0;
        }
        /// <summary>
        /// Occurrence.Parent is the Occurrences collection, and its Parent is the owning document.
        /// The delete runs only if write access to that document is granted. The COM reference is
        /// released on every path that does not throw, and the method then returns true, even when
        /// nothing was deleted.
        /// </summary>
        public bool ASM_DeleteOccurrence(ref object oOcc)
        {
            try
            {
                if (oOcc is Occurrence oOcc1)
                {
                    if (SEObjectFunctions.SetSeekWriteAccess(((Occurrences)oOcc1.Parent).Parent, true))
                    {
                        oOcc1.Delete();
                    }
                }
                AlleVia.SMAP.Base.General.ReleaseComObject(oOcc, false);
                return true;
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// Resolves the document from either a document or an occurrence. It asks for write access
        /// and then places the file by name. A non-assembly document or any exception returns null.
        /// ErrCode and PreferOpenedDocForPlac are not touched.
        /// </summary>
        public object ASM_AddOccurrence(object oDocOrOcc, string sOccFile, bool PreferOpenedDocForPlac, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
        {
            bool bSeek;
            object oDoc;
            try
            {
                bSeek = true;
                oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                if (oDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument oAsm)
                {
                    // SeekWriteAccess takes its flag by ref, so bSeek must be a variable and
                    // cannot be a literal.
                    oAsm.SeekWriteAccess(ref bSeek);
                    return oAsm.Occurrences.AddByFilename(sOccFile);
                }
                return null;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// Places the part through the application's own command rather than the API. The file name
        /// is put on the clipboard, command 57637 is run, and the method then polls until the
        /// document's occurrence count rises above the starting count. It returns the last
        /// occurrence in the collection, or null if none appears in time or no document is open.
        /// </summary>
        public object ASM_AddOccurrenceByGUI(object oDoc, string sOccFile, bool PreferOpenedDocForPlace, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
        {
            try
            {
                object fOccurrence = null;
                if (oApp != null)
                {
                    if (oApp.Documents.Count > 0)
                    {
                        int iStartCount = SEObjectFunctions.GetDocumentOccurrencesCount(oDoc);

                        AlleVia.SMAP.Base.Utils.CopyFileNameToClipboard(ref sOccFile);
                        SolidEdgeCommands oCmds = new SolidEdgeCommands(this);
                        // Uses a longer wait (400) when the document already has occurrences and
                        // 10 when it is empty. Both values are passed to RunSynchronizedCommand as
                        // its timing argument.
                        int time = SEObjectFunctions.GetDocumentOccurrencesCount(oDoc) > 0 ? 400 : 10;
                        oCmds.RunSynchronizedCommand(57637, true, Convert.ToInt32(time), 100, 200);
                        // Polls up to 26 times with 200 ms sleeps, about 5.2 seconds in total. For
                        // example, with a starting count of 3, the first poll that sees 4 returns
                        // item 4.
                        for (int i = 0; i <= 25; i++)
                        {
                            if ((SEObjectFunctions.GetDocumentOccurrencesCount(oDoc)) > iStartCount)
                            {
                                fOccurrence = SEObjectFunctions.GetDocumentOccurrencesItem(oDoc, SEObjectFunctions.GetDocumentOccurrencesCount(oDoc));
                                if (fOccurrence != null)
                                {
                                    break;
                                }
                            }

                            System.Threading.Thread.Sleep(200);
                        }
                    }
                }

                return fOccurrence;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// Works like ASM_AddOccurrence but places the file with a transform. X, Y and Z are passed
        /// as the position and RX, RY and RZ as the rotations, in the units AddWithTransform
        /// expects.
        /// </summary>
        public object ASM_AddOccurrenceToPosition(object oDocOrOcc, string sOccFile, double X, double Y, double Z, double RX, double RY, double RZ, bool PreferOpenedDocForPlace, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
        {
            object oDoc;
            bool bSeek;
            try
            {
                oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bSeek = true;
                if (oDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument oAsm)
                {
                    oAsm.SeekWriteAccess(ref bSeek);
                    return oAsm.Occurrences.AddWithTransform(sOccFile, X, Y, Z, RX, RY, RZ);
                }
                return null;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// A file that does not exist returns null before the occurrence is touched. Otherwise the
        /// same object passed in is returned, even when it was not an Occurrence or write access
        /// was denied and nothing was replaced. bReplaceAll is passed on to Occurrence.Replace.
        /// </summary>
        public object ASM_ReplaceOccurrence(object oOcc, string sNewFile, bool bReplaceAll, bool PreferOpenedDocForPlace = false, UNICAD_ADD_DOCUMENT_ERRORS err = UNICAD_ADD_DOCUMENT_ERRORS.NONE)
        {
            try
            {
                if (!FileServer.FileExists(sNewFile))
                {
                    return null;
                }

                if (oOcc is Occurrence oOcc1)
                {
                    if (SEObjectFunctions.SetSeekWriteAccess(((Occurrences)oOcc1.Parent).Parent, true))
                    {
                        oOcc1.Replace(sNewFile, bReplaceAll);
                    }
                }

                return oOcc;
            }
            catch
            {
                return null;
            }
        }
        /// <summary>
        /// index is passed straight to Occurrences.Item. A non-assembly document, or an index the
        /// collection rejects, returns null.
        /// </summary>
        public object ASM_GetOccurrenceByIndex(object oInDoc, int index)
        {
            try
            {
                object oDoc;
                oDoc = SEObjectFunctions.GetObjectDocument(oInDoc);

                if (oDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument oAsm)
                {
                    return oAsm.Occurrences.Item(index);
                }
                return null;
            }
            catch
            {
                return null;
            }
        }
        /// <summary>
        /// Looks the occurrence up by name through the same Item call; a name that is not found
        /// throws and returns null.
        /// </summary>
        public object ASM_GetOccurrenceByName(object oInDoc, string sOccName)
        {
            try
            {
                object oDoc;
                oDoc = SEObjectFunctions.GetObjectDocument(oInDoc);

                if (oDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument oAsm)
                {
                    return oAsm.Occurrences.Item(sOccName);
                }

                return null;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// If the occurrence has exactly one relation and it is of the checked type 1959028688, the
        /// method returns true with no change. With bDeleteOthers, every relation is deleted,
        /// including ones of that type, and a new ground is added. Otherwise relations of that type
        /// are unsuppressed and all others suppressed, and a ground is added only if none of that
        /// type was found.
        /// </summary>
        public bool ASM_GroundOccurrence(object oOcc, bool bDeleteOthers = true)
        {
            try
            {
                var oR3DS = SEObjectFunctions.GetObjectRelations(oOcc);
                if (oR3DS is Relations3d oR3DS1)
                {
                    if (oR3DS1.Count == 1)
                    {
                        if (SEObjectFunctions.GetObjectType(oR3DS1.Item(1)) == 1959028688)
                        {
                            return true;
                        }
                    }
                }

                bool bHasGround = false;

                if (bDeleteOthers)
                {
                    // Passes false so that no relation is kept. bHasGround therefore stays false
                    // and a new ground is always added below.
                    ASM_DeleteAllRelations(oOcc, false);
                }
                else if (oR3DS is Relations3d oR3DS3)
                {
                    for (int i = 1; i <= oR3DS3.Count; i++)
                    {
                        if (SEObjectFunctions.GetObjectType(oR3DS3.Item(i)) == 1959028688)
                        {
                            SEObjectFunctions.SetRelationSupressStatus(oR3DS3.Item(i), false);
                            bHasGround = true;
                        }
                        else
                        {
                            SEObjectFunctions.SetRelationSupressStatus(oR3DS3.Item(i), true);
                        }
                    }
                }

                // Goes through Occurrence.Parent (Occurrences) and then its Parent, which is cast
                // to AssemblyDocument, to reach its Relations3d. The cast throws for any other
                // owner, which returns false.
                if (oOcc is Occurrence oOcc1)
                {
                    if (!bHasGround)
                    {
                        ((global::SolidEdge.Assembly.Interop.AssemblyDocument)((Occurrences)oOcc1.Parent).Parent).Relations3d.AddGround(oOcc1);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Starts command 33067 through StartCommand and does not wait for or check its result.
        /// </summary>
        public void ASM_UpdateAllRelationshipsCommand()
        {
            StartCommand(33067);
        }
        /// <summary>
        /// Returns 0 both for an object without relations and on error.
        /// </summary>
        public int ASM_Relations3DCount(object oDoc)
        {
            try
            {
                var oRels = SEObjectFunctions.GetObjectRelations(oDoc);
                if (oRels is Relations3d oRels1)
                {
                    return oRels1.Count;
                }
            }
            catch (Exception ex)
            {
            }
            return 0;
        }
        /// <summary>
        /// Walks from the last relation down and deletes only the first one of the checked type
        /// that it finds. It returns true even when none exists. The finally block releases the
        /// collection on success and on failure.
        /// </summary>
        public bool ASM_DeleteGroundRelation(object oOcc)
        {
            Relations3d oR3DS = null;
            try
            {
                oR3DS = SEObjectFunctions.GetObjectRelations(oOcc);
                // A downward loop keeps the indices still to be visited valid, because deleting
                // item i shifts only the items above it.
                for (int i = SEObjectFunctions.GetObjectCount(oR3DS); i >= 1; i += -1)
                {
                    if (SEObjectFunctions.GetObjectType(oR3DS.Item(i)) == 1959028688)
                    {
                        object oRel = oR3DS.Item(i);
                        SEObjectFunctions.ObjectDelete(ref oRel);
                        AlleVia.SMAP.Base.General.ReleaseComObject(oRel, false);
                        break;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                AlleVia.SMAP.Base.General.ReleaseComObject(oR3DS, false);
            }
        }
        /// <summary>
        /// Deletes relations from the last to the first, so each deletion leaves the lower indices
        /// in place. For example, with 3 relations it deletes items 3, 2 and 1. With
        /// bLetGroundAlive, relations of type 1959028688 are skipped. The collection is released in
        /// finally.
        /// </summary>
        public bool ASM_DeleteAllRelations(object oOcc, bool bLetGroundAlive)
        {
            object oR3DS = null;
            try
            {
                oR3DS = SEObjectFunctions.GetObjectRelations(oOcc);
                for (var i = SEObjectFunctions.GetObjectCount(oR3DS); i >= 1; i += -1)
                {
                    if (oR3DS is Relations3d oR3DS1)
                    {
                        if (!bLetGroundAlive || SEObjectFunctions.GetObjectType(oR3DS1.Item(i)) != 1959028688)
                        {
                            object oRel = oR3DS1.Item(i);
                            SEObjectFunctions.ObjectDelete(ref oRel);
                            AlleVia.SMAP.Base.General.ReleaseComObject(oRel, false);
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                AlleVia.SMAP.Base.General.ReleaseComObject(oR3DS, false);
            }
        }
        /// <summary>
        /// Passes straight to the helper with no try/catch, so errors reach the caller.
        /// </summary>
        public bool ASM_GetRelationSupressStatus(object oRelation)
        {
            return SEObjectFunctions.GetRelationSupressStatus(oRelation);
        }
        /// <summary>
        /// Index is the 1-based position in the object's relations. A false result also covers
        /// errors and non-relation objects.
        /// </summary>
        public bool ASM_GetRelationSupressStatus(object oOccObj, int Index)
        {
            try
            {
                var oR3DS = SEObjectFunctions.GetObjectRelations(oOccObj);
                if (oR3DS is Relations3d oR3DS1)
                {
                    return SEObjectFunctions.GetRelationSupressStatus(oR3DS1.Item(Index));
                }
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// No try/catch, so errors reach the caller, unlike the indexed overload below, which
        /// swallows them.
        /// </summary>
        public void ASM_SetRelationSupressStatus(object oRelation, bool Value)
        {
            SEObjectFunctions.SetRelationSupressStatus(oRelation, Value);
        }
        public void ASM_SetRelationSupressStatus(object oOccObj, int Index, bool Value)
        {
            try
            {
                var oR3DS = SEObjectFunctions.GetObjectRelations(oOccObj);
                if (oR3DS is Relations3d oR3DS1)
                {
                    ASM_SetRelationSupressStatus(oR3DS1.Item(Index), Value);
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Deletes the relation at the 1-based Index and releases its COM reference. It returns
        /// true even when the object has no Relations3d, and false only when an exception is
        /// thrown, for example for a bad index.
        /// </summary>
        public bool ASM_DeleteRelation(object oOcc, int Index)
        {
            try
            {
                var oR3DS = SEObjectFunctions.GetObjectRelations(oOcc);
                if (oR3DS is Relations3d oR3DS1)
                {
                    object oRel = oR3DS1.Item(Index);
                    SEObjectFunctions.ObjectDelete(ref oRel);
                    AlleVia.SMAP.Base.General.ReleaseComObject(oRel, false);
                }
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        #endregion
    }
}
