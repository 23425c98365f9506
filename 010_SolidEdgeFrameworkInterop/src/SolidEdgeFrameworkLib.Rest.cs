// Stand-in declarations: the rest of Solid Edge's Framework type library (SolidEdge.Framework.Interop) that this
// part's own declarations, 008 and 016 name. Plain interfaces and enums, implemented by the Solid Edge stand-in
// in stubs/SolidEdge; only the members the callers use. Enum members keep the callers' names; their numbers are
// the stand-in's own.
namespace SolidEdge.Framework.Interop
{
    /// <summary>
    /// The application object. Most collaborators come back as typed interfaces, but ActiveDocument
    /// and ActiveWindow are plain object, so callers must cast them, for example to
    /// SolidEdgeDocument.
    /// </summary>
    public interface Application
    {
        bool Visible { get; set; }
        bool DisplayAlerts { get; set; }
        string RegistryPath { get; }
        string Name { get; }
        string Caption { get; set; }
        Documents Documents { get; }
        object ActiveDocument { get; }
        object ActiveWindow { get; }
        SelectSet ActiveSelectSet { get; }
        string ActiveEnvironment { get; }
        SolidEdgeTCE SolidEdgeTCE { get; }
        bool ScreenUpdating { get; set; }
        bool DelayCompute { get; set; }
        bool Interactive { get; set; }
        bool EdgeBarVisible { get; set; }
        int Height { get; set; }
        int Width { get; set; }
        int WindowState { get; set; }
        int hWnd { get; }
        string StatusBar { get; set; }
        int ActiveStatusBarPart { get; set; }
        int StatusBarPartCount { get; set; }
        int StatusBarPartWidth { get; set; }
        int StatusBarHeight { get; }
        bool StatusBarVisible { get; set; }
        bool StatusBarDelayUpdate { get; set; }
        MatTable GetMaterialTable();
        /// <summary>
        /// Value is passed by ref, so the caller must give it an initial value before the call and
        /// reads the parameter back from it afterwards.
        /// </summary>
        void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value);
        void SetGlobalParameter(ApplicationGlobalConstants Parameter, object Value);
        void Activate();
        void Quit();
        void StartCommand(SolidEdgeCommandConstants CommandID);
        void SetOLEServerBusyTimeout(int Timeout);
        void SetOLERequestPendingTimeout(int Timeout);
        /// <summary>
        /// Prefixes and Numbers come back as untyped objects beside the int result, and the caller
        /// must unpack them.
        /// </summary>
        int GetNextDocumentNumbers(int Count, out object Prefixes, out object Numbers);
        /// <summary>
        /// The flag bGet goes in, but the value only ever comes out through bValue; no value can be
        /// passed in through this signature.
        /// </summary>
        void Get_Set_FileNamingRule(bool bGet, out bool bValue);
        void Get_Set_UseBiDM_SEOption(bool bGet, out bool bValue);
    }

    /// <summary>
    /// No member has an explicit value, so they are numbered from 0 in declaration order:
    /// seApplicationGlobalHoleSizeFile is 0 and seApplicationGlobalOpenPartInPrtDocFlag is 8.
    /// Inserting or reordering members changes the numbers that callers pass.
    /// </summary>
    public enum ApplicationGlobalConstants
    {
        seApplicationGlobalHoleSizeFile,
        seApplicationGlobalAutoManageDocumentAttributes,
        seApplicationGlobalLoadAsReadOnlyFileFlag,
        seApplicationGlobalOpenAsReadOnlyAsmFlag,
        seApplicationGlobalOpenAsReadOnlyDraftFlag,
        seApplicationGlobalOpenAsReadOnlyPartFlag,
        seApplicationGlobalOpenAsReadOnlySheetMetalFlag,
        seApplicationGlobalOpenPartInDocWindowFlag,
        seApplicationGlobalOpenPartInPrtDocFlag,
    }

    /// <summary>
    /// Because it derives from IEnumerable, callers can walk the open documents with foreach. Item
    /// takes an object key, and the default null arguments of Open and Add let callers leave out
    /// flags and templates.
    /// </summary>
    public interface Documents : System.Collections.IEnumerable
    {
        int Count { get; }
        object Item(object Index);
        object Open(string Filename, object Flags = null);
        object Add(string ProgID, object TemplateDoc = null);
        string TemplatePath { get; }
    }

    /// <summary>
    /// Properties, SummaryInfo and Variables are typed object even though interfaces of those names
    /// are declared below, so callers cast them before use.
    /// </summary>
    public interface SolidEdgeDocument
    {
        Application Application { get; }
        string Name { get; }
        string Path { get; }
        string FullName { get; }
        bool ReadOnly { get; }
        DocumentStatus Status { get; set; }
        bool InPlaceActivated { get; }
        string CreatedVersion { get; }
        string LastSavedVersion { get; }
        int UndoSteps { get; set; }
        object Properties { get; }
        object SummaryInfo { get; }
        object Variables { get; }
        HighlightSets HighlightSets { get; }
        object DocumentEvents { get; }
        UnitsOfMeasure UnitsOfMeasure { get; }
        SelectSet SelectSet { get; }
        Windows Windows { get; }
        void Save();
        void Close(object SaveChanges = null);
        void SeekWriteAccess(out bool Locked);
    }

    public partial interface MatTable
    {
        /// <summary>
        /// These members merge into the MatTable declared elsewhere as one partial type, so the
        /// ComImport, GUID and IDispatch attributes on that declaration cover them too.
        /// </summary>
        void ApplyMaterial(object Document, string Material);
        void ApplyMaterialToFile(string File, string Material, string Library);
        void GetFavoriteMaterialList(out object Materials, out object Libraries, out int Count);
        void GetMatPropValue(string Material, MatTablePropIndex Index, ref object Value);
        void GetMaterialPropValueFromLibrary(string Material, string Library, MatTablePropIndex Index, ref object Value);
        void GetMaterialLibraryFileList(ref object Libraries, ref int Count);
        void GetMaterialLibraryList(out object Libraries, out int Count);
        void GetMaterialListFromLibrary(string Library, out int Count, out object Materials);
    }

    /// <summary>
    /// The values are 0, 1 and 2 in declaration order: face style, density, description.
    /// </summary>
    public enum MatTablePropIndex { seMatFaceStyle, seMatDensity, seMatDescr }

    /// <summary>
    /// Lookups go through a chain of typed calls: PropertySets.Item yields a Properties set, and
    /// its Item or PropertyByID yields a single Property.
    /// </summary>
    public interface PropertySets
    {
        int Count { get; }
        object Parent { get; }
        Properties Item(object Index);
        void Save();
    }

    public interface Properties
    {
        int Count { get; }
        Property Item(object Index);
        Property Add(object Name, object Value);
        Property PropertyByID(int ID);
        void Save();
    }

    public interface Property
    {
        string Name { get; }
        object Value { get; set; }
        void Delete();
    }

    public interface SummaryInfo
    {
        int CreationLocale { get; }
    }

    /// <summary>
    /// Item, Query and Translate all return object, so callers cast what they get back.
    /// </summary>
    public interface Variables
    {
        int Count { get; }
        object Item(object Index);
        void Edit(string Name, string Formula);
        object Query(string pFindCriterium);
        object Translate(string Name);
    }

    public interface VariableList
    {
        int Count { get; }
        object Item(object Index);
    }

    /// <summary>
    /// GetValue returns the value as a string through an out parameter, alongside the numeric Value
    /// property.
    /// </summary>
    public interface variable
    {
        string Name { get; set; }
        string Formula { get; set; }
        double Value { get; set; }
        string ExposeName { get; set; }
        int UnitsType { get; }
        object AttributeSets { get; }
        void GetValue(out string ValueWithUnits);
    }

    /// <summary>
    /// Sets are added and removed by name, and each set then adds typed attributes through
    /// AttributeSet.Add.
    /// </summary>
    public interface AttributeSets
    {
        int Count { get; }
        AttributeSet Item(object Index);
        AttributeSet Add(string Name);
        void Remove(string Name);
    }

    public interface AttributeSet
    {
        string SetName { get; }
        int Count { get; }
        Attribute Item(object Index);
        Attribute Add(string Name, AttributeTypeConstants Type);
        void Remove(string Name);
    }

    /// <summary>
    /// Inside this namespace the name Attribute resolves to this interface before System.Attribute,
    /// so code here that means the framework type must qualify it.
    /// </summary>
    public interface Attribute
    {
        string Name { get; }
        AttributeTypeConstants Type { get; }
        object Value { get; set; }
    }

    /// <summary>
    /// The values run from 0 for seAttributeInteger to 5 for igBooleanData, in declaration order.
    /// </summary>
    public enum AttributeTypeConstants { seAttributeInteger, seAttributeReal, seAttributeString, seAttributeDate, igStringAttribute, igBooleanData }

    /// <summary>
    /// It has no members, so code can use it only as a type name.
    /// </summary>
    public interface AttributeQuery { }

    public interface Reference
    {
        object Object { get; }
        object ImmediateParent { get; }
        string Style { get; set; }
    }

    public interface FaceStyles
    {
        int Count { get; }
        FaceStyle Item(object Index);
    }

    public interface FaceStyle
    {
        string StyleName { get; }
        int StyleID { get; }
    }

    /// <summary>
    /// Inside this namespace, Environment resolves to this interface rather than
    /// System.Environment.
    /// </summary>
    public interface Environment
    {
        string Name { get; }
    }

    public interface Symbols
    {
        object Add(int OLEUpdateOption, string SourceDoc, double x, double y, object SourceObject = null);
    }

    /// <summary>
    /// FormatUnit and ParseUnit take the unit type as int, while UnitOfMeasure.Type is
    /// UnitTypeConstants, so callers cast between the two.
    /// </summary>
    public interface UnitsOfMeasure
    {
        int Count { get; }
        UnitOfMeasure Item(object Index);
        object FormatUnit(int UnitType, double Value);
        object ParseUnit(int UnitType, string Value);
    }

    public interface UnitOfMeasure
    {
        UnitTypeConstants Type { get; }
        int Units { get; set; }
    }

    public interface View
    {
        void Fit();
        /// <summary>
        /// All eleven values are passed by ref, in the order eye, target and up (x, y, z each),
        /// then perspective, then scale or angle. Each variable must be initialised before the
        /// call, and SetCamera takes them back in the same order.
        /// </summary>
        void GetCamera(ref double EyeX, ref double EyeY, ref double EyeZ, ref double TargetX, ref double TargetY, ref double TargetZ, ref double UpX, ref double UpY, ref double UpZ, ref bool Perspective, ref double ScaleOrAngle);
        void SetCamera(double EyeX, double EyeY, double EyeZ, double TargetX, double TargetY, double TargetZ, double UpX, double UpY, double UpZ, bool Perspective, double ScaleOrAngle);
    }

    public interface ViewStyle { }

    public interface HighlightSets { }

    /// <summary>The Teamcenter object (Application.SolidEdgeTCE) that 008's Teamcenter file manager reaches.</summary>
    public interface SolidEdgeTCE
    {
        void GetTeamCenterMode(out bool Mode);
        void SetTeamCenterMode(bool Mode);
        void ValidateLogin(string User, string Password, string Group, string Role, string Url);
        void GetTeamcenterVersion(ref string Version, ref string FullVersion);
        void GetPDMCachePath(out string CachePath);
        void GetDocumentUID(string FileName, out string ItemID, out string RevID);
        /// <summary>
        /// The answer comes back as an int, not a bool, so callers compare it with a number.
        /// </summary>
        int IsTeamCenterFileCheckedOut(string FileName);
        void AssignItemID(string ItemType, ref string ItemID, ref string RevID);
        void AssignItemIDAndRevUsingPatterns(string ItemType, string ItemIDPattern, string RevIDPattern, ref string ItemID, ref string RevID);
        void GetItemIDAndRevisionPatterns(string ItemType, ref object ItemIDPatterns, ref object RevIDPatterns);
        void GetItemTypesInfo(ref string ItemTypes, ref string DisplayNames);
        void GetMFKAttributesForGivenItemType(string ItemType, ref object Attributes);
        void ValidateKeyProperties(ref object Properties, string RevID, string ItemType, ref object Result);
        /// <summary>
        /// Attributes is passed by ref as System.Array, so the caller must build an array before
        /// the call.
        /// </summary>
        void MapMFKAttributtesToFileProperties(string FileName, ref System.Array Attributes, ref object FileProperties);
        void GetStorageNameForProperties(string FileName, ref object Names);
        void GetSEECOrTCPreferenceValues(ref object Values);
        void PutItemTypeAsCustomProp(string FileName, string ItemType);
        void CheckInDocumentsToTeamCenterServer(ref System.Array Files, bool OnlyUpload);
        /// <summary>
        /// Files defaults to null and Level to default(DocumentDownloadLevel), which is 0; that
        /// enum has no members, so 0 is the only level callers can give without a cast.
        /// </summary>
        void CheckOutDocumentsFromTeamCenterServer(string ItemID, string RevID, bool OnlyDownload, object Files = null, DocumentDownloadLevel Level = default(DocumentDownloadLevel));
        void CheckOutDocumentsFromTeamCenterServerUsingKeyProperties(ref object Attributes, string ItemType, string RevID, bool OnlyDownload);
        void DeleteFilesFromCache(ref System.Array Files);
        void GetErrorMessages(ref object Messages, ref object Status, ref object All);
        void DoesTeamCenterFileExists(string ItemID, string RevID, ref bool Exists);
        void DoesTeamCenterFileExistsUsingKeyProperties(string ItemType, ref object Attributes, string RevID, ref bool Exists);
    }

    /// <summary>
    /// These event interfaces have no members and serve only as type names.
    /// </summary>
    public interface ISEApplicationEvents { }
    public interface ISEFileUIEvents { }
    public interface ISEDocumentEvents { }
    public interface ISEAssemblyChangeEvents { }
    public interface ISEAssemblyRecomputeEvents { }

    /// <summary>
    /// Only 1 is named, so a DocumentStatus field left at its default holds 0, which matches no
    /// member.
    /// </summary>
    public enum DocumentStatus { igStatusReleased = 1 }

    /// <summary>
    /// The values are numbered from 0 in declaration order: igUnknownDocument is 0, igPartDocument
    /// 1, igAssemblyDocument 3, igDraftDocument 4, and igSyncAssemblyDocument 9.
    /// </summary>
    public enum DocumentTypeConstants
    {
        igUnknownDocument, igPartDocument, igSheetMetalDocument, igAssemblyDocument, igDraftDocument, igWeldmentDocument,
        igWeldmentAssemblyDocument, igSyncPartDocument, igSyncSheetMetalDocument, igSyncAssemblyDocument,
    }

    /// <summary>
    /// These enums have no members, so any value other than 0 must be written as a cast, as
    /// StartCommand's CommandID requires.
    /// </summary>
    public enum ObjectType { }
    public enum SolidEdgeCommandConstants { }
    public enum SeImageQualityType { }
    public enum PMISectionDisplayModeConstants { }
    /// <summary>
    /// The values are igMillimeters 0 through igFeet 4, so igInches is 3; UnitOfMeasure.Units is
    /// int, so callers cast these values to int.
    /// </summary>
    public enum UnitOfMeasureLengthReadoutConstants { igMillimeters, igCentimeters, igMeters, igInches, igFeet }
    public enum UnitTypeConstants { igUnitLength }
    /// <summary>
    /// Synchronous mode is 1, and the default 0 has no name.
    /// </summary>
    public enum ModelingModeConstants { seModelingModeSynchronous = 1 }
    public enum DocumentDownloadLevel { }
}
