Imports AlleVia.Common
Imports AlleVia.Common.Streams

' The document model as the base library and the CAD connectors see it; the model classes
' implement these interfaces.

Public Delegate Sub ID_ChangedEventHandler(ByVal old_id As Integer)

#Region " Documents "
Partial Public Interface I_Document
    ''' <summary>
    ''' The ID can be set. I_SMAPDocument raises ID_Changed with the previous value, and the
    ''' delegate passes only old_id, so a handler reads the new one from ID.
    ''' </summary>
    Property ID() As Integer
    Property FilePath() As String
    ReadOnly Property FileNameWE() As String
    ReadOnly Property Extension() As String
    ReadOnly Property ID_Cat() As Integer
    Property StatusID() As STATUS
    ReadOnly Property GUIDVer() As GUIDVer
    ReadOnly Property Revision() As SmapVersion
    ReadOnly Property LastModified() As Long
    ''' <summary>
    ''' getNew appears on documents, arrays, properties, values and categories, and each returns the
    ''' interface type of its own kind, so callers can create an instance without naming a model
    ''' class.
    ''' </summary>
    Function getNew() As I_Document
    ''' <summary>
    ''' These match I_SupportUpdate, but I_Document does not inherit that interface, so code that
    ''' tests for I_SupportUpdate does not reach documents through it.
    ''' </summary>
    Sub BeginUpdate()
    Sub EndUpdate()
    Function DisplayExtension() As String
    Function RealPartName() As String
End Interface

''' <summary>
''' This interface stands apart from I_Document, so a document offers it only if its class
''' implements both.
''' </summary>
Public Interface I_DocDisplay
    Function DisplayPath() As String
    Function ViewPath() As String
End Interface

''' <summary>
''' A document of the catalogue database.
''' </summary>
Public Interface I_SMAPDocument
    Inherits I_Document
    Property Lang() As Language
    ''' <summary>
    ''' This adds a part name for one language; Lang, declared above, gets and sets the language in
    ''' use.
    ''' </summary>
    Sub AddLang(ByVal aPartname As String, ByVal id_lang As Language)
    ReadOnly Property PartName() As String
    ReadOnly Property SourceFP() As String
    ReadOnly Property PriorityID() As Integer
    ReadOnly Property VariantID() As Integer
    ReadOnly Property CopyToWorkingFolder() As Boolean
    ''' <summary>
    ''' The event uses ID_ChangedEventHandler, so each handler receives the ID the document had
    ''' before the change.
    ''' </summary>
    Event ID_Changed As ID_ChangedEventHandler
End Interface

Public Interface I_DocArray
    Inherits IEnumerable
    ''' <summary>
    ''' Items are looked up only by a string key, while Contains below also accepts an integer ID.
    ''' </summary>
    Default ReadOnly Property Item(ByVal key As String) As I_Document
    Sub Add(ByVal value As I_Document)
    Function Contains(ByVal key As String) As Boolean
    Function Contains(ByVal id As Integer) As Boolean
    ReadOnly Property Count() As Integer
    Function getNew() As I_Document
End Interface

''' <summary>
''' IEnumerable is already inherited through I_DocArray; this interface adds only Clear.
''' </summary>
Public Interface I_SMAPDocArray
    Inherits I_DocArray, IEnumerable
    Sub Clear()
End Interface

Public Interface I_DocCountable
    ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' The two default indexers are overloads, so VB picks the integer-ID or the file-path lookup from
''' the argument's type.
''' </summary>
Public Interface I_DocEnumerable
    Inherits IEnumerable
    Default ReadOnly Property Item(ByVal id As Integer) As I_Document
    Default ReadOnly Property Item(ByVal Filepath As String) As I_Document
End Interface

''' <summary>
''' Adds no members to I_SMAPDocArray.
''' </summary>
Public Interface I_PRDocArray
    Inherits I_SMAPDocArray
End Interface

Public Interface I_RegUserDoc
    ''' <summary>
    ''' The value can be set but not read through this interface.
    ''' </summary>
    WriteOnly Property IsInDB() As Boolean
    Function NewFilename(ByVal path As String) As String
    ReadOnly Property CancelRegistration() As Boolean
    ReadOnly Property CancelDetails() As String
