' The members of the document model that the database layer reads and fills, and the pager it
' pages (I_Pager).
Imports AlleVia.Common.Streams
Partial Public Interface I_Project
    Property GUID As String
    Property Name As String
    Property State As PROJECT_STATE
    ReadOnly Property Properties As I_PropMan
End Interface
Partial Public Interface I_PrjArray
    Function getNew() As I_Project
    Sub Add(ByVal p As I_Project)
End Interface
Partial Public Interface I_PrjPropArray
    Function getNew() As I_PrjProperty
    Sub Add(ByVal p As I_PrjProperty)
End Interface
Partial Public Interface I_ValArray
    Function getNew() As I_Value
End Interface
Partial Public Interface I_Document
    ReadOnly Property Properties As I_PropMan
End Interface
Partial Public Interface I_PropMan
    Function GetValue(ByVal id_prop As Integer) As I_Value
    Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal numval As Double, ByVal strval As String, ByVal valfor As VAL_FORMAT)
    Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal minVal As Double, ByVal maxVal As Double, ByVal strval As String)
End Interface
Partial Public Interface I_DocArray
    Default ReadOnly Property Item(ByVal id As Integer) As I_Document
End Interface
Partial Public Interface I_CatArray
    Inherits IEnumerable(Of I_Category)
End Interface
Partial Public Interface I_PropArray
    Inherits IEnumerable
End Interface

Public Delegate Sub OnFirstPageEventHandler()
Public Delegate Sub OnLastPageEventHandler()
Public Delegate Sub PageChangedEventHandler()

''' <summary>
''' A document list read page by page: the sort by a property or a document attribute, the number
''' of documents found and the documents of the page.
''' </summary>
Public Interface I_Pager
    ReadOnly Property SortByID_Prop As PagerSortIDInfo
    ReadOnly Property SortBYDOC As DOCATTRIB
    ReadOnly Property PagerType As PagerSortType
    Property Count As Integer
    ReadOnly Property Data As I_SMAPDocArray
End Interface
