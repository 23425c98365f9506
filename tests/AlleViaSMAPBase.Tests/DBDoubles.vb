Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Base

' Plain objects of the document model for the database tests: they keep what the layer gives them.

Public Class TDoc
    Implements I_SMAPDocument, I_MultiLang
    Public ReadOnly Vals As New Dictionary(Of DOCATTRIB, Object)
    Public ReadOnly Names As New Dictionary(Of Language, String)
    Public ReadOnly Props As New TPropMan
    Public Event ID_Changed As ID_ChangedEventHandler Implements I_SMAPDocument.ID_Changed
    Public Property Lang As Language = Language.English Implements I_SMAPDocument.Lang, I_MultiLang.Lang

    Public Function GetVal(ByVal a As DOCATTRIB) As Object Implements I_Document.GetVal
        Dim v As Object = Nothing
        Return If(Vals.TryGetValue(a, v) AndAlso Not IsDBNull(v), v, Nothing)
    End Function
    Public Sub SetVal(ByVal a As DOCATTRIB, ByVal v As Object) Implements I_Document.SetVal
        Vals(a) = v
    End Sub
    Private Function Int(ByVal a As DOCATTRIB) As Integer
        Return CInt(If(GetVal(a), 0))
    End Function
    Public Property ID As Integer Implements I_Document.ID
        Get
            Return Int(DOCATTRIB.ID)
        End Get
        Set(ByVal value As Integer)
            Vals(DOCATTRIB.ID) = value
        End Set
    End Property
    Public Property FilePath As String Implements I_Document.FilePath
        Get
            Return CStr(GetVal(DOCATTRIB.FILEPATH))
        End Get
        Set(ByVal value As String)
            Vals(DOCATTRIB.FILEPATH) = value
        End Set
    End Property
    Public Property StatusID As STATUS Implements I_Document.StatusID
        Get
            Return CType(Int(DOCATTRIB.STATUS), STATUS)
        End Get
        Set(ByVal value As STATUS)
            Vals(DOCATTRIB.STATUS) = CInt(value)
        End Set
    End Property
    Public ReadOnly Property FileNameWE As String Implements I_Document.FileNameWE
        Get
            Return IO.Path.GetFileNameWithoutExtension(FilePath)
        End Get
    End Property
    Public ReadOnly Property Extension As String Implements I_Document.Extension
        Get
            Return IO.Path.GetExtension(FilePath).TrimStart("."c)
        End Get
    End Property
    Public ReadOnly Property ID_Cat As Integer Implements I_Document.ID_Cat
        Get
            Return Int(DOCATTRIB.ID_CAT)
        End Get
    End Property
    Public ReadOnly Property GUIDVer As GUIDVer Implements I_Document.GUIDVer
        Get
            Return New GUIDVer(CStr(If(GetVal(DOCATTRIB.GUIDDOC), General.EMPTY_GUID)), Int(DOCATTRIB.VERSION))
        End Get
    End Property
    Public ReadOnly Property Revision As SmapVersion Implements I_Document.Revision
        Get
            Return New SmapVersion(Int(DOCATTRIB.REVISION))
        End Get
    End Property
    Public ReadOnly Property LastModified As Long Implements I_Document.LastModified
        Get
            Return CLng(If(GetVal(DOCATTRIB.LASTMODIFICATION), 0L))
        End Get
    End Property
    Public ReadOnly Property Properties As I_PropMan Implements I_Document.Properties
        Get
            Return Props
        End Get
    End Property
    Public ReadOnly Property PartName As String Implements I_SMAPDocument.PartName
        Get
            Return If(Names.ContainsKey(Lang), Names(Lang), "")
        End Get
    End Property
    Public ReadOnly Property SourceFP As String Implements I_SMAPDocument.SourceFP
        Get
            Return CStr(If(GetVal(DOCATTRIB.sourcefilepath), ""))
        End Get
    End Property
    Public ReadOnly Property PriorityID As Integer Implements I_SMAPDocument.PriorityID
        Get
            Return Int(DOCATTRIB.PRIORITY)
        End Get
    End Property
    Public ReadOnly Property VariantID As Integer Implements I_SMAPDocument.VariantID
        Get
            Return Int(DOCATTRIB.ivariant)
        End Get
    End Property
    Public ReadOnly Property CopyToWorkingFolder As Boolean Implements I_SMAPDocument.CopyToWorkingFolder
        Get
            Return False
        End Get
    End Property
    Public Sub AddLang(ByVal aPartname As String, ByVal id_lang As Language) Implements I_SMAPDocument.AddLang
        Names(id_lang) = aPartname
    End Sub
    Public Function getNew() As I_Document Implements I_Document.getNew
        Return New TDoc
    End Function
    Public Sub BeginUpdate() Implements I_Document.BeginUpdate
    End Sub
    Public Sub EndUpdate() Implements I_Document.EndUpdate
    End Sub
    Public Function DisplayExtension() As String Implements I_Document.DisplayExtension
        Return Extension
    End Function
    Public Function RealPartName() As String Implements I_Document.RealPartName
        Return PartName
    End Function