End Interface

Public Interface I_SupportUpdate
    Sub BeginUpdate()
    Sub EndUpdate()
End Interface

''' <summary>
''' Has no members, so implementing it only marks a type.
''' </summary>
Public Interface I_EventMemory
End Interface
#End Region

#Region " Links "
''' <summary>
''' Its only member is NONE, whose value is 0.
''' </summary>
Public Enum INTERPARTLINK_STATUS
    NONE
End Enum

''' <summary>
''' Unlike I_DocArray, items are indexed by position, and Count is a function rather than a
''' property.
''' </summary>
Public Interface I_LinkArray
    Inherits IEnumerable
    Default ReadOnly Property Item(ByVal index As Integer) As I_Document
    Function Count() As Integer
    Sub Add(ByVal value As I_Document)
    Sub Clear()
    Function getNew() As I_Document
End Interface

Public Interface I_SmapLinkArray
    Inherits I_LinkArray
    ''' <summary>
    ''' This returns the item at a position typed as I_SMAPDocument, where the inherited indexer
    ''' gives only I_Document.
    ''' </summary>
    Function GetISmapDoc(ByVal index As Integer) As I_SMAPDocument
End Interface

Public Interface I_LinkHolder
    ReadOnly Property FilePath() As String
    ReadOnly Property Links() As I_LinkArray
    ReadOnly Property InterPLinks() As I_LinkArray
End Interface

Public Interface I_ReferenceHolder
    ReadOnly Property References() As I_SmapLinkArray
End Interface

Public Interface I_ConnectionHolder
    ReadOnly Property ConnectionLinks() As I_SmapLinkArray
    ReadOnly Property ConnectionReferences() As I_SmapLinkArray
End Interface
#End Region

#Region " Properties and values "
''' <summary>
''' I_Property and I_SMAPDocument declare a Lang of their own and do not inherit this interface.
''' </summary>
Public Interface I_MultiLang
    Property Lang() As Language
End Interface

Public Interface I_Property
    Property ID() As Integer
    Property GUIDProp() As String
    Property Name() As String
    Property SmapType() As PROP_CLASS
    Property UnitClass() As UNIT_CLASS
    Property Lang() As Language
    Function DBLoaded() As Boolean
    Function Loaded() As Boolean
    Sub AddLangName(ByVal cName As String, ByVal id_lang As Language)
    Function getNew() As I_Property
    Sub Synchronize()
End Interface

Public Interface I_SMAPProperty
    Inherits I_Property
    Property Unit() As UNIT
    Property Variable() As String
    Property CustomUnit() As String
    Property Flags() As PROP_FLAG
    Property Label() As String
    Property Order() As Short
    Property id_cat() As Integer
    ''' <summary>
    ''' Shadows hides I_Property.getNew, so a caller holding I_SMAPProperty gets an I_SMAPProperty,
    ''' while one holding I_Property gets an I_Property.
    ''' </summary>
    Shadows Function getNew() As I_SMAPProperty
End Interface

''' <summary>
''' I_SMAPProperty declares an Order of the same type without inheriting this interface.
''' </summary>
Public Interface I_OrderEnabledProperty
    Property Order() As Short
End Interface

Public Interface I_PrjProperty
    Inherits I_Property
End Interface

Public Interface I_PropArray
    Default ReadOnly Property Item(ByVal id_prop As Integer) As I_Property
    ''' <summary>
    ''' PropertyIDList.AddFrom looks up GUIDs through this indexer and skips any key for which it
    ''' returns Nothing.
    ''' </summary>
    Default ReadOnly Property Item(ByVal guidProp As String) As I_Property
    Sub Add(ByVal p As I_Property)
    Function getNew() As I_Property
End Interface

