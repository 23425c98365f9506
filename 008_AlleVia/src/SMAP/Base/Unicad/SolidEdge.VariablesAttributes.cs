/*
 * This code adapts Solid Edge documents to the program's CAD interface. It turns Solid Edge
 * unit-type codes into UNIT_CLASS values and back, and reads document variables into a keyed
 * Collection of CADVariable with display values in millimetres, degrees or square millimetres. It
 * finds coordinate systems and open documents by index or name, and reads, writes and deletes
 * named attribute sets on objects. It also walks assembly container chains, lists material
 * libraries, and applies materials to documents, occurrences or files. Most public methods catch
 * every exception and return null, false, 0 or an empty or partial collection, so callers must
 * check results. Several methods depend on the shared oApp and ActiveDocument state and return
 * null or false when oApp is null.
 */
namespace AlleVia.SMAP.Base.Unicad {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using AlleVia.Base;
    using AlleVia.Common.Streams;
    using global::SolidEdge.Assembly.Interop;
    using global::SolidEdge.Draft.Interop;
    using global::SolidEdge.Framework.Interop;
    using global::SolidEdge.FrameworkSupport.Interop;
    using global::SolidEdge.Part.Interop;
    using AlleVia.SMAP.Base;
    using Microsoft.VisualBasic;
    using Attribute = global::SolidEdge.Framework.Interop.Attribute;

    public partial class SolidEdge : ICAD, IDisposable {

        #region Private methods
        #region locGetUnitClassByUnitsType
        /// <summary>
        /// Code 3 is mass and code 58 is unitless. Any code without a case also gives uccNone, so
        /// an unknown code cannot be told apart from 58 afterwards.
        /// </summary>
        public UNIT_CLASS locGetUnitClassByUnitsType(int UnitsType) {
            switch (UnitsType) {
                case 1:
                    return UNIT_CLASS.uccDistance;
                case 2:
                    return UNIT_CLASS.uccAngle;
                case 13:
                    return UNIT_CLASS.uccSurfaceArea;
                case 16:
                    return UNIT_CLASS.uccOther;
                case 3:
                    // mass [kg]
                    return UNIT_CLASS.uccMass;
                case 58:
                    // Unitless
                    return UNIT_CLASS.uccNone;
                default:
                    return UNIT_CLASS.uccNone;
            }
        }
        #endregion locGetUnitClassByUnitsType

        #region locGetUnitTypeByUnitClass
        /// <summary>
        /// This is the reverse of locGetUnitClassByUnitsType, but uccMass has no case here and
        /// falls to the default of 1. So the code 3 goes out as uccMass and comes back as 1, the
        /// distance code.
        /// </summary>
        public int locGetUnitTypeByUnitClass(AlleVia.Common.Streams.UNIT_CLASS UnitClass) {
            switch (UnitClass) {
                case UNIT_CLASS.uccAngle:
                    return 2;
                case UNIT_CLASS.uccDistance:
                    return 1;
                case UNIT_CLASS.uccNone:
                    return 58;
                case UNIT_CLASS.uccOther:
                    return 16;
                case UNIT_CLASS.uccSurfaceArea:
                    return 13;
                default:
                    return 1;
            }
        }
        #endregion locGetUnitTypeByUnitClass
        #endregion Private methods

