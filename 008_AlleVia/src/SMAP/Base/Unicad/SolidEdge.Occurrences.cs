/*
 * Wraps Solid Edge assembly and part COM objects behind untyped `object` parameters. It lists,
 * finds, renames and transfers occurrences, reads and switches family members, and sets face
 * styles, visibility and the simplified/design state. Most methods type-test their argument, call
 * the COM API, and on a wrong type or any exception return a neutral value ("", null, false, 0 or
 * -1) instead of throwing. COM collections are walked 1-based, and results are copied into 0-based
 * arrays where arrays are returned. The methods that start commands need the shared `oApp` field,
 * and they select the target before starting the command.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SolidEdge : ICAD, IDisposable
    {
        /// <summary>
        /// Compared with the integer value of each occurrence's `Type` in `ASM_ContainsAssembly`.
        /// </summary>
        private const int AssemblyDocumentObjectType = -1879909116;
        /// <summary>
        /// Compared with occurrence `Type` in `ASM_ContainsPart`, and with
        /// `SEObjectFunctions.GetObjectType` in `ASM_SetOccurrenceDesign` to choose between the two
        /// pairs of commands.
        /// </summary>
        private const int ComponentDocumentObjectType = -1879909117;

        /// <summary>
        /// Asks the first model of the document to recompute its physical properties at the given
        /// density and accuracy. Weldment documents go through the typed `WeldmentModels` call,
        /// which takes one extra argument. Every other document goes through a late-bound
        /// `Models.Item(1)` call resolved at run time. All outputs land in local scratch variables
        /// that are never read, and any COM error is swallowed.
        /// </summary>
        private void locUpdatePhysicalProperties(object oDoc,double Density, double Accuracy)
        {
            // The same variables are passed for every output slot of matching type, so each slot
            // only needs a placeholder of the right kind.
            Array oMassProperties = new double[0];
            double oMatrix = 0d;
            int oLog = 0;
            try
            {
                // `as` gives null for any non-weldment object, which sends it down the `dynamic`
                // branch.
                WeldmentDocument oWDoc = oDoc as WeldmentDocument;
                if (oWDoc != null)
                    oWDoc.WeldmentModels.Item(1).ComputePhysicalProperties(Density, Accuracy, 0d, ref oMatrix, ref oMatrix, ref oMatrix, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMatrix, ref oLog);
                else
                    ((dynamic)oDoc).Models.Item(1).ComputePhysicalProperties(Density, Accuracy, out oMatrix, out oMatrix, out oMatrix, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, ref oMassProperties, out oMatrix, out oLog);
            }
            catch (Exception ex)
            {
            }
        }

        #region "Occurrences"
        /// <summary>
        /// Resolves the owning document first, so either an assembly or one of its occurrences can
        /// be passed. A count of 3 copies `Item(1)`..`Item(3)` into indices 0..2. A non-assembly
        /// gives an empty array, not null.
        /// </summary>
        public object[] ASM_GetAllOccurrences(object oDocOrOcc)
        {
            object oDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
            var oOccurrences = new object[0];
            var ii = default(int);
            var tA = default(int);
            if (oDoc is AssemblyDocument)
            {
                ii = ((AssemblyDocument)oDoc).Occurrences.Count;
                oOccurrences = new object[ii];
                for (tA = 1; tA <= ii; tA++)
                    oOccurrences[tA - 1] = ((AssemblyDocument)oDoc).Occurrences.Item(tA);
            }
            return oOccurrences;
        }
        /// <summary>
        /// Activates the member only when its name differs, ignoring case, from the active one. An
        /// empty `sActiveMember` makes it read the active name from the window caption first.
        /// Non-assembly documents are ignored.
        /// </summary>
        public void ASM_ActivateMember(object oDoc, string sMemberName, string sActiveMember = "")
        {
            if (oDoc is AssemblyDocument)
            {
                if (string.IsNullOrEmpty(sActiveMember))
                    sActiveMember = ASM_GetActiveMemberName(oDoc);
                if (string.Compare(sActiveMember, sMemberName, true) != 0)
                    ((AssemblyDocument)oDoc).AssemblyFamilyMembers.ActivateMember(sMemberName);
            }
        }
        /// <summary>
        /// Takes the text after the last "!" in the first window's caption. For a read-only
        /// document it stops before the last "][". Example: "Asm.asm!M1][RO]" has "!" at 7 and "]["
        /// at 10, so `Substring(8, 2)` gives "M1". A read-only caption without "][" yields a
        /// negative length, which throws and returns "".
        /// </summary>
        public string ASM_GetActiveMemberName(object oDoc)
        {
            try
            {
                var oWindow = (Window)((SolidEdgeDocument)oDoc).Windows.Item(1);
                if (oWindow.Caption.Contains("!"))
                {
                    var iLastCharIndex = oWindow.Caption.Length;
                    if (((SolidEdgeDocument)oDoc).ReadOnly)
                        iLastCharIndex = oWindow.Caption.LastIndexOf("][");
                    return oWindow.Caption.Substring(oWindow.Caption.LastIndexOf("!") + 1, iLastCharIndex - oWindow.Caption.LastIndexOf("!") - 1);
                }
                return "";
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// True only for an assembly with at least one family member. Any other type, or a COM
        /// error, gives false.
        /// </summary>
        public bool IsDocFOA(object oDoc)
        {
            try
            {
                if (oDoc is AssemblyDocument)
                    return ((AssemblyDocument)oDoc).AssemblyFamilyMembers.Count > 0;
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// Same test for parts, using `FamilyMembers`. Non-parts and errors give false.
        /// </summary>
        public bool IsDocFOP(object oDoc)
        {
            try
            {
                if (oDoc is PartDocument)
                    return ((PartDocument)oDoc).FamilyMembers.Count > 0;
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// Looks the document up by full file name and defers to the object overload, which returns
        /// false for anything that is not an `AssemblyDocument`.
        /// </summary>
        public bool IsDocFOA(string  sFullFileName)
        {
         return   IsDocFOA(GetDocumentCOMObjectByFullName(sFullFileName)   );
        }
        public bool IsDocFOP(string sFullFileName)
        {
            return IsDocFOP(GetDocumentCOMObjectByFullName(sFullFileName));
        }

        //  ================================================================================================
        // updates the pathfinder.
        // gets called after creating, deleting , transfering occurrence
        //  ================================================================================================
        public void ASM_UpdatePathfinder(object oDoc)
        {
            // Non-assembly documents are passed over without error.
            if (oDoc is AssemblyDocument)
                ((AssemblyDocument)oDoc).UpdatePathfinder((AssemblyPathfinderUpdateConstants)4);
        }
        /// <summary>
        /// Linear 1-based scan comparing each occurrence's file name, after
        /// `GetFileNameWithoutFamily`, with `sFile` ignoring case. The first match wins, and no
        /// match or a non-assembly gives null.
        /// </summary>
        public object ASM_GetOccurrenceByFullName(object oDoc, string sFile)
        {
            if (oDoc is AssemblyDocument == false)
                return null;
            for (int ii = 1, loopTo = ((AssemblyDocument)oDoc).Occurrences.Count; ii <= loopTo; ii++)
            {
                if (string.Compare(GetFileNameWithoutFamily(((AssemblyDocument)oDoc).Occurrences.Item(ii).OccurrenceFileName), sFile, true) == 0)
                    return ((AssemblyDocument)oDoc).Occurrences.Item(ii);
            }
            return null;
        }
        /// <summary>
        /// The tube's parent is taken as the occurrence, and the parent of that parent as the
        /// document. If the second step throws, `OutOcc` is already assigned while `OutDoc` keeps
        /// its prior value.
        /// </summary>
        public void ASM_GetOccurrenceByTube(object oTube, ref object OutDoc, ref object OutOcc)
        {
            try
            {
                OutOcc = ((Tube)oTube).Parent;
                OutDoc =SEObjectFunctions.GetDoubleParent(OutOcc);
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Null for non-occurrences and when `GetTube` throws.
        /// </summary>
        public object ASM_GetOccurrenceTubeObject(object oOcc)
        {
            try
            {
                if (oOcc is Occurrence)
                    return ((Occurrence)oOcc).GetTube();
                else
                    return null;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
        /// <summary>
        /// No-op for anything that is not an `Occurrence`. The getter below returns false in the
        /// same cases.
        /// </summary>
        public void ASM_SetOccurrenceLocatable(object oOcc, bool bLocatable)
        {
            try
            {
                if (oOcc is Occurrence)
                    ((Occurrence)oOcc).Locatable = bLocatable;
            }
            catch (Exception ex)
            {
            }
        }
        public bool ASM_GetOccurrenceLocatable(object oOcc)
        {
            try
            {
                if (oOcc is Occurrence)
                    return ((Occurrence)oOcc).Locatable;
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// The list is copied to an `object[]` because `TransferOccurrences` takes an array by
        /// `ref`. The caller's `ArrayList` is never reassigned. The result is false only when an
        /// exception is thrown.
        /// </summary>
        public bool ASM_TransferOccurrence(object oDoc, ref ArrayList aCOMOccObjects, object oSubAsm = null)
        {
            try
            {
                var oArr = aCOMOccObjects.ToArray(typeof(object));
                if (oDoc is AssemblyDocument)
                    ((AssemblyDocument)oDoc).TransferOccurrences(ref oArr, oSubAsm);
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Wraps the single occurrence in a one-element array for the same call. After a successful
        /// transfer, the COM object is released and the caller's variable is set to null, so the
        /// caller must not use its old reference afterwards.
        /// </summary>
        public bool ASM_TransferOccurrence(object oDoc, ref object oCOMOccObject, object oSubAsm = null)
        {
            try
            {
                var oArr = Array.CreateInstance(typeof(object), 1);
                oArr.SetValue(oCOMOccObject, 0);
                if (oDoc is AssemblyDocument)
                    ((AssemblyDocument)oDoc).TransferOccurrences(ref oArr, oSubAsm);
                General.ReleaseComObject(oCOMOccObject, false);
                oCOMOccObject = null;
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// The key text is built by `locGetOccurrenceRefKey` from the array returned by
        /// `GetOccurrenceRefKeyArray`. Any failure gives "".
        /// </summary>
        public string ASM_GetOccurrenceReferenceKey(object oOcc)
        {
            try
            {
                var oRefKeyArr = SEObjectFunctions.GetOccurrenceRefKeyArray(oOcc);
                return locGetOccurrenceRefKey(oRefKeyArr);
            }
            catch (Exception ex)
            {
                return "";
            }
        }

        public string ASM_RenameOccurrence(object oOccObj, string sNewNameWithoutSuffix)
        {
            try
            {
                // Tries name:1, name:2 and so on until the setter accepts one; a rejected name
                // that is already in use throws and is swallowed, so the first free suffix wins.
                // Returns the name actually set, or "" when the object is not an Occurrence or
                // the name is rejected for another reason.
                for (int i = 1; i <= 1000000000; i++)
                {
                    // The inner try lets a single rejected suffix fail without leaving the loop.
                    // With "Bolt:1" and "Bolt:2" in use, the third pass sets and returns "Bolt:3".
                    try
                    {
                        // rename component occurrence
                        if (oOccObj is Occurrence)
                            ((Occurrence)oOccObj).Name = sNewNameWithoutSuffix + ":" + i;
                        else
                            return "";
                        // return new name
                        return sNewNameWithoutSuffix + ":" + i;
                    }
                    catch (Exception ex)
                    {
                        if (!locOccurrenceNameTaken(oOccObj, sNewNameWithoutSuffix + ":" + i))
                            return "";
                    }
                }
                return "";
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// Treats the occurrence's `Parent` as its `Occurrences` collection and compares names
        /// ignoring case. If that cast throws inside the rename catch block, the exception reaches
        /// the rename method's outer catch, which returns "".
        /// </summary>
        private bool locOccurrenceNameTaken(object oOccObj, string sName)
        {
            var oOccs = (Occurrences)((Occurrence)oOccObj).Parent;
            for (int ii = 1, loopTo = oOccs.Count; ii <= loopTo; ii++)
            {
                if (string.Compare(oOccs.Item(ii).Name, sName, true) == 0)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// `oDoc` is not read. The index comes from the occurrence alone, and -1 means not an
        /// occurrence or a COM error.
        /// </summary>
        public int ASM_GetOccurrenceIndex(object oDoc, object oOcc)
        {
            try
            {
                if (oOcc is Occurrence)
                    return ((Occurrence)oOcc).Index;
            }
            catch (Exception ex)
            {
            }
            return -1;
        }
        /// <summary>
        /// Sets `Visible` on every reference plane in turn. An exception stops the loop and leaves
        /// the planes already changed as they are.
        /// </summary>
        public void ASM_SetRefrencePlanesVisibility(object oDoc, bool bRefPlanesVisible)
        {
            try
            {
                if (oDoc is AssemblyDocument)
                {
                    var oRefPlanes = ((AssemblyDocument)oDoc).AsmRefPlanes;
                    for (int i = 1, loopTo = oRefPlanes.Count; i <= loopTo; i++)
                        oRefPlanes.Item(i).Visible = bRefPlanesVisible;
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Returns false when `oApp` is not set. When the requested state already matches
        /// `UseSimplified`, it returns true without doing anything. Otherwise it selects the
        /// occurrence and starts one of four commands, chosen by whether the object type equals
        /// `ComponentDocumentObjectType` and by `bUseSimplify`.
        /// </summary>
        public bool ASM_SetOccurrenceDesign(object oOccObj, bool bUseSimplify)
        {
            try
            {
                if (oApp is object)
                {
                    if (bUseSimplify != ASM_GetOccurrenceDesign(oOccObj))
                    {
                        if (oOccObj is Occurrence)
                            ((Occurrence)oOccObj).Select(true);
                        if (SEObjectFunctions.GetObjectType(oOccObj) == ComponentDocumentObjectType)
                        {
                            if (bUseSimplify)
                                oApp.StartCommand((SolidEdgeCommandConstants)33118);
                            else
                                oApp.StartCommand((SolidEdgeCommandConstants)33121);
                        }
                        else if (bUseSimplify)
                            oApp.StartCommand((SolidEdgeCommandConstants)33140);
                        else
                            oApp.StartCommand((SolidEdgeCommandConstants)33141);
                    }
                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// False for non-occurrences and on error, so a failed read cannot be told apart from a
        /// design-state occurrence.
        /// </summary>
        public bool ASM_GetOccurrenceDesign(object oOccObj)
        {
            try
            {
                if (oOccObj is Occurrence)
                    return ((Occurrence)oOccObj).UseSimplified;
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// Adds the path to the select set first, then starts the command with that selection in
        /// place. Returns false when `oApp` is missing or either call throws.
        /// </summary>
        public bool ASM_FitOccurrence(List<object> cObjectPath)
        {
            try
            {
                if (oApp is object)
                {
                    ASM_SelectSetAddOccurrence(cObjectPath, true);
                    oApp.StartCommand((SolidEdgeCommandConstants)33023);
                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// The flag chooses `UpdateDocument` (this document only) over `UpdateAll`. A non-assembly
        /// returns true without updating anything.
        /// </summary>
        public bool ASM_UpdateAll(object oDoc, bool UpdateOneDocOnly = true)
        {
            try
            {
                object oExactDoc = SEObjectFunctions.GetObjectDocument(oDoc);
                if (oExactDoc is AssemblyDocument)
                {
                    if (UpdateOneDocOnly)
                        ((AssemblyDocument)oExactDoc).UpdateDocument();
                    else
                        ((AssemblyDocument)oExactDoc).UpdateAll();
                }

                return true;
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// Gets the occurrence collection through `GetDocumentOccurrences` and returns true at the
        /// first occurrence whose type equals `AssemblyDocumentObjectType`. A null collection or
        /// any exception gives false.
        /// </summary>
        public bool ASM_ContainsAssembly(object oDoc)
        {
            try
            {
                object oOccs = SEObjectFunctions.GetDocumentOccurrences(oDoc);
                if (oOccs is object)
                {
                    if (oOccs is Occurrences)
                    {
                        for (int ii = 1, loopTo = ((Occurrences)oOccs).Count; ii <= loopTo; ii++)
                        {
                            if ((int)((Occurrences)oOccs).Item(ii).Type == AssemblyDocumentObjectType)
                                return true;
                        }
                    }
                    else
                    {
                        for (int ii = 1, loopTo1 = ((Occurrences)oOccs).Count; ii <= loopTo1; ii++)
                        {
                            if ((int)((Occurrences)oOccs).Item(ii).Type == AssemblyDocumentObjectType)
                                return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// Same scan as `ASM_ContainsAssembly`, matching `ComponentDocumentObjectType` instead.
        /// </summary>
        public bool ASM_ContainsPart(object oDoc)
        {
            try
            {
                object oOccs = SEObjectFunctions.GetDocumentOccurrences(oDoc);
                if (oOccs is object)
                {
                    if (oOccs is Occurrences)
                    {
                        for (int ii = 1, loopTo = ((Occurrences)oOccs).Count; ii <= loopTo; ii++)
                        {
                            if ((int)((Occurrences)oOccs).Item(ii).Type == ComponentDocumentObjectType)
                                return true;
                        }
                    }
                    else
                    {
                        for (int ii = 1, loopTo1 = ((Occurrences)oOccs).Count; ii <= loopTo1; ii++)
                        {
                            if ((int)((Occurrences)oOccs).Item(ii).Type == ComponentDocumentObjectType)
                                return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// Resolves the document so an occurrence can be passed as well. Non-assemblies and errors
        /// give 0.
        /// </summary>
        public int ASM_GetDocumentOccurrencesCount(object oDoc)
        {
            try
            {
                object oExactDoc = SEObjectFunctions.GetObjectDocument(oDoc);
                if (oExactDoc is AssemblyDocument)
                    return ((AssemblyDocument)SEObjectFunctions.GetObjectDocument(oDoc)).Occurrences.Count;
            }
            catch
            {
            }

            return 0;
        }
        /// <summary>
        /// "" for non-occurrences or when reading the name throws.
        /// </summary>
        public string ASM_GetOccurrenceName(object oOcc)
        {
            try
            {
                if (oOcc is Occurrence)
                    return ((Occurrence)oOcc).Name;
                else
                    return "";
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// The last path element is the target and is also passed to
        /// `locCreateReferenceFromObjPath`. When no reference can be built (for example, a path of
        /// two or fewer items), the style is applied directly to the first element as an
        /// occurrence. When a reference is built, its `Style` is set by name instead. Returns true
        /// when the path is non-null and nothing throws, even if the first element is not an
        /// `Occurrence`.
        /// </summary>
        public bool ASM_SetOccurrenceFaceStyle(List<object> cCOMOccPath, string sFaceName, int FaceIndex)
        {
            try
            {
                if (cCOMOccPath is object)
                {
                    object oDoc = null;
                    object oOcc = null;
                    oOcc = cCOMOccPath[cCOMOccPath.Count - 1];
                    var oRef = locCreateReferenceFromObjPath(cCOMOccPath);
                    if (oRef is null)
                    {
                        var oRootOcc = cCOMOccPath[0];
                        // Buffer for the container document's matrix. Its values are not used
                        // afterwards.
                        var oMatrix = Array.CreateInstance(typeof(double), 16);
                        if (oRootOcc is Occurrence)
                        {
                            try
                            {
                                ((Occurrence)oRootOcc).TopLevelDocument.GetContainerDocumentAndMatrixOfIPADoc(ref oDoc, ref oMatrix);
                            }
                            catch
                            {
                            }

                            // With no container document found, the last path element is used as
                            // the document that supplies the face styles.
                            if (oDoc is null)
                                oDoc = oOcc;
                            // A non-empty style name overrides the passed `FaceIndex`.
                            if (!string.IsNullOrEmpty(sFaceName))
                                FaceIndex =locGetFaceStyleIndexFromName(oDoc, sFaceName);
                            // Tries the container document's style table first. On failure it uses
                            // the table of the assembly owning the occurrence (the `Parent` of its
                            // `Occurrences` collection).
                            try
                            {
                                ((Occurrence)oRootOcc).FaceStyle = ((FaceStyles)((AssemblyDocument)oDoc).FaceStyles).Item(FaceIndex);
                            }
                            catch
                            {
                                ((Occurrence)oRootOcc).FaceStyle = ((FaceStyles)((AssemblyDocument)((Occurrences)((Occurrence)oRootOcc).Parent).Parent).FaceStyles).Item(FaceIndex);
                            }
                        }
                    }
                    else
                    {
                        // A reference needs a style name. When only an index is given and the
                        // target is an assembly, the name is read from that assembly's style at
                        // `FaceIndex`.
                        if (oOcc is AssemblyDocument && sFaceName.Length == 0)
                            sFaceName = ((FaceStyle)((FaceStyles)((AssemblyDocument)oOcc).FaceStyles).Item(FaceIndex)).StyleName;
                        oRef.Style = sFaceName;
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
        /// Uses the first occurrence's top-level container as the style source, falling back to
        /// `oDoc`. An empty list makes the lookup throw, so the method falls back, loops over
        /// nothing and returns true. A failing occurrence is skipped, so true does not mean every
        /// occurrence changed.
        /// </summary>
        public bool ASM_SetTopOccurrencesFaceStyle(object oDoc, List<object> aOccurrences, string sFaceName, int FaceIndex)
        {
            try
            {
                object oTopDoc = null;
                try
                {
                    var oMatrix = Array.CreateInstance(typeof(double), 16);
                    var _with1 = (Occurrence)aOccurrences[0];
                    _with1.TopLevelDocument.GetContainerDocumentAndMatrixOfIPADoc(ref oTopDoc, ref oMatrix);
                }
                catch
                {
                }

                if (oTopDoc is null)
                    oTopDoc = oDoc;
                if (!string.IsNullOrEmpty(sFaceName))
                    FaceIndex = locGetFaceStyleIndexFromName(oTopDoc, sFaceName);
                foreach (var oOcc in aOccurrences)
                {
                    try
                    {
                        ((Occurrence)oOcc).FaceStyle = ((FaceStyles)((AssemblyDocument)oTopDoc).FaceStyles).Item(FaceIndex);
                    }
                    catch
                    {
                        // Second attempt reads the style from the occurrence's own parent
                        // assembly. If that also fails, the occurrence keeps its style.
                        try
                        {
                            ((Occurrence)oOcc).FaceStyle = ((FaceStyles)((AssemblyDocument)((Occurrences)((Occurrence)oOcc).Parent).Parent).FaceStyles).Item(FaceIndex);
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
            }

            return false;
        }
        /// <summary>
        /// The path is read as: element 0 is the leaf object, the last element is the assembly that
        /// creates references, and the elements between are occurrences. Each occurrence wraps the
        /// reference built so far. Example with four items `[obj, occA, occB, asm]`: first
        /// `asm.CreateReference(occA, obj)`, then the loop runs once to wrap that result in `occB`.
        /// Two or fewer items, or an exception outside the loop, give null.
        /// </summary>
        private Reference locCreateReferenceFromObjPath(List<object> cObjectPath)
        {
            try
            {
                if (cObjectPath.Count <= 2)
                    return null;
                object oCreatedRef = null;
                var oAsm = (AssemblyDocument)cObjectPath[cObjectPath.Count - 1];
                if (cObjectPath.Count > 2)
                    oCreatedRef = oAsm.CreateReference((Occurrence)cObjectPath[1], cObjectPath[0]);
                int ii=2;
                // A failed wrap step is skipped, and the loop continues with the reference built
                // so far.
                while(ii<=(cObjectPath.Count - 2)){
                    try
                    {
                        oCreatedRef = oAsm.CreateReference((Occurrence)cObjectPath[ii], oCreatedRef);
                    }
                    catch (Exception ex)
                    {
                    }
                    ii++;
                }
                return (Reference)oCreatedRef;
            }
            catch (Exception ex)
            {
                return null;
            }
        }



        #endregion



    }
}