End Class

Public Class TDocs
    Implements I_SMAPDocArray
    Public ReadOnly Docs As New List(Of I_Document)
    Default Public ReadOnly Property Item(ByVal key As String) As I_Document Implements I_DocArray.Item
        Get
            Return Docs.FirstOrDefault(Function(d) d.FilePath = key)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal id As Integer) As I_Document Implements I_DocArray.Item
        Get
            Return Docs.FirstOrDefault(Function(d) d.ID = id)
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements I_DocArray.Count
        Get
            Return Docs.Count
        End Get
    End Property
    Public Sub Add(ByVal value As I_Document) Implements I_DocArray.Add
        Docs.Add(value)
    End Sub
    Public Function Contains(ByVal key As String) As Boolean Implements I_DocArray.Contains
        Return Item(key) IsNot Nothing
    End Function
    Public Function Contains(ByVal id As Integer) As Boolean Implements I_DocArray.Contains
        Return Item(id) IsNot Nothing
    End Function
    Public Function getNew() As I_Document Implements I_DocArray.getNew
        Return New TDoc
    End Function
    Public Sub Clear() Implements I_SMAPDocArray.Clear
        Docs.Clear()
    End Sub
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Docs.GetEnumerator
    End Function
End Class

Public Class TVal
    Implements I_Value
    Private ReadOnly num(1) As Double
    Public Property ID_Prop As Integer Implements I_Value.ID_Prop
    Public Property ID_Doc As Integer Implements I_Value.ID_Doc
    Public Property StrVal As String Implements I_Value.StrVal
    Public Property ValFormat As VAL_FORMAT Implements I_Value.ValFormat
    Public Function GetNumVal(ByVal index As Integer) As Double Implements I_Value.GetNumVal
        Return num(index)
    End Function
    Public Sub SetNumVal(ByVal index As Integer, ByVal value As Double) Implements I_Value.SetNumVal
        num(index) = value
    End Sub
    Public Function getNew() As I_Value Implements I_Value.getNew
        Return New TVal
    End Function
End Class

Public Class TVals
    Implements I_ValArray
    Public ReadOnly Vals As New Dictionary(Of Integer, I_Value)
    Default Public ReadOnly Property Item(ByVal id_prop As Integer) As I_Value Implements I_ValArray.Item
        Get
            Return Vals(id_prop)
        End Get
    End Property
    Public Sub Add(ByVal value As I_Value) Implements I_ValArray.Add
        Vals.Add(value.ID_Prop, value)
    End Sub
    Public Function Contains(ByVal id_prop As Integer) As Boolean Implements I_ValArray.Contains
        Return Vals.ContainsKey(id_prop)
    End Function
    Public Sub Remove(ByVal id_prop As Integer) Implements I_ValArray.Remove
        Vals.Remove(id_prop)
    End Sub
    Public Function getNew() As I_Value Implements I_ValArray.getNew
        Return New TVal
    End Function
End Class