        #region Public methods
        /// <summary>
        /// The query runs against the document's variable table, and the 1-based result is walked
        /// from 1 to Count. Each item is first read as a variable. If that fails and bNoDimension
        /// is false, the item is read again as a Dimension. Entries are keyed by name in a
        /// Microsoft.VisualBasic Collection. Any exception outside the per-item handling returns a
        /// new empty Collection, not the entries gathered so far.
        /// </summary>
        public Collection GetVariablesByQuery(object oDoc, string sQuery, bool bNoDimension = true) {
            Collection oCol = null;
            int i = 0;
            VariableList oVars = null;
            variable oVar = null;
            Dimension oDim = null;
            CADVariable oCadVar = null;
            try {
                oCol = new Collection();
                oVars = (VariableList)SEObjectFunctions.GetDocumentVariables(oDoc).Query(sQuery);
                for (i = 1; i <= oVars.Count; i++) {
                    try {
                        oCadVar = new CADVariable();
                        oVar = (variable)oVars.Item(i);
                        oCadVar.Name = oVar.Name;
                        oCadVar.Value = oVar.Value;
                        oCadVar.Formula = oVar.Formula;
                        // The UNIT_CLASS is stored as an int, and
                        // ConvertVariableValueToDisplayValue casts it back. Both sides must use
                        // the same enum numbering.
                        oCadVar.UnitClass = (int)locGetUnitClassByUnitsType(oVar.UnitsType);
                        oCadVar.IsDimension = false;
                        var OutVal = 0.0;
                        var sOutUnit = "";
                        // This fills the display fields. For example, a distance variable holding
                        // 0.025 becomes 25 with unit "mm".
                        ConvertVariableValueToDisplayValue(oCadVar.UnitClass, oCadVar.Value, ref OutVal, ref sOutUnit);
                        oCadVar.ActualDisplayUnit = sOutUnit;
                        oCadVar.ActualDisplayValue = OutVal;
                    } catch (Exception) {
                        // This catch is reached when the item cannot be cast to a variable or one
                        // of its reads throws. Only with bNoDimension false is it retried as a
                        // dimension.
                        if (!bNoDimension) {
                            try {
                                oCadVar = new CADVariable();
                                oDim = (Dimension)oVars.Item(i);
                                // A dimension is keyed by its variable-table name. It gets no unit
                                // class or display value, so those fields keep whatever a new
                                // CADVariable holds.
                                oCadVar.Name = oDim.VariableTableName;
                                oCadVar.Value = oDim.Value;
                                oCadVar.Formula = oDim.Formula;
                                oCadVar.IsDimension = true;
                            } catch { }
                        }
                    }
                    // Only entries with a non-empty name are added, and the name doubles as the
                    // Collection key, which compares case-insensitively. A second entry with the
                    // same key makes Add throw outside the per-item try, so the outer catch
                    // returns an empty Collection.
                    if (oCadVar.Name.Length > 0) {
                        oCol.Add(oCadVar, oCadVar.Name, null, null);
                    }
                }
            } catch (Exception) {
                return new Collection();
            }
            return oCol;
        }

        /// <summary>
        /// The stored value is scaled by unit class: distance ×1000 to mm, area ×1,000,000 to mm²,
        /// angle from radians to degrees. For example, π/2 becomes 90 with unit "°". Mass, uccOther
        /// and uccNone keep the number and only set the unit text. A class with no case leaves
        /// OutVal and sOutUnit as passed in and still returns true.
        /// </summary>
        public bool ConvertVariableValueToDisplayValue(int UnitClass, double Value, ref double OutVal, ref string sOutUnit) {
            var UCLASS = (AlleVia.Common.Streams.UNIT_CLASS)UnitClass;
            try {
                switch (UCLASS) {
                    case UNIT_CLASS.uccDistance:
                        OutVal = Value * 1000.0;
                        sOutUnit = "mm";
                        break;
                    case UNIT_CLASS.uccAngle:
                        OutVal = Value / Math.PI * 180.0;
                        sOutUnit = "°";
                        break;
                    case UNIT_CLASS.uccSurfaceArea:
                        OutVal = Value * 1000000.0;
                        sOutUnit = "mm^2";
                        break;
                    case UNIT_CLASS.uccOther:
                        OutVal = Value;
                        sOutUnit = "kg^m3";
                        break;
                    case UNIT_CLASS.uccMass:
                        OutVal = Value;
                        sOutUnit = "kg";
                        break;
                    case UNIT_CLASS.uccNone:
                        OutVal = Value;
                        sOutUnit = "";
                        break;
                }
                return true;
            } catch (Exception) {
                return false;
            }
        }