''' <summary>
''' This interface does not inherit I_PropArray; its Add and getNew take and give I_SMAPProperty.
''' </summary>
Public Interface I_SMAPPropArray
    Sub Add(ByVal p As I_SMAPProperty)
    Function getNew() As I_SMAPProperty
End Interface

Public Interface I_PrjPropArray
    Sub Delete(ByVal id As Integer)
End Interface

Public Interface I_Value
    Property ID_Prop() As Integer
    Property ID_Doc() As Integer
    Property StrVal() As String
    Property ValFormat() As VAL_FORMAT
    ''' <summary>
    ''' A value holds numbers at integer positions, read and written separately from its string form
    ''' StrVal.
    ''' </summary>
    Function GetNumVal(ByVal index As Integer) As Double
    Sub SetNumVal(ByVal index As Integer, ByVal value As Double)
    Function getNew() As I_Value
End Interface

Public Interface I_ValArray
    ''' <summary>
    ''' A value array is keyed by property ID, so it holds at most one value per property that the
    ''' key can reach.
    ''' </summary>
    Default ReadOnly Property Item(ByVal id_prop As Integer) As I_Value
    Sub Add(ByVal value As I_Value)
    Function Contains(ByVal id_prop As Integer) As Boolean
    Sub Remove(ByVal id_prop As Integer)
End Interface

''' <summary>
''' The properties of one file as the CAD connectors read and write them.
''' </summary>
Public Interface I_PropMan
    ''' <summary>
    ''' Standard properties are keyed by FILE_ID, CAD properties by CAD_ID and custom properties by
    ''' name; there is no setter for standard properties.
    ''' </summary>
    Sub NewStd(ByVal fid As FILE_ID, ByVal val As String)
    Sub NewCad(ByVal cid As CAD_ID, ByVal val As String)
    Sub NewCustom(ByVal name As String, ByVal val As String)
    Function GetStd(ByVal fid As FILE_ID) As String
    Function GetCad(ByVal cid As CAD_ID) As String
    Sub SetCad(ByVal cid As CAD_ID, ByVal value As String)
    Function GetCustom(ByVal name As String) As String
    Sub SetCustom(ByVal name As String, ByVal value As String)
    Function GetPropDef(ByVal id_prop As Integer) As I_Property
    Property Format() As String
    Sub Clear()
    ''' <summary>
    ''' The interface declares GetEnumerator without inheriting IEnumerable, so an I_PropMan cannot
    ''' be passed where an IEnumerable is expected.
    ''' </summary>
    Function GetEnumerator() As IEnumerator
End Interface
#End Region

#Region " Categories and projects "
Public Interface I_Category
    Property ID() As Integer
    Property Branch() As String
    Property Specification() As String
    Property Catalog() As CATALOG_ID
    Property Norma() As NORM_ID
    Property Navigation() As String
    Property DXFcode() As String
    Property LastVer() As Boolean
    Property GUIDVer() As GUIDVer
    ''' <summary>
    ''' One call adds both the branch and the specification text for one language.
    ''' </summary>
    Sub AddLang(ByVal aBranch As String, ByVal aSpecification As String, ByVal id_lang As Language)
End Interface

Public Interface I_CatArray
    Default ReadOnly Property Item(ByVal id As Integer) As I_Category
    Sub Add(ByVal value As I_Category)
    Function getNew() As I_Category
End Interface

Public Interface I_CategoryBase
    ReadOnly Property Categories() As I_CatArray
End Interface

Public Interface I_Project
    Property Id_prj() As Integer
End Interface

Public Interface I_PrjArray
    Inherits IEnumerable
    ''' <summary>
    ''' Projects are deleted by ID, the same as I_PrjPropArray.Delete.
    ''' </summary>
    Sub Delete(ByVal id As Integer)
End Interface
#End Region

''' <summary>
''' What the base library needs of the CAD client.
''' </summary>
Public Interface I_CADClientBase
    Function GetCadIDMaximum() As Integer
    Function GetCAD_PropertyNames() As CAD_ID()
End Interface