''' <summary>
''' Keeps the values the layer adds; the CAD and file members are not used by it.
''' </summary>
Public Class TPropMan
    Implements I_PropMan
    Public ReadOnly Vals As New TVals
    Public Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal numval As Double, ByVal strval As String, ByVal valfor As VAL_FORMAT) Implements I_PropMan.Add
        Vals.Add(New TVal With {.ID_Doc = id_doc, .ID_Prop = id_prop, .StrVal = strval, .ValFormat = valfor})
        Vals(id_prop).SetNumVal(0, numval)
    End Sub
    Public Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal minVal As Double, ByVal maxVal As Double, ByVal strval As String) Implements I_PropMan.Add
        Add(id_doc, id_prop, minVal, strval, CType(0, VAL_FORMAT))
        Vals(id_prop).SetNumVal(1, maxVal)
    End Sub
    Public Function GetValue(ByVal id_prop As Integer) As I_Value Implements I_PropMan.GetValue
        Return Vals(id_prop)
    End Function
    Public Sub NewStd(ByVal fid As FILE_ID, ByVal val As String) Implements I_PropMan.NewStd
        Throw New NotSupportedException
    End Sub
    Public Sub NewCad(ByVal cid As CAD_ID, ByVal val As String) Implements I_PropMan.NewCad
        Throw New NotSupportedException
    End Sub
    Public Sub NewCustom(ByVal name As String, ByVal val As String) Implements I_PropMan.NewCustom
        Throw New NotSupportedException
    End Sub
    Public Function GetStd(ByVal fid As FILE_ID) As String Implements I_PropMan.GetStd
        Throw New NotSupportedException
    End Function
    Public Function GetCad(ByVal cid As CAD_ID) As String Implements I_PropMan.GetCad
        Throw New NotSupportedException
    End Function
    Public Sub SetCad(ByVal cid As CAD_ID, ByVal value As String) Implements I_PropMan.SetCad
        Throw New NotSupportedException
    End Sub
    Public Function GetCustom(ByVal name As String) As String Implements I_PropMan.GetCustom
        Throw New NotSupportedException
    End Function
    Public Sub SetCustom(ByVal name As String, ByVal value As String) Implements I_PropMan.SetCustom
        Throw New NotSupportedException
    End Sub
    Public Function GetPropDef(ByVal id_prop As Integer) As I_Property Implements I_PropMan.GetPropDef
        Throw New NotSupportedException
    End Function
    Public Property Format As String Implements I_PropMan.Format
    Public Sub Clear() Implements I_PropMan.Clear
        Vals.Vals.Clear()
    End Sub
    Public Function GetEnumerator() As IEnumerator Implements I_PropMan.GetEnumerator
        Return Vals.Vals.Values.GetEnumerator
    End Function
End Class

Public Class TCat
    Implements I_Category, I_MultiLang
    Public Property ID As Integer Implements I_Category.ID
    Public Property Branch As String = "" Implements I_Category.Branch
    Public Property Specification As String = "" Implements I_Category.Specification
    Public Property Catalog As CATALOG_ID Implements I_Category.Catalog
    Public Property Norma As NORM_ID Implements I_Category.Norma
    Public Property Navigation As String = "" Implements I_Category.Navigation
    Public Property DXFcode As String = "" Implements I_Category.DXFcode
    Public Property LastVer As Boolean Implements I_Category.LastVer
    Public Property GUIDVer As GUIDVer Implements I_Category.GUIDVer
    Public Property Lang As Language Implements I_MultiLang.Lang
    Public Sub AddLang(ByVal aBranch As String, ByVal aSpecification As String, ByVal id_lang As Language) Implements I_Category.AddLang
    End Sub
End Class

Public Class TCats
    Implements I_CatArray
    Public ReadOnly Cats As New List(Of I_Category)
    Default Public ReadOnly Property Item(ByVal id As Integer) As I_Category Implements I_CatArray.Item
        Get
            Return Cats.FirstOrDefault(Function(c) c.ID = id)
        End Get
    End Property
    Public Sub Add(ByVal value As I_Category) Implements I_CatArray.Add
        Cats.Add(value)
    End Sub
    Public Function getNew() As I_Category Implements I_CatArray.getNew
        Return New TCat
    End Function
    Public Function GetEnumerator() As IEnumerator(Of I_Category) Implements IEnumerable(Of I_Category).GetEnumerator
        Return Cats.GetEnumerator
    End Function
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Cats.GetEnumerator
    End Function
End Class

Public Class TProp
    Implements I_Property
    Public Property ID As Integer Implements I_Property.ID
    Public Property GUIDProp As String = General.EMPTY_GUID Implements I_Property.GUIDProp
    Public Property Name As String = "" Implements I_Property.Name
    Public Property SmapType As PROP_CLASS Implements I_Property.SmapType
    Public Property UnitClass As UNIT_CLASS Implements I_Property.UnitClass
    Public Property Lang As Language Implements I_Property.Lang
    Public Function DBLoaded() As Boolean Implements I_Property.DBLoaded
        Return False
    End Function
    Public Function Loaded() As Boolean Implements I_Property.Loaded
        Return True
    End Function
    Public Sub AddLangName(ByVal cName As String, ByVal id_lang As Language) Implements I_Property.AddLangName
        Name = cName
    End Sub
    Public Function getNew() As I_Property Implements I_Property.getNew
        Return New TProp
    End Function
    Public Sub Synchronize() Implements I_Property.Synchronize
    End Sub
End Class

Public Class TProps
    Implements I_PropArray
    Public ReadOnly Props As New List(Of I_Property)
    Default Public ReadOnly Property Item(ByVal id_prop As Integer) As I_Property Implements I_PropArray.Item
        Get
            Return Props.FirstOrDefault(Function(p) p.ID = id_prop)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal guidProp As String) As I_Property Implements I_PropArray.Item
        Get
            Return Props.FirstOrDefault(Function(p) p.GUIDProp = guidProp)
        End Get
    End Property
    Public Sub Add(ByVal p As I_Property) Implements I_PropArray.Add
        Props.Add(p)
    End Sub
    Public Function getNew() As I_Property Implements I_PropArray.getNew
        Return New TProp
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Props.GetEnumerator
    End Function
End Class

Public Class TProj
    Implements I_Project
    Public Property Id_prj As Integer Implements I_Project.Id_prj
    Public Property GUID As String = "" Implements I_Project.GUID
    Public Property Name As String = "" Implements I_Project.Name
    Public Property State As PROJECT_STATE Implements I_Project.State
    Public ReadOnly Property Properties As I_PropMan = New TPropMan Implements I_Project.Properties
End Class

Public Class TPager
    Implements I_Pager
    Public ReadOnly Property SortByID_Prop As PagerSortIDInfo Implements I_Pager.SortByID_Prop
    Public ReadOnly Property SortBYDOC As DOCATTRIB = DOCATTRIB.Doc_nothing Implements I_Pager.SortBYDOC
    Public ReadOnly Property PagerType As PagerSortType Implements I_Pager.PagerType
    Public Property Count As Integer Implements I_Pager.Count
    Public ReadOnly Property Data As I_SMAPDocArray = New TDocs Implements I_Pager.Data
End Class
