/*
 * Reads and writes the property sets of Solid Edge documents, and adds a few assembly and draft
 * helpers for relations, reference paths, occurrence activation, model links and sheet names. Each
 * public property method first resolves the document from a document or occurrence and saves
 * oApp.ScreenUpdating. It then calls a read or write Support1 helper, which hands back the
 * PropertySets and, for documents where IsDocFOA holds, switches to the first family member. The
 * work is done through the loc* helpers, and a Support2 call then restores the recorded member and
 * screen-updating state. A string key selects a property in the "Custom" set, while any other key
 * is resolved through SEFileProperties.GetStandartPropParam to a set and a property id. Write
 * paths save the PropertySets, and COM objects are released through General.ReleaseComObject in
 * finally blocks.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using AlleVia.Common.Streams;
using SolidEdge.Framework.Interop;
using SolidEdge.Assembly.Interop;
using SolidEdge.Part.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SolidEdge : ICAD, IDisposable
    {

        #region 2D

        /// <summary>
        /// Checks if a Relation is valid
        /// </summary>
        /// <param name="oDoc">Active document to be verified</param>
        /// <returns>
        /// Returns TRUE if all relations are valid
        /// </returns>
        public bool ASM_CheckRelations(object oDoc)
        {

            int iC;
            int iCrel;

            try
            {

                // A null collection skips the loop and falls through to the final false.
                object oRelCol = SEObjectFunctions.GetObjectRelations((oDoc));
                if (oRelCol != null)
                {
                    iC = SEObjectFunctions.GetObjectCount((oRelCol));
                    // COM collections here are 1-based, so the loop runs from 1 to the count.
                    // Items are checked only when the collection is a Relations3d; for any other
                    // collection type nothing is checked, and the method returns true.
                    for (iCrel = 1; iCrel <= iC; iCrel++)
                    {
                        ///Check for Relations3d
                        if (oRelCol is global::SolidEdge.Assembly.Interop.Relations3d && !ASM_CheckRelation(((global::SolidEdge.Assembly.Interop.Relations3d)oRelCol).Item((iCrel))))
                        {
                            // Stops at the first relation that ASM_CheckRelation rejects.
                            return false;
                        }
                    }
                    // Also reached when the collection is empty, so zero relations count as valid.
                    return true;
                }

            }
            catch (Exception ex)
            {
            }

            // Reached when the collection is null or any call throws, because the catch is empty.
            return false;

        }

        /// <summary>
        /// Returns Path from TopLevelDocument to Reference Object
        /// </summary>
        /// <param name="oRefCOMObject">SharedReference Object that is part of the main assembly</param>
        /// <returns>
        /// Null if oRefCOMObject is null or an error occurs, otherwise the path
        /// (ArrayList of Occurrences/Features) ending with the TopLevelDocument
        /// </returns>
        public ArrayList ASM_GetReferenceObjectPath(object oRefCOMObject)
        {
            // These constants are compared with the values returned by
            // SEObjectFunctions.GetObjectType, and they are used only by name below.
            const int iTypeReference = -768828720;
            const int iTypeSubFeatureLow = -1879909117;
            const int iTypeSubFeatureHigh = -1879909116;
            const int iTypeOccurrence = -1020639365;

            // oCOMObject walks upward from the reference. oTmpArray collects the path in order
            // from the innermost object outward.
            object oCOMObject = null;
            var oTmpArray = new ArrayList();
            object oNextCOMObject = null;
            object oDoc;

            try
            {

                if (oRefCOMObject != null)
                {
                    oCOMObject = oRefCOMObject;

                    // Climbs a chain of Reference objects through ImmediateParent for as long as
                    // the current object's type equals iTypeReference. The loop ends on a null
                    // parent or on the first object of another type.
                    while (oCOMObject != null && SEObjectFunctions.GetObjectType(oCOMObject) == iTypeReference)
                    {
                        // The parent is read before the referenced object is inspected, so the
                        // walk still advances when the inspection below throws.
                        oNextCOMObject = ((global::SolidEdge.Framework.Interop.Reference)(oCOMObject)).ImmediateParent;

                        // A failure while reading one Reference's Object drops only that entry
                        // from the path, not the whole walk.
                        try
                        {
                            // Only referenced objects of the two sub-feature types or the
                            // occurrence type are recorded; every other type is passed over
                            // silently.
                            switch (SEObjectFunctions.GetObjectType(((global::SolidEdge.Framework.Interop.Reference)(oCOMObject)).Object))
                            {
                                case iTypeSubFeatureLow:
                                case iTypeSubFeatureHigh:
                                case iTypeOccurrence:
                                    (oTmpArray).Add(((global::SolidEdge.Framework.Interop.Reference)(oCOMObject)).Object);
                                    break;
                            }
                        }
                        catch (Exception ex)
                        {
                        }

                        oCOMObject = oNextCOMObject;
                    }
                    // When the chain ends on a non-reference object, that object and its ancestors
                    // are added until the top-level document is reached.
                    if (oCOMObject != null)
                    {
                        oDoc = SEObjectFunctions.GetObjectTopLevelDocument(oCOMObject);
                        // A do-while is used, so the first non-reference object is always added
                        // before the document test runs.
                        do
                        {
                            (oTmpArray).Add(oCOMObject);
                            try
                            {
                                // Each step goes up two parent levels. If either GetObjectParent
                                // call throws, the climb stops with what has been collected so
                                // far.
                                oCOMObject = SEObjectFunctions.GetObjectParent(SEObjectFunctions.GetObjectParent(oCOMObject));
                            }
                            catch (Exception ex)
                            {
                                break;
                            }

                        } while (!((oCOMObject == oDoc)));
                    }

                    // The document that ends the climb is never added inside the loop. Appending
                    // the top-level document of the last entry makes a non-empty result end with
                    // it. For example, a Reference whose Object is an occurrence, with a
                    // non-reference parent X that is two levels below the document, gives
                    // [occurrence, X, document].
                    if (((oTmpArray).Count > 0))
                    {
                        // ADD TopLevelDocument to tmpOccArray
                        (oTmpArray).Add(SEObjectFunctions.GetObjectTopLevelDocument((oTmpArray[((oTmpArray).Count - 1)])));
                    }

                    // Can return an empty list when nothing matched, which is distinct from the
                    // null below.
                    return oTmpArray;
                }
            }
            catch (Exception ex)
            {

            }

            // Null when the input is null or an outer call such as GetObjectTopLevelDocument
            // throws.
            return null;

        }

        /// <summary>
        /// Activates Occurrence in an Assembly Document
        /// </summary>
        /// <param name="oOcc">Occurrence Object that needs to be activated</param>
        /// <param name="Value">Boolean value based on which activates and deactivates the Occurrence Object</param>
        /// <returns>
        /// Returns True if Occurrence was activated successfully
        /// </returns>
        public bool ASM_ActivateOccurrence(object oOcc, bool Value)
        {
            try
            {
                // Input that is not an Occurrence is ignored, and the method still returns true.
                if (oOcc is global::SolidEdge.Assembly.Interop.Occurrence)
                {
                    ((global::SolidEdge.Assembly.Interop.Occurrence)oOcc).Activate = Value;
                }
                return true;
            }
            catch (Exception ex)
            {
                // Only a failure while setting Activate produces false.
                return false;
            }
        }

        /// <summary>
        /// Returns the List of Model Links for a Draft Document
        /// </summary>
        /// <param name="oDoc">Active Draft Document</param>
        /// <returns>
        /// Empty List if Draft Document has no Model Links, or Returns List of Paths of Model Links
        /// </returns>
        public List<string> DFT_GetDocumentModelLinksPath(object oDoc)
        {
            // The list is created outside the try, so a failure partway through returns the links
            // collected so far, not an empty list.
            var lstStrModelLinkPaths = new List<string>();
            try
            {
                // Documents other than draft documents return the empty list.
                if ((SEObjectFunctions.GetDocumentType(oDoc) == global::SolidEdge.Framework.Interop.DocumentTypeConstants.igDraftDocument))
                {
                    // ModelLinks is 1-based, and its Count is re-read on every pass.
                    for (int i = 1; i <= ((global::SolidEdge.Draft.Interop.DraftDocument)oDoc).ModelLinks.Count; i++)
                    {
                        // Each link's FileName is passed through GetFileNameWithoutFamily before
                        // it is stored.
                        lstStrModelLinkPaths.Add(GetFileNameWithoutFamily(((global::SolidEdge.Draft.Interop.DraftDocument)oDoc).ModelLinks.Item(i).FileName));
                    }
                }

                return lstStrModelLinkPaths;

            }
            catch (Exception ex)
            {
                // Holds every path added before the exception.
                return lstStrModelLinkPaths;
            }
        }

        /// <summary>
        /// Returns the Count of Model Links for a Draft Document
        /// </summary>
        /// <param name="oDoc">Active Draft Document</param>
        /// <returns>
        /// Zero if Draft Document has no Model Links, or Returns Count of Model Links
        /// </returns>
        public int DFT_GetDocumentModelLinksCount(object oDoc)
        {
            try
            {
                // Zero is returned both for non-draft documents and on any failure, so callers
                // cannot tell these cases from a draft with no links.
                if ((SEObjectFunctions.GetDocumentType(oDoc) == global::SolidEdge.Framework.Interop.DocumentTypeConstants.igDraftDocument))
                {
                    return ((global::SolidEdge.Draft.Interop.DraftDocument)oDoc).ModelLinks.Count;
                }
                else
                {
                    return 0;
                }

            }
            catch (Exception ex)
            {
                return 0;
            }
        }

        /// <summary>
        /// Returns the name of the Active Sheet for a Draft Document
        /// </summary>
        /// <param name="oDoc">Active Draft Document</param>
        /// <returns>
        /// Empty String if oDoc is not a Draft Document, or Returns Name of the Active Sheet
        /// </returns>
        public string DFT_GetDocumentActiveSheetName(object oDoc)
        {
            try
            {
                // An empty string covers three cases: a non-draft document, a failure, and a sheet
                // whose name is empty.
                if ((SEObjectFunctions.GetDocumentType(oDoc) == global::SolidEdge.Framework.Interop.DocumentTypeConstants.igDraftDocument))
                {
                    return ((global::SolidEdge.Draft.Interop.DraftDocument)oDoc).ActiveSheet.Name;
                }
                else
                {
                    return "";
                }

            }
            catch (Exception ex)
            {
                return "";
            }
        }

        /// <summary>
        /// Alias that gives exactly the result of DFT_GetDocumentActiveSheetName.
        /// </summary>
        public string DFT_GetActiveSheetName(object oDoc)
        {
            return DFT_GetDocumentActiveSheetName(oDoc);
        }

        #endregion

        #region 3D

        /// <summary>
        /// Clears Team Center Custom Properties of a SolidEdge File
        /// </summary>
        /// <param name="sFile">File Name of the Solid Edge File</param>
        public void CleanUpTeamCenterProperties(string sFile)
        {

            // Starts as null so that the finally block can tell whether the object was created
            // before it calls Close.
            SEFileProperties oSEFileProperties = null;
            // Records the file's original read-only flag so the finally block can put it back
            // after the write.
            bool bIsReadOnly = false;

            try
            {
                oSEFileProperties = new SEFileProperties();

                // An empty name skips all writes, but the finally block still calls
                // UploadAfterEdit and the read-only checks.
                if (sFile.Length > 0)
                {
                    // The flag must be read before ClearReadOnly, or the original state would be
                    // lost.
                    bIsReadOnly = FileServer.IsReadOnly(sFile);
                    FileServer.ClearReadOnly(sFile);
                    oSEFileProperties.OpenPropertySetsForWriting(sFile, true);
                    // Blanks the IdNumber, RevisionNumber and ObjectUID CAD properties, then saves
                    // once for all three.
                    oSEFileProperties.SetProperty(((AlleVia.Common.Streams.CAD_ID)(AlleVia.Common.Streams.CAD_ID.CAD_ID_IdNumber)), "");
                    oSEFileProperties.SetProperty(((AlleVia.Common.Streams.CAD_ID)(AlleVia.Common.Streams.CAD_ID.CAD_ID_RevisionNumber)), "");
                    oSEFileProperties.SetProperty(((AlleVia.Common.Streams.CAD_ID)(AlleVia.Common.Streams.CAD_ID.CAD_ID_ObjectUID)), "");
                    oSEFileProperties.Save();
                }

                return;
            }
            catch (Exception ex)
            {
                // Failures are swallowed, so the caller cannot see whether the properties were
                // cleared.
                return;
            }
            finally
            {
                // The property sets are closed whether the save succeeded or an exception was
                // thrown.
                if (oSEFileProperties != null) oSEFileProperties.Close();
                FileServer.UploadAfterEdit(sFile, false, false);
                // Read-only is restored only when it was set before the edit.
                if (bIsReadOnly == true) FileServer.SetReadOnly(sFile);
            }

        }

        #endregion

        #region "11.3 Custom Properties"

        /// <summary>
        /// Get all Standard Properties from the Document's PropertySets
        /// </summary>
        /// <param name="oDocProps">Property Sets of the Document</param>
        /// <returns>
        /// All Standard Properties of the Document
        /// </returns>
        private System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> locGetAllStdProperties(global::SolidEdge.Framework.Interop.PropertySets oDocProps)
        {

            // Builds one CADProperty per standard id and per CAD id, each with an empty Name and
            // the id in EnumNumber.
            System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> mpReturn = null;
            int i = 0;
            AlleVia.SMAP.Base.CADProperty mp = null;

            try
            {
                mpReturn = new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
                // FILE_ID values 1 to 8 are read as STANDART-class entries. Because the key passed
                // to locGetProperty is an enum and not a string, the standard-property path is
                // taken.
                for (i = 1; i <= 8; i++)
                {
                    mp = new AlleVia.SMAP.Base.CADProperty();
                    mp.Name = "";
                    mp.PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_STANDART;
                    mp.EnumNumber = i;
                    mp.Value = locGetProperty(oDocProps, ((AlleVia.Common.Streams.FILE_ID)(i)));
                    mpReturn.Add(mp);
                }
                // CAD_ID values from 1 to GetCadIDMaximum() - 1 become EXTRA-class entries. For
                // example, a maximum of 5 reads ids 1 to 4, giving 8 + 4 = 12 entries in all.
                for (i = 1; i <= (this.GetCadIDMaximum() - 1); i++)
                {
                    mp = new AlleVia.SMAP.Base.CADProperty();
                    mp.Name = "";
                    mp.PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_EXTRA;
                    mp.EnumNumber = i;
                    // locGetProperty catches its own failures and returns an empty string, so an
                    // unreadable property gives a blank value and does not abort the list.
                    mp.Value = locGetProperty(oDocProps, ((AlleVia.Common.Streams.CAD_ID)(i)));
                    mpReturn.Add(mp);
                }
            }
            catch (Exception ex)
            {
                // Any exception that escapes discards the partial list and returns an empty one.
                return new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
            }

            return mpReturn;

        }

        /// <summary>
        /// Get all Custom Properties from the Document's PropertySets
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <returns>
        /// All Custom Properties of the Document
        /// </returns>
        private System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> locGetAllCustomProperties(global::SolidEdge.Framework.Interop.PropertySets oPropSets)
        {
            System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> mpReturn = null;
            int i = 0;
            int n = 0;
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            global::SolidEdge.Framework.Interop.Property oProp = null;
            AlleVia.SMAP.Base.CADProperty mp = null;

            try
            {
                mpReturn = new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
                // Only the "Custom" set is read. If this lookup fails, the outer catch returns an
                // empty list.
                oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item((object)"Custom");
                n = oProps.Count;
                // Items are 1-based. EnumNumber keeps the item index, so a skipped item leaves a
                // gap in the numbering.
                for (i = 1; i <= n; i++)
                {
                    // A property that cannot be read is skipped on its own, and the rest of the
                    // loop continues.
                    try
                    {
                        oProp = (global::SolidEdge.Framework.Interop.Property)oProps.Item(i);
                        mp = new AlleVia.SMAP.Base.CADProperty();
                        mp.PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_USER;
                        mp.Name = oProp.Name;
                        mp.EnumNumber = i;
                        // Convert.ToString turns a null Value into an empty string.
                        mp.Value = System.Convert.ToString(oProp.Value);
                        mpReturn.Add(mp);
                    }
                    catch (Exception ex)
                    {
                    }
                    // Each property's COM object is released inside the loop, so it is not held
                    // until the method ends.
                    if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                }
            }
            catch
            {
                return new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
            }
            finally
            {
                // The Properties collection is released on every path.
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
                if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
            }
            return mpReturn;
        }

        /// <summary>
        /// Get Property Value
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <param name="PropertyName">Property Name or Property Number</param>
        /// <returns>
        /// Property Value of the Property Name or Property Number captured from the Document's Property Sets
        /// </returns>
        private string locGetProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, object PropertyName)
        {
            string sParam1 = "";
            int iParam1 = 0;
            int iParam2 = 0;
            try
            {
                // The type test is exact, so only a real string is treated as a custom property
                // name; enum keys such as FILE_ID or CAD_ID take the standard path.
                if (PropertyName.GetType().Equals(typeof(string)))
                {
                    return locGetCustomProperty(oPropSets, System.Convert.ToString(PropertyName));
                }
                else
                {
                    // GetStandartPropParam fills sParam1 with the set, as text, and iParam2 with
                    // the property id inside that set.
                    SEFileProperties.GetStandartPropParam(PropertyName, ref sParam1, ref iParam2);
                    // Numeric set text is shifted by one and boxed as an int, so locGetStdProperty
                    // picks a set by index; for example, "2" selects set 3. Any other text is used
                    // as a set name.
                    if (int.TryParse(sParam1, out iParam1))
                    {
                        return locGetStdProperty(oPropSets, iParam1 + 1, iParam2);
                    }
                    else
                    {
                        return locGetStdProperty(oPropSets, (object)sParam1, iParam2);
                    }
                }
            }
            catch
            {
                // Any failure, including a null PropertyName, yields an empty string.
                return "";
            }
        }

        /// <summary>
        /// Set Property Value
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <param name="PropertyName">Property Name or Property Number</param>
        /// <param name="Value">Property Value</param>
        /// <returns>
        /// TRUE if set property is successful
        /// </returns>
        private bool locSetProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, object PropertyName, object Value)
        {
            string sParam1 = "";
            int iParam1 = 0;
            int iParam2 = 0;
            object oIParam1 = null;

            try
            {
                // String keys go to the "Custom" set; all other keys are mapped to a standard set
                // and id below.
                if (PropertyName.GetType().Equals(typeof(string)))
                {
                    // locSetCustomProperty catches its own exceptions, so a failed custom write
                    // does not reach the catch here, and the method returns true.
                    locSetCustomProperty(oPropSets, System.Convert.ToString(PropertyName), Value);
                }
                else
                {
                    SEFileProperties.GetStandartPropParam(PropertyName, ref sParam1, ref iParam2);
                    // The same mapping as in locGetProperty: a numeric set is shifted by one and
                    // boxed as an int, and any other text is kept as a set name.
                    if (int.TryParse(sParam1, out iParam1))
                    {
                        oIParam1 = iParam1 + 1;
                    }
                    else
                    {
                        oIParam1 = sParam1;
                    }
                    // locSetStdProperty lets its exceptions through, so a failed standard write
                    // returns false.
                    locSetStdProperty(oPropSets, oIParam1, iParam2, Value);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Prepares a document for reading and returns its PropertySets through outDocProps. For a
        /// document where IsDocFOA holds and an active member name exists, it turns off screen
        /// updating and calls ASM_ActivateMember with the first family member's name and the
        /// current name. That name is returned in outActMem so that Support2 can switch back. It
        /// returns true only when more than five property sets are present, and false on any
        /// exception.
        /// </summary>
        private bool locDocPropertyReadSupport1(object oDoc,  ref string outActMem, ref PropertySets outDocProps, Boolean bIsOccurrence = false)
        {
            try
            {
                if (IsDocFOA(oDoc))
                {
                    outActMem = ASM_GetActiveMemberName(oDoc);
                    if (!string.IsNullOrEmpty(outActMem))
                    {
                        // Screen updating is turned off only on this branch, which matches
                        // Support2: it restores screen updating only when the member name is
                        // non-empty.
                        oApp.ScreenUpdating = false;
                        ASM_ActivateMember(oDoc, ((AssemblyDocument)oDoc).AssemblyFamilyMembers.Item(1).MemberName, outActMem);
                    }
                    outDocProps = (PropertySets)((SolidEdgeDocument)oDoc).Properties;
                }
                else
                {
                    // For other documents, outActMem keeps whatever value the caller passed in.
                    outDocProps = (PropertySets)((SolidEdgeDocument)oDoc).Properties;
                }
                return outDocProps.Count > 5;
            }
            catch (Exception ex)
            {
                // On failure outDocProps may remain null. The callers in this file do not check
                // the return value, so their next use of the sets throws into their own catch.
                return false;
            }
        }

        /// <summary>
        /// Undoes locDocPropertyReadSupport1. It restores the saved screen-updating value and
        /// reactivates sActMem, and it does nothing when sActMem is null or empty.
        /// </summary>
        private void locDocPropertyReadSupport2(object oDoc, bool bScrUpdate, string sActMem)
        {
            if (!string.IsNullOrEmpty(sActMem))
            {
                oApp.ScreenUpdating = bScrUpdate;
                ASM_ActivateMember(oDoc, sActMem, "");
            }
        }

        /// <summary>
        /// Write counterpart of locDocPropertyReadSupport1. It first tries a check-out when the
        /// file lies under the cache path that IsDocOnTeamcenter tests, and then asks the document
        /// for write access. It returns false when write access is not granted, and only then does
        /// it switch family members and hand out the PropertySets.
        /// </summary>
        private bool locDocPropertyWriteSupport1(object oDoc, ref string outActMem, ref PropertySets outDocProps, Boolean bIsOccurrence = false)
        {
            bool lLocked = false;
            try
            {
                // The check-out attempt has its own empty catch, so any failure here still lets
                // the write-access request below run.
                try
                {
                    String sTmpFileName = ((SolidEdgeDocument)oDoc).FullName;
                    if (IsDocOnTeamcenter(sTmpFileName) == true)
                    {
                        // A check-out is attempted only for a file in the cache that is not
                        // already checked out.
                        if (!System.Convert.ToBoolean(oApp.SolidEdgeTCE.IsTeamCenterFileCheckedOut(sTmpFileName)))
                        {
                            string sRevUID;
                            string sItemUID;
                            oApp.SolidEdgeTCE.GetDocumentUID(sTmpFileName, out sRevUID, out sItemUID);
                            // A check-out is attempted when at least one of the two UIDs is
                            // non-null.
                            if (sRevUID != null || sItemUID != null)
                            {
                                oApp.SolidEdgeTCE.CheckOutDocumentsFromTeamCenterServer(sRevUID, sItemUID, false, null, default(DocumentDownloadLevel));
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                }
                ((SolidEdgeDocument)oDoc).SeekWriteAccess(out lLocked);
                // SeekWriteAccess must report true in lLocked to continue. Otherwise the method
                // returns false, and outDocProps and outActMem are left unset.
                if (!lLocked)
                {
                    return lLocked;
                }
            }
            catch (Exception ex)
            {
                return false;
            }

            // This member switch runs outside the try, so failures here reach the caller's catch
            // and not a false return.
            if (IsDocFOA(oDoc))

            {
                outActMem = ASM_GetActiveMemberName(oDoc);
                if (!string.IsNullOrEmpty(outActMem))
                {
                    oApp.ScreenUpdating = false;
                    ASM_ActivateMember(oDoc, ((AssemblyDocument)oDoc).AssemblyFamilyMembers.Item(1).MemberName, outActMem);
                }
                outDocProps = (PropertySets)((SolidEdgeDocument)oDoc).Properties;
            }
            else
            {

                outDocProps = (PropertySets)((SolidEdgeDocument)oDoc).Properties;
            }

            return true;
        }

        /// <summary>
        /// Writing needs the same restore step as reading, so the work is delegated to the read
        /// version.
        /// </summary>
        private void locDocPropertyWriteSupport2(object oDoc, bool bScrUpdate, string sActMem)
        {
            locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
        }

        /// <summary>
        /// Get Standard Property Value
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <param name="Param1">Property Set Name or Property Set Index</param>
        /// <param name="Param2">ID of the Property within the Property Set</param>
        /// <returns>
        /// Property Value of the Property captured from the Document's Property Sets
        /// </returns>
        private string locGetStdProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, object Param1, int Param2)
        {
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            global::SolidEdge.Framework.Interop.Property oProp = null;
            try
            {
                // The "MechanicalModeling" set is read only when the sets belong to a part,
                // sheet-metal or weldment document. Any other parent returns an empty string
                // without touching the set.
                if ((Param1 is string) && System.Convert.ToString(Param1) == "MechanicalModeling")
                {
                    if (!(oPropSets.Parent is PartDocument) &&
                        !(oPropSets.Parent is SheetMetalDocument) &&
                        !(oPropSets.Parent is WeldmentDocument))
                    {
                        return "";
                    }
                }
                // A boxed int selects the set by index, and anything else selects it by name;
                // locGetProperty prepares Param1 for exactly this choice.
                if (Param1 is int)
                {
                    oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item(System.Convert.ToInt32(Param1));
                }
                else
                {
                    oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item(System.Convert.ToString(Param1));
                }
                // The property is located by its numeric id inside the chosen set, not by its
                // name.
                oProp = (global::SolidEdge.Framework.Interop.Property)oProps.PropertyByID(Param2);
                return System.Convert.ToString(oProp.Value);
            }
            catch
            {
                // A missing set or id, or a failed conversion, gives an empty string.
                return "";
            }
            finally
            {
                // The property is released before the collection it came from, on every path.
                if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
            }
        }

        /// <summary>
        /// Set Standard Property Value: the set is chosen by index (a boxed int) or by name, the
        /// property by its id. Failures reach the caller.
        /// </summary>
        private void locSetStdProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, object Param1, int Param2, object Value)
        {
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            global::SolidEdge.Framework.Interop.Property oProp = null;
            try
            {
                // Uses the same index-or-name choice as locGetStdProperty but has no
                // MechanicalModeling guard, and it has no catch, so any failure reaches the
                // caller.
                if (Param1 is int)
                {
                    oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item(System.Convert.ToInt32(Param1));
                }
                else
                {
                    oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item(System.Convert.ToString(Param1));
                }
                oProp = (global::SolidEdge.Framework.Interop.Property)oProps.PropertyByID(Param2);
                oProp.Value = Value;
            }
            finally
            {
                // Released even when the write throws, before the exception leaves the method.
                if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
            }
        }

        /// <summary>
        /// Set Custom Property
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <param name="sPropName">Property Name</param>
        /// <param name="Value">Property Value</param>
        private void locSetCustomProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, string sPropName, object Value)
        {
            // Null is replaced with an empty string so that Add always receives a value.
            if (Value == null) Value = "";
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            global::SolidEdge.Framework.Interop.Property oProp = null;
            try
            {
                oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item((object)"Custom");
                try
                {
                    // An existing property with this name is deleted first so that Add below
                    // creates it fresh, which also lets the value's type change. A lookup that
                    // throws, for example when the name is absent, is caught, and the add still
                    // goes ahead.
                    oProp = (global::SolidEdge.Framework.Interop.Property)oProps.Item((object)sPropName);
                    if (oProp != null)
                    {
                        oProp.Delete();
                        AlleVia.SMAP.Base.General.ReleaseComObject((object)oProp);
                    }
                }
                catch (Exception ex)
                {
                    if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                }
                // Runs for both new and replaced properties, so after a successful call exactly
                // one property of this name holds Value.
                oProp = (global::SolidEdge.Framework.Interop.Property)oProps.Add((object)sPropName, Value);
                return;
            }
            catch (Exception ex)
            {
                // Failures such as a missing "Custom" set are swallowed, and the caller gets no
                // signal.
                return;
            }
            finally
            {
                if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
            }
        }

        /// <summary>
        /// Get Custom Property Value
        /// </summary>
        /// <param name="oPropSets">Property Sets of the Document</param>
        /// <param name="sPropName">Property Name</param>
        /// <returns>
        /// Returns Property Value if Property Name found in the Property Sets, else returns empty string
        /// </returns>
        private string locGetCustomProperty(global::SolidEdge.Framework.Interop.PropertySets oPropSets, string sPropName)
        {
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            global::SolidEdge.Framework.Interop.Property oProp = null;
            try
            {
                oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item((object)"Custom");
                try
                {
                    // When the name is absent, Item throws, and the empty catch leads to the
                    // empty-string return at the end.
                    oProp = (global::SolidEdge.Framework.Interop.Property)oProps.Item((object)sPropName);
                    return System.Convert.ToString(oProp.Value);
                }
                catch (Exception ex)
                {
                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                if (oProp != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
            }
            // Also returned when the "Custom" set itself cannot be read.
            return "";
        }

        /// <summary>
        /// Set Property Value for a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <param name="PropertyName">Property Name or Property Number</param>
        /// <param name="sValue">Property Value</param>
        /// <returns>
        /// TRUE if Set Property is sucessful
        /// </returns>
        public bool SetProperty(object oDocOrOcc, object PropertyName, object sValue)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            try
            {

                // When the stored text already equals Convert.ToString(sValue), the method returns
                // true without a check-out, a write access request or a save. Because a missing
                // property reads as "", setting "" or null on an absent property is also reported
                // as true without creating it.
                if (GetProperty(oDocOrOcc, PropertyName) == System.Convert.ToString(sValue))
                {
                    return true;
                }

                global::SolidEdge.Framework.Interop.SolidEdgeDocument oDoc = (global::SolidEdge.Framework.Interop.SolidEdgeDocument)SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                // The current screen-updating value is saved so that Support2 can restore it after
                // the write.
                bool bScrUpdate = oApp.ScreenUpdating;
                // Unlike the read methods, the member name is filled here before Support1. For a
                // document where IsDocFOA does not hold, Support1 leaves it unchanged, and
                // Support2 still calls ASM_ActivateMember when it is non-empty.
                string sActMem = ASM_GetActiveMemberName(oDoc);
                // The return value is not checked. When write access is refused, oPropSets stays
                // null, Save throws, and the method returns false.
                locDocPropertyWriteSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                bool retBool = locSetProperty(oPropSets, PropertyName, sValue);
                // Save persists the change in the property sets.
                oPropSets.Save();
                locDocPropertyWriteSupport2(oDoc, bScrUpdate, sActMem);
                return retBool;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                // The PropertySets are released whether the write succeeded or not.
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }
        }

        /// <summary>
        /// Get Property Value for a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <param name="PropertyName">Property Name or Property Number</param>
        /// <returns>
        /// Returns empty string if not found else returns Property Value
        /// </returns>
        public string GetProperty(object oDocOrOcc, object PropertyName)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            try
            {
                object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                // Starts empty so that only Support1, and only for IsDocFOA documents, can fill
                // it; otherwise Support2 does nothing.
                string sActMem = "";
                locDocPropertyReadSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                string sReturn = locGetProperty(oPropSets, PropertyName);
                // The member and screen state are restored before returning. This line is skipped
                // when an exception has already been thrown.
                locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
                return sReturn;
            }
            catch (Exception ex)
            {
                // An empty string here cannot be told apart from a property that exists with an
                // empty value.
                return "";
            }
            finally
            {
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }
        }

        /// <summary>
        /// Get All Properties of a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <returns>
        /// List of ALL Properties ie Standard Properties and Custom Properties
        /// </returns>
        public System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> GetAllProperties(object oDocOrOcc)
        {
            System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> mpReturn = null;
            global::SolidEdge.Framework.Interop.PropertySets oDocProps = null;

            try
            {
                mpReturn = new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
                object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                string sActMem = "";
                locDocPropertyReadSupport1(oDoc, ref sActMem, ref oDocProps, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                // Replaces the list created above. Standard entries come first, then custom
                // entries, in the order their helpers produce them.
                mpReturn = locGetAllStdProperties(oDocProps);
                mpReturn.AddRange(locGetAllCustomProperties(oDocProps));
                locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
            }
            catch (Exception ex)
            {
                // Unlike its sibling methods, which return empty lists, this one returns null on
                // failure.
                return null;
            }
            finally
            {
                if (oDocProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oDocProps);
            }

            return mpReturn;

        }

        /// <summary>
        /// Get Custom Properties of a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <returns>
        /// List of Custom Properties
        /// </returns>
        public System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> GetAllCustomProperties(object oDocOrOcc)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;

            try
            {

                object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                string sActMem = "";
                locDocPropertyReadSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                // Only custom entries are returned; locGetAllCustomProperties already turns a
                // missing "Custom" set into an empty list.
                System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> retMPs = locGetAllCustomProperties(oPropSets);
                locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
                return retMPs;
            }
            catch (Exception ex)
            {
                // Failures give an empty list, not null.
                return new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
            }
            finally
            {
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }
        }

        /// <summary>
        /// Get Standard Properties of a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <returns>
        /// List of Standard Properties
        /// </returns>
        public System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> GetAllStandardProperties(object oDocOrOcc)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            try
            {
                object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                string sActMem = "";
                locDocPropertyReadSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                // Returns the 8 FILE_ID entries plus the CAD_ID entries, or an empty list on
                // failure.
                System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty> retMPs = locGetAllStdProperties(oPropSets);
                locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
                return retMPs;
            }
            catch (Exception ex)
            {
                return new System.Collections.Generic.List<AlleVia.SMAP.Base.CADProperty>();
            }
            finally
            {
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }

        }

        /// <summary>
        /// Deletes Custom Property from a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <param name="PropertyName">Proeprty Name</param>
        public void DelCustomProperty(object oDocOrOcc, string PropertyName)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            try
            {
                // Uses the same custom lookup as GetProperty. An absent property or one with an
                // empty value returns at once, so an empty-valued custom property is never
                // deleted.
                if (GetProperty(oDocOrOcc, PropertyName).Length == 0)
                {
                    return;
                }
                global::SolidEdge.Framework.Interop.SolidEdgeDocument oDoc = (global::SolidEdge.Framework.Interop.SolidEdgeDocument)SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                // The member name is filled before Support1, as in SetProperty, so Support2
                // reactivates it when it is non-empty.
                string sActMem = ASM_GetActiveMemberName(oDoc);
                locDocPropertyWriteSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                // The deletion runs on the sets handed out by Support1 and is persisted by the
                // Save that follows.
                locDelCustomProperty(oPropSets, PropertyName);
                oPropSets.Save();
                locDocPropertyWriteSupport2(oDoc, bScrUpdate, sActMem);
                return;
            }
            catch (Exception ex)
            {
                // Any failure, including refused write access that leaves oPropSets null, ends
                // silently.
                return;
            }
            finally
            {
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }

        }

        /// <summary>
        /// Get Custom Properties of a Document or Occurrence
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <returns>
        /// Count of Custom Properties
        /// </returns>
        public int GetCustomPropertiesCount(object oDocOrOcc)
        {
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            global::SolidEdge.Framework.Interop.Properties oProps = null;
            try
            {
                object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bool bScrUpdate = oApp.ScreenUpdating;
                string sActMem = "";
                locDocPropertyReadSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence);
                // Counts only the "Custom" set, and does not include standard or CAD properties.
                oProps = (global::SolidEdge.Framework.Interop.Properties)oPropSets.Item((object)"Custom");
                int getCustomPropertiesCount = oProps.Count;
                locDocPropertyReadSupport2(oDoc, bScrUpdate, sActMem);
                return getCustomPropertiesCount;
            }
            catch (Exception ex)
            {
                // Zero on failure, which looks the same as a document with no custom properties.
                return 0;
            }
            finally
            {
                if (oProps != null) AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }
        }

        /// <summary>
        /// Writes Properties of a Document or Occurrence from CADPropertyManager
        /// </summary>
        /// <param name="oDocOrOcc">Document or Occurrence</param>
        /// <param name="oPropMan">CADPropertyManager object</param>
        /// <param name="bOverWrite">Boolean Value that enables to overwrite Properties</param>
        /// <returns>
        /// TRUE if CAD propvalues were succesfully written into the CAD model
        /// </returns>
        public bool WritePropManToDoc(object oDocOrOcc, I_PropMan oPropMan, bool bOverWrite)
        {
            // These are declared outside the try so that the finally block can restore the member
            // and screen state on every path.
            global::SolidEdge.Framework.Interop.PropertySets oPropSets = null;
            global::SolidEdge.Framework.Interop.SolidEdgeDocument oDoc = null;
            var bScrUpdate = false;
            String sActMem = "";
            try
            {
                FILE_ID eStdProp = (FILE_ID)(0);
                string sTmpValue = null;
                oDoc = (global::SolidEdge.Framework.Interop.SolidEdgeDocument)SEObjectFunctions.GetObjectDocument(oDocOrOcc);
                bScrUpdate = oApp.ScreenUpdating;
                sActMem = "";
                // This is the only caller that checks the write-access result. On false it returns
                // at once, and the finally block still runs Support2.
                if (!locDocPropertyWriteSupport1(oDoc, ref sActMem, ref oPropSets, oDocOrOcc is global::SolidEdge.Assembly.Interop.Occurrence)) return false;
                // FILE_ID values 1 to 8 are copied from the manager. A null value means the
                // property is left as it is, and one failing id does not stop the rest.
                for (int iStdPropId = 1; iStdPropId <= 8; iStdPropId++)
                {
                    eStdProp = (FILE_ID)iStdPropId;
                    try
                    {
                        sTmpValue = oPropMan.GetStd(eStdProp);
                        if (sTmpValue != null)
                        {
                            locSetProperty(oPropSets, eStdProp, sTmpValue);
                        }
                    }
                    catch
                    {
                    }
                }

                // For a file in the cache only IdNumber and ObjectUID are written, and all other
                // CAD ids are left alone.
                if (IsDocOnTeamcenter(((SolidEdgeDocument)SEObjectFunctions.GetObjectDocument(oDocOrOcc)).FullName))
                {
                    sTmpValue = oPropMan.GetCad(CAD_ID.CAD_ID_IdNumber);
                    if (sTmpValue != null)
                    {
                        locSetProperty(oPropSets, CAD_ID.CAD_ID_IdNumber, sTmpValue);
                    }
                    sTmpValue = oPropMan.GetCad(CAD_ID.CAD_ID_ObjectUID);
                    // ObjectUID needs a non-empty value, while IdNumber needs only a non-null one,
                    // so IdNumber can be blanked here but ObjectUID cannot.
                    if (!string.IsNullOrEmpty(sTmpValue))
                    {
                        locSetProperty(oPropSets, CAD_ID.CAD_ID_ObjectUID, sTmpValue);
                    }
                }
                else
                {
                    // Outside the cache, every CAD id from 1 to GetCadIDMaximum() - 1 that the
                    // manager returns as non-null is written.
                    for (int iCadIDNameId = 1; iCadIDNameId <= (this.GetCadIDMaximum() - 1); iCadIDNameId++)
                    {
                        try
                        {
                            sTmpValue = oPropMan.GetCad((CAD_ID)iCadIDNameId);
                            if (sTmpValue != null)
                            {
                                locSetProperty(oPropSets, (CAD_ID)iCadIDNameId, sTmpValue);
                            }
                        }
                        catch
                        {
                        }
                    }
                }
                string sTmpVal = "";
                // Collects the upper-cased names of the user-class properties in the manager, for
                // the overwrite pass below. Dictionary.Add throws on a second name that differs
                // only in case, which sends the method to the catch, returning false before any
                // save.
                Dictionary<string, byte> dicPIDs = new Dictionary<string, byte>();
                foreach (PropValTwin oPVT in oPropMan)
                {
                    // Only entries whose definition has the USER class are treated as custom
                    // properties; other classes were handled by the id loops above.
                    if ((int)oPropMan.GetPropDef(oPVT.Id_prop).SmapType == (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_USER)
                    {
                        dicPIDs.Add(oPVT.Name.ToUpper(), 0);
                        // A write is made only when the stored value is empty or differs from the
                        // manager's value, so unchanged properties are not touched.
                        sTmpVal = locGetProperty(oPropSets, oPVT.Name);
                        if (string.IsNullOrEmpty(sTmpVal))
                        {
                            locSetProperty(oPropSets, oPVT.Name, oPVT.strVal);
                        }
                        else if (sTmpVal != oPVT.strVal)
                        {
                            locSetProperty(oPropSets, oPVT.Name, oPVT.strVal);
                        }
                    }
                }
                // With bOverWrite, every custom property whose upper-cased name is not in the
                // manager is deleted. For example, a document property "note" stays when the
                // manager holds "NOTE".
                if (bOverWrite)
                {
                    // The list is read once, before any deletion, so deleting properties does not
                    // disturb the loop.
                    foreach (CADProperty oProp in locGetAllCustomProperties(oPropSets))
                    {
                        if (!dicPIDs.ContainsKey(oProp.Name.ToUpper()))
                        {
                            locDelCustomProperty(oPropSets, oProp.Name);
                        }
                    }
                }
                // Set 3 and id 3 are passed as ints, so the set is chosen by index. This write
                // throws on failure, which returns false with no save.
                locSetStdProperty(oPropSets, 3, 3, oPropMan.Format);
                // A single Save persists every change made above.
                oPropSets.Save();
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                // Runs on every path, including the early false. When no member was recorded,
                // sActMem is empty and Support2 returns without using oDoc, which may still be
                // null.
                locDocPropertyWriteSupport2(oDoc, bScrUpdate, sActMem);
                if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
            }
        }

        /// <summary>
        /// Checks if the File exists under Teamcenter Cache Directory
        /// </summary>
        /// <param name="sFile">Full File Name of the File</param>
        /// <returns>
        /// Returns TRUE if found in the Teamcenter Cache Directory
        /// </returns>
        public bool IsDocOnTeamcenter(String sFile)
        {
            // Without an application object there is no mode to query, so the answer is false.
            if (oApp == null)
            {
                return false;
            }
            try
            {
                bool bTECMode;
                // Outside this mode the cache path is not consulted, and the result is false.
                oApp.SolidEdgeTCE.GetTeamCenterMode(out bTECMode);
                if (bTECMode)
                {
                    String sTCECache;
                    oApp.SolidEdgeTCE.GetPDMCachePath(out sTCECache);
                    // A case-insensitive prefix test: a file is in the cache when its full name
                    // starts with the cache path, whatever the letter case.
                    return sFile.ToLower().StartsWith(sTCECache.ToLower());
                }
            }
            catch (Exception ex)
            {
            }
            // Also reached when a query throws or sFile is null, because the catch is empty.
            return false;
        }
        #endregion

    }
}