        /// <summary>
        /// User values are the same as display values here: the call goes straight to
        /// ConvertVariableValueToDisplayValue with the same arguments.
        /// </summary>
        public bool ConvertVariableValueToUserValue(int UnitClass, double Value, ref double OutVal, ref string sOutUnit) {
            return ConvertVariableValueToDisplayValue(UnitClass, Value, ref OutVal, ref sOutUnit);
        }
        /// <summary>
        /// Only a Part CoordinateSystems collection is recognised; any other document type returns
        /// null. Index goes straight to Item, and an out-of-range index or any other failure also
        /// gives null.
        /// </summary>
        public Object GetCoordinateSystemCOMObject(Object oDoc, int Index) {
            try {
                Object oCSys = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                if (oCSys is global::SolidEdge.Part.Interop.CoordinateSystems oPartCSys) {
                    return oPartCSys.Item(Index);
                }
                return null;
            } catch (Exception) {
                return null;
            }
        }

        /// <summary>
        /// The collection is scanned from 1 to Count with a case-insensitive name compare, and the
        /// first match is returned. No match, a non-Part document, or an exception gives null.
        /// </summary>
        public Object GetCoordinateSystemCOMObject(Object oDoc, string sName) {
            try {
                int i = 0;
                Object oCSys = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                if (oCSys is global::SolidEdge.Part.Interop.CoordinateSystems oPartCSys) {
                    for (i = 1; i <= oPartCSys.Count; i++) {
                        if (string.Compare(oPartCSys.Item(i).Name, sName, true) == 0) {
                            return oPartCSys.Item(i);
                        }
                    }
                }
                return null;
            } catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// A null oDoc means the active document. Clearing the select set returns true, and any
        /// failure returns false.
        /// </summary>
        public bool SelectSetClear(object oDoc) {
            try {
                if (oDoc == null) {
                    oDoc = ActiveDocument;
                }
                SEObjectFunctions.GetDocumentSelectSet(oDoc).RemoveAll();
                return true;
            } catch (Exception) {
                return false;
            }
        }
        /// <summary>
        /// Style names are read in collection order from 1 to Count. A failure on any style returns
        /// a new empty list, dropping the names already read.
        /// </summary>
        public ArrayList GetDocumentFaceStyleNames(object oDoc) {
            ArrayList oFaceStyleNames = null;
            try {
                oFaceStyleNames = new ArrayList();
                FaceStyles oFaceStyles = SEObjectFunctions.GetDocumentFaceStyles(oDoc);
                for (var i = 1; i <= oFaceStyles.Count; i++) {
                    oFaceStyleNames.Add(((FaceStyle)oFaceStyles.Item(i)).StyleName);
                }
            } catch (Exception) {
                return new ArrayList();
            }
            return oFaceStyleNames;
        }
        /// <summary>
        /// Null is returned when there is no application, an empty name, or no open documents. The
        /// active document is checked first. Then Documents is scanned from the last index down to
        /// 1, with a case-insensitive compare. A document whose name cannot be read is skipped, not
        /// treated as an error.
        /// </summary>
        public Object GetDocumentCOMObjectByName(string sName) {
            try {
                if (oApp == null) {
                    return null;
                }
                if (string.IsNullOrEmpty(sName)) {
                    return null;
                }
                if (oApp.Documents.Count == 0) {
                    return null;
                }
                try {
                    if (!string.IsNullOrEmpty(((SolidEdgeDocument)ActiveDocument).Name)) {
                        if (string.Compare(((SolidEdgeDocument)oApp.ActiveDocument).Name, sName, true) == 0) {
                            return oApp.ActiveDocument;
                        }
                    }
                } catch (Exception) { }
                for (int i = oApp.Documents.Count; i >= 1; i += -1) {
                    try {
                        if (!string.IsNullOrEmpty(((SolidEdgeDocument)oApp.Documents.Item(i)).Name)) {
                            if (string.Compare(((SolidEdgeDocument)oApp.Documents.Item(i)).Name, sName, true) == 0) {
                                return oApp.Documents.Item(i);
                            }
                        }
                    } catch (Exception) { }
                }
            } catch (Exception) {
            }
            return null;
        }
        /// <summary>
        /// The index goes to Documents.Item unchanged. A missing application, an invalid index or
        /// any failure returns null.
        /// </summary>
        public Object GetDocumentCOMObjectByIndex(int Index) {
            try {
                if (oApp != null)
                    return oApp.Documents.Item(Index);
                else
                    return null;
            } catch (Exception) {
                return null;
            }
        }

        /// <summary>
        /// Item throws when the set or attribute is missing, and each catch then creates it. So the
        /// method works as get-or-create. The mapped type is used only when the attribute is
        /// created: an existing attribute keeps its type and just gets the new Value. A ValueType
        /// without a case leaves _AttrType at the enum's default. It returns false when the object
        /// has no attribute sets or anything throws.
        /// </summary>
        public bool SetDynamicAttribute(object oDoc, string sAttributeSet, string sAttribute, UNICAD_ATTRIBUTE_TYPE ValueType, object Value) {
            try {
                AttributeSet tmpAttrSet = null;
                Attribute tmpAttr = null;
                AttributeSets tmpAttrSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                if (tmpAttrSets != null) {
                    try {
                        tmpAttrSet = tmpAttrSets.Item(sAttributeSet);
                    } catch (Exception) {
                        tmpAttrSet = tmpAttrSets.Add(sAttributeSet);
                    }
                    var _AttrType = default(AttributeTypeConstants);
                    switch (ValueType) {
                        case UNICAD_ATTRIBUTE_TYPE.uadDate:
                            _AttrType = AttributeTypeConstants.seAttributeDate;
                            break;
                        case UNICAD_ATTRIBUTE_TYPE.uadInteger:
                            _AttrType = AttributeTypeConstants.seAttributeInteger;
                            break;
                        case UNICAD_ATTRIBUTE_TYPE.uadReal:
                            _AttrType = AttributeTypeConstants.seAttributeReal;
                            break;
                        case UNICAD_ATTRIBUTE_TYPE.STRING_TYPE:
                            _AttrType = AttributeTypeConstants.seAttributeString;
                            break;
                    }
                    try {
                        tmpAttr = tmpAttrSet.Item(sAttribute);
                    } catch (Exception) {
                        tmpAttr = tmpAttrSet.Add(sAttribute, _AttrType);
                    }
                    tmpAttr.Value = Value;
                    return true;
                }
                return false;
            } catch (Exception) {
                return false;
            }
        }
        /// <summary>
        /// Boolean attributes are reported as STRING_TYPE, and any type without a case becomes
        /// uadUndefined.
        /// </summary>
        UNICAD_ATTRIBUTE_TYPE locConvertDynamicAttributeType(AttributeTypeConstants oAttType) {
            switch (oAttType) {
                case AttributeTypeConstants.seAttributeDate:
                    return UNICAD_ATTRIBUTE_TYPE.uadDate;
                case AttributeTypeConstants.igBooleanData:
                case AttributeTypeConstants.seAttributeString:
                    return UNICAD_ATTRIBUTE_TYPE.STRING_TYPE;
                case AttributeTypeConstants.seAttributeReal:
                    return UNICAD_ATTRIBUTE_TYPE.uadReal;
                case AttributeTypeConstants.seAttributeInteger:
                    return UNICAD_ATTRIBUTE_TYPE.uadInteger;
                default:
                    return UNICAD_ATTRIBUTE_TYPE.uadUndefined;
            }
        }
        /// <summary>
        /// A missing set makes Item throw, and the catch turns that into 0, the same as an object
        /// without attribute sets.
        /// </summary>
        public int GetDynamicAttributesCount(object oDoc, string sAttributeSet) {
            try {
                AttributeSets tmpAttrSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                if (tmpAttrSets != null) {
                    return tmpAttrSets.Item(sAttributeSet).Count;
                }
                return 0;
            } catch {
                return 0;
            }
        }
        /// <summary>
        /// The result collection is created before the try and returned from both paths. A failure
        /// part way, such as a missing set, gives back only the attributes added before it.
        /// </summary>
        public CADDynamicAttributes GetDynamicAttributes(object oDoc, string sAttributeSet) {
            CADDynamicAttributes oCollection = new CADDynamicAttributes();
            try {
                AttributeSet tmpAttrSet = null;
                Attribute tmpAttr = null;
                AttributeSets tmpAttrSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                CADDynamicAttribute oDynAttr = null;
                if (tmpAttrSets != null) {
                    tmpAttrSet = tmpAttrSets.Item(sAttributeSet);
                    if (tmpAttrSet != null) {
                        for (int i = 1; i <= tmpAttrSet.Count; i++) {
                            tmpAttr = tmpAttrSet.Item(i);
                            oDynAttr = new CADDynamicAttribute();
                            oDynAttr.Name = tmpAttr.Name;
                            oDynAttr.Value = tmpAttr.Value;
                            oDynAttr.Type = locConvertDynamicAttributeType(tmpAttr.Type);
                            oCollection.Add(oDynAttr);
                        }
                    }
                }
                return oCollection;
            } catch (Exception) {
                return oCollection;
            }
        }
        /// <summary>
        /// Set names are matched with General.IsLike against sPattern, and the default "*" is used
        /// for all sets. A failure returns the names matched so far.
        /// </summary>
        public List<string> GetDynamicAttributesNames(object oDoc, string sPattern = "*") {
            List<string> cCollection = new List<string>();
            try {
                AttributeSets oAttSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                for (int i = 1; i <= oAttSets.Count; i++) {
                    if (General.IsLike(oAttSets.Item(i).SetName, sPattern)) {
                        cCollection.Add(oAttSets.Item(i).SetName);
                    }
                }
                return cCollection;
            } catch (Exception) {
                return cCollection;
            }
        }
        /// <summary>
        /// Value is set to null first, so it is null on every false return. ValueType is changed
        /// only on success. A missing set or attribute makes Item throw, and the method returns
        /// false.
        /// </summary>
        public bool GetDynamicAttribute(object oDoc, string sAttributeSet, string sAttribute, ref UNICAD_ATTRIBUTE_TYPE ValueType, ref object Value) {
            try {
                Attribute tmpAttr = null;
                AttributeSets tmpAttrSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                Value = null;
                if (tmpAttrSets != null) {
                    tmpAttr = tmpAttrSets.Item(sAttributeSet).Item(sAttribute);
                    ValueType = locConvertDynamicAttributeType(tmpAttr.Type);
                    Value = tmpAttr.Value;
                    return true;
                }
                return false;
            } catch (Exception) {
                Value = null;
                return false;
            }
        }
        /// <summary>
        /// An empty sAttribute removes the whole attribute set. Otherwise only the named attribute
        /// in that set is removed. All failures, including a missing set, are ignored.
        /// </summary>
        public void DeleteDynamicAttribute(object oDoc, string sAttributeSet, string sAttribute = "") {
            try {
                AttributeSets tmpAttrSets = SEObjectFunctions.GetObjectAttributeSets(oDoc);
                if (tmpAttrSets != null) {
                    if (sAttribute.Length == 0) {
                        tmpAttrSets.Remove(sAttributeSet);
                    } else {
                        tmpAttrSets.Item(sAttributeSet).Remove(sAttribute);
                    }
                }
            } catch (Exception) { }
        }
        /// <summary>
        /// The undo step count is read, set to 0, then written back, so the count is unchanged
        /// afterwards. Any failure, including oDoc not being a SolidEdgeDocument, is ignored.
        /// </summary>
        public void DeleteDocumentUndo(object oDoc) {
            try {
                int US = ((SolidEdgeDocument)oDoc).UndoSteps;
                ((SolidEdgeDocument)oDoc).UndoSteps = 0;
                ((SolidEdgeDocument)oDoc).UndoSteps = US;
            } catch (Exception) { }
        }
        #region NX: ASSEMBLY
        /// <summary>
        /// There is no try here, so an oStartDoc that is not an AssemblyDocument throws. Names are
        /// added only when the object path holds more than one document, so a lone top-level
        /// assembly gives an empty list.
        /// </summary>
        public List<string> ASM_GetDocumentStringPath(Object oStartDoc) {
            List<string> cPath = new List<string>();
            if (oStartDoc == null) {
                return cPath;
            }
            var oDocs = SEObjectFunctions.GetDocumentObjectPath((AssemblyDocument)oStartDoc);
            if (oDocs.Count > 1) {
                foreach (var oItem in oDocs) {
                    cPath.Add(SEObjectFunctions.GetObjectName(oItem));
                }
            }
            return cPath;
        }

        /// <summary>
        /// Each call replaces oDoc with its container document, and the loop stops when oDoc
        /// becomes null. The list therefore runs from the start document up to the top. The
        /// 16-element matrix only receives the transform, which is not used. An exception ends the
        /// walk and returns the documents gathered so far.
        /// </summary>
        private static ArrayList locGetDocumentPath(AssemblyDocument oStartDoc) {
            ArrayList cPath = new ArrayList();
            Object oDoc = oStartDoc;
            Array dMat = Array.CreateInstance(typeof(double), 16);
            try {
                while (oDoc != null) {
                    cPath.Add(oDoc);
                    ((AssemblyDocument)oDoc).GetContainerDocumentAndMatrixOfIPADoc(ref oDoc, ref dMat);
                }
            } catch (Exception) { }
            return cPath;
        }

        /// <summary>
        /// Favourites go under the key "#FAV#". A favourite is kept only if reading its description
        /// from its own library does not throw. Each library file then adds its file name without
        /// extension as a key, with that library's material names. Where two libraries share a
        /// name, the first one wins. Any failure returns what was gathered so far, sorted by key.
        /// </summary>
        public SortedDictionary<string, List<string>> GetAllMaterials() {
            var rVal = new SortedDictionary<string, List<string>>();
            try {
                if (oApp != null) {
                    var oMatTable = oApp.GetMaterialTable();
                    if (oMatTable != null) {
                        Object vList, vLibList;
                        int Count;
                        oMatTable.GetFavoriteMaterialList(out vList, out vLibList, out Count);
                        if (vList != null) {
                            if ((vList != null)) {
                                var cList = new List<string>();
                                // vList and vLibList are parallel arrays, so index i picks a
                                // material and its library. Count from the same call bounds both
                                // arrays.
                                for (var i = 0; i <= Count - 1; i++) {
                                    var MaterialName = Convert.ToString(((object[])vList)[i]);
                                    var LibraryName = Convert.ToString(((object[])vLibList)[i]);
                                    object tmp = null;
                                    try {
                                        oMatTable.GetMaterialPropValueFromLibrary(MaterialName, LibraryName, MatTablePropIndex.seMatDescr, ref tmp);
                                        cList.Add(MaterialName);
                                    } catch (Exception) { }
                                }
                                rVal.Add("#FAV#", cList);
                            }
                        }
                        // vLibList is cleared before it is reused as the ref output for the
                        // library file list.
                        vLibList = null;
                        oMatTable.GetMaterialLibraryFileList(ref vLibList, ref Count);
                        if (vLibList != null) {
                            foreach (var MatLib in (object[])vLibList) {
                                var MatLibName = FileServer.GetFileNameWithoutExtension(Convert.ToString(MatLib));
                                if (!rVal.ContainsKey(MatLibName)) {
                                    rVal.Add(MatLibName, getMaterialNames(oMatTable, MatLibName));
                                }
                            }
                        }
                    }
                }

            } catch (Exception) { }
            return rVal;
        }

        /// <summary>
        /// Each element is cast to string as it is enumerated. A failure stops the loop and returns
        /// the names added so far, and a missing application returns an empty list.
        /// </summary>
        private List<string> getMaterialNames(MatTable seMatTable, string sMatLibName) {
            var lBink = new List<string>();
            try {
                if (oApp != null) {
                    int Count;
                    object vList;
                    seMatTable.GetMaterialListFromLibrary(sMatLibName, out Count, out vList);
                    if (vList != null) {
                        foreach (string Material in (object[])vList) {
                            lBink.Add(Material);
                        }
                    }
                }
            } catch (Exception) { }
            return lBink;
        }
        /// <summary>
        /// The first path entry is used to get the part document, and the second entry receives the
        /// MATERIAL property, so the path needs at least two entries. The steps run in order: apply
        /// the material, copy its face style onto the occurrence path, set the property, and
        /// optionally push the material's density into the physical properties. The result is that
        /// of saving the part document. An empty or blank material returns false, and any exception
        /// also returns false.
        /// </summary>
        public bool ASM_SetOccurrenceMaterial(List<Object> cCOMOccPath, string sMaterialLibrary, string sMaterial, bool bUpdatePhProps) {
            try {
                if (string.IsNullOrEmpty(sMaterial.Trim())) {
                    return false;
                }
                var oPartDoc = SEObjectFunctions.GetObjectDocument(cCOMOccPath[0]);
                var oMatTable = oApp.GetMaterialTable();
                SolidEdgeSupport.ApplyMaterial(oMatTable, oPartDoc, sMaterial);
                var vFaceStyleName = SolidEdgeSupport.GetMaterialPropValue(oMatTable, sMaterial, MatTablePropIndex.seMatFaceStyle);
                ASM_SetOccurrenceFaceStyle(cCOMOccPath, Convert.ToString(vFaceStyleName), 0);
                SetProperty(cCOMOccPath[1], CAD_ID.MATERIAL, sMaterial);
                if (bUpdatePhProps)
                {
                    var vPhDensity = SolidEdgeSupport.GetMaterialPropValue(oMatTable, sMaterial, MatTablePropIndex.seMatDensity);
                    locUpdatePhysicalProperties(oPartDoc, GeneralBase.StrToDbl(Convert.ToString(vPhDensity)), 1.0);
                }
                return SaveDocument(oPartDoc, false);
            } catch {
                return false;
            }
        }
        public Object ASM_GetOccurrenceDocument(Object oOcc) {
            return SEObjectFunctions.GetObjectDocument(oOcc);
        }
        /// <summary>
        /// Physical properties are recomputed only when they are not up to date. This method has no
        /// exception handling, so a non-assembly object throws.
        /// </summary>
        public void ASM_UpdatePhProperties(Object oASM) {
            PhysicalProperties tmpPhProps = ((AssemblyDocument)oASM).PhysicalProperties;
            if (!tmpPhProps.IsUpToDate) {
                tmpPhProps.Update();
            }
        }

        #endregion ASSEMBLY
        /// <summary>
        /// A blank or whitespace material becomes null before use. With bApplyPhysicalProperties,
        /// the material table applies it to the document. Otherwise only the MATERIAL property is
        /// written.
        /// </summary>
        public bool SetDocumentMaterial(object oDoc, string sMaterialLibrary, string sMaterial, bool bApplyPhysicalProperties) {
            try {
                var oMatTable = oApp.GetMaterialTable();
                if (string.IsNullOrWhiteSpace(sMaterial)) {
                    sMaterial = null;
                }
                if (bApplyPhysicalProperties) {
                    oMatTable.ApplyMaterial(oDoc, sMaterial);
                } else {
                    SetProperty(oDoc, CAD_ID.MATERIAL, sMaterial);
                }
                return true;
            } catch (Exception) {
                return false;
            }
        }
        /// <summary>
        /// With bApplyPhysicalProperties and no library given, libraries are searched in table
        /// order. The first library whose material list contains the exact name is used. The second
        /// output of GetMaterialLibraryList serves as the number of libraries to scan. If no
        /// library is found, the method returns false before touching the file.
        /// </summary>
        public bool SetDocumentMaterial(string sFile, string sMaterialLibrary, string sMaterial, bool bApplyPhysicalProperties) {
            try {
                var oMatTable = oApp.GetMaterialTable();
                if (string.IsNullOrWhiteSpace(sMaterial)) {
                    sMaterial = null;
                }
                if (bApplyPhysicalProperties) {
                    if (string.IsNullOrEmpty(sMaterialLibrary)) {
                        oMatTable.GetMaterialLibraryList(out object vList, out int LibIndex);
                        var Libs = (Object[])vList;
                        for (var i = 0; i <= LibIndex - 1; i++) {
                            var sLib = Convert.ToString(Libs[i]);
                            oMatTable.GetMaterialListFromLibrary(sLib, out int dCount, out object dList);
                            if (((Object[])dList).Contains(sMaterial)) {
                                sMaterialLibrary = sLib;
                                break;
                            }
                        }
                    }
                    if (string.IsNullOrEmpty(sMaterialLibrary)) {
                        return false;
                    }
                    oMatTable.ApplyMaterialToFile(sFile, sMaterial, sMaterialLibrary);
                } else {
                    SetProperty(sFile, CAD_ID.MATERIAL, sMaterial, true);
                }
                return true;
            } catch (Exception) {
                return false;
            }
        }
    }
}
    #endregion Public methods
