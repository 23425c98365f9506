Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Base.DB.Executive

' The filter model SQLFactory turns into SQL: clauses on property values or document attributes,
' terms joining clauses, filters joining terms, and the category lists a term is limited to.

''' <summary>
''' A list of items joined by one logical operator.
''' </summary>
Public MustInherit Class Expression
    Inherits CollectionBase

    Public MustOverride ReadOnly Property LogOperator() As String

    Public Sub Add(ByVal item As Object)
        List.Add(item)
    End Sub

    Public Sub Remove(ByVal item As Object)
        List.Remove(item)
    End Sub
End Class

''' <summary>
''' A condition on the value of a property: Prop is the id_prop, Smap_type its class.
''' FirstVal caches the value found for the C_FIRST_* comparators (-1000: not looked up yet).
''' </summary>
Public Class FilterClause
    Implements ICloneable

    Public Prop As Integer
    Public Smap_type As PROP_CLASS
    Public Comparator As Comparation
    Public Value As Object
    Public FirstVal As Double = -1000

    Public Sub New(ByVal aProp As Integer, ByVal aType As PROP_CLASS, ByVal aComparator As Comparation, ByVal aValue As Object)
        Prop = aProp
        Smap_type = aType
        Comparator = aComparator
        Value = aValue
    End Sub

    Public Overridable Function ToSQL(ByVal f As I_SQLFactory) As String
        Return f.ClauseToStr(Prop, Me)
    End Function

    Public Shared Function ComparToStr(ByVal c As Comparation) As String
        Select Case c
            Case Comparation.C_EQUAL : Return "="
            Case Comparation.C_FIRST_LESS, Comparation.C_LESS : Return "<"
            Case Comparation.C_FIRST_LESS_OR_EQUAL, Comparation.C_LESS_OR_EQUAL : Return "<="
            Case Comparation.C_FIRST_GREATER, Comparation.C_GREATER : Return ">"
            Case Comparation.C_FIRST_GREATER_OR_EQUAL, Comparation.C_GREATER_OR_EQUAL : Return ">="
            Case Comparation.C_UNEQUAL : Return "<>"
            Case Comparation.C_LIKE, Comparation.C_CONTAINS : Return "like"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The user's wildcards * and ? as the LIKE wildcards % and _.
    ''' </summary>
    Public Shared Function LikeToSQL(ByVal v As Object) As String
        Return CStr(v).Replace("*", "%").Replace("?", "_")
    End Function

    Public Shared Function ContainsToSQL(ByVal v As Object) As String
        Return "%" & LikeToSQL(v) & "%"
    End Function

    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' A condition on the value of the property with the ID aProp.
''' </summary>
Public Class FilterClauseID
    Inherits FilterClause

    Public Sub New(ByVal aProp As Integer, ByVal aType As PROP_CLASS, ByVal aComparator As Comparation, ByVal aValue As Object)
        MyBase.New(aProp, aType, aComparator, aValue)
    End Sub
End Class

''' <summary>
''' A condition on the lastver column of the categories (1: the highest version).
''' </summary>
Public Class CatLastVerClause
    Inherits FilterClause

    Public Sub New(ByVal aComparator As Comparation, ByVal aValue As Object)
        MyBase.New(0, PROP_CLASS.PROP_DESCR, aComparator, aValue)
    End Sub

    Public Overrides Function ToSQL(ByVal f As I_SQLFactory) As String
        Return String.Format("{0}.lastver {1} {2}", General.GetTblPrefixStr(TBLNames.categories), ComparToStr(Comparator), CInt(Value))
    End Function
End Class

''' <summary>
''' A condition on the version of the categories.
''' </summary>
Public Class CatVerClause
    Inherits FilterClause

    Public Sub New(ByVal aComparator As Comparation, ByVal aVersion As AlleVia.Common.SmapVersion)
        MyBase.New(0, PROP_CLASS.PROP_DESCR, aComparator, aVersion)
    End Sub

    Public Overrides Function ToSQL(ByVal f As I_SQLFactory) As String
        Return String.Format("{0}.version {1} {2}", General.GetTblPrefixStr(TBLNames.categories), ComparToStr(Comparator), CType(Value, AlleVia.Common.SmapVersion).ToInteger)
    End Function
End Class

''' <summary>
''' A condition on a column of the documents table.
''' </summary>
Public Class DocClause
    Inherits FilterClause

    Public Sub New(ByVal att As DOCATTRIB, ByVal aComparator As Comparation, ByVal aValue As Object)
        MyBase.New(att, PROP_CLASS.PROP_DESCR, aComparator, aValue)
    End Sub

    Public ReadOnly Property Attribute As DOCATTRIB
        Get
            Return CType(Prop, DOCATTRIB)
        End Get
    End Property

    Public Overrides Function ToSQL(ByVal f As I_SQLFactory) As String
        Dim col As String = General.GetTblPrefixStr(TBLNames.documents) & "." & SqlHelper.DocSQLSelect.ColumnName(Attribute)
        Select Case Comparator
            Case Comparation.C_LIKE
                Return String.Format("{0} like '{1}'", col, BaseDB.ResolveStr(LikeToSQL(Value), True))
            Case Comparation.C_CONTAINS
                Return String.Format("{0} like '{1}'", col, BaseDB.ResolveStr(ContainsToSQL(Value), True))
            Case Comparation.C_EMPTY
                Return String.Format("{0} is null", col)
            Case Else
                If TypeOf Value Is String Then Return String.Format("{0} {1} '{2}'", col, ComparToStr(Comparator), BaseDB.ResolveStr(Value))
                Return String.Format("{0} {1} {2}", col, ComparToStr(Comparator), GeneralBase.DblToStr(CDbl(Value)))
        End Select
    End Function
End Class

''' <summary>
''' Clauses limited to the categories of Cats. A clause that asks for an empty value only adds its
''' property to EmptyPropList.
''' </summary>
Public MustInherit Class FilterTerm
    Inherits Expression
    Implements I_FilterCloneable

    Public Property Cats As CatList
    Public Property ExcludeInvisibleChars As Boolean
    Public ReadOnly Property EmptyPropList As New IDSet

    Protected Sub New(ByVal aCats As CatList)
        Cats = aCats
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As FilterClause
        Get
            Return CType(List(index), FilterClause)
        End Get
    End Property

    Public Overloads Sub Add(ByVal clause As FilterClause)
        If clause.Comparator = Comparation.C_EMPTY AndAlso Not TypeOf clause Is DocClause Then
            EmptyPropList.Add(clause.Prop)
        Else
            List.Add(clause)
        End If
    End Sub

    ''' <summary>
    ''' Drops the clauses on properties that must also be empty; True when there were any, since
    ''' then no document can match the term.
    ''' </summary>
    Public Function RemoveByEmpty(ByVal eprops As IDSet) As Boolean
        Dim res As Boolean = False
        For i As Integer = Count - 1 To 0 Step -1
            If eprops.Contains(Item(i).Prop) Then
                RemoveAt(i)
                res = True
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' The number of distinct properties whose class is cls (same = True) or is not cls.
    ''' </summary>
    Public Function GetUniquePropsCount(ByVal cls As PROP_CLASS, ByVal same As Boolean) As Integer
        Dim ids As New IDSet
        For Each c As FilterClause In List
            If (c.Smap_type = cls) = same Then ids.Add(c.Prop)
        Next
        Return ids.Count
    End Function

    Public Function GetUniqueProps() As Specialized.HybridDictionary
        Dim d As New Specialized.HybridDictionary
        For Each c As FilterClause In List
            d(CStr(c.Prop)) = CStr(c.Prop)
        Next
        Return d
    End Function

    Public Sub CloneClauses(ByVal dest As FilterTerm)
        CloneClauses(dest, Nothing)
    End Sub

    Protected Sub CloneClauses(ByVal dest As FilterTerm, ByVal types() As PROP_CLASS)
        For Each c As FilterClause In List
            If types Is Nothing OrElse Array.IndexOf(types, c.Smap_type) >= 0 Then dest.Add(CType(c.Clone, FilterClause))
        Next
        dest.EmptyPropList.AddFrom(EmptyPropList)
        dest.ExcludeInvisibleChars = ExcludeInvisibleChars
    End Sub

    Protected MustOverride Function NewTerm() As FilterTerm

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Clone(Nothing)
    End Function

    ''' <summary>
    ''' A copy holding only the clauses of the given classes (all of them for Nothing).
    ''' </summary>
    Public Function Clone(ByVal types() As PROP_CLASS) As Object Implements I_FilterCloneable.Clone
        Dim t As FilterTerm = NewTerm()
        CloneClauses(t, types)
        Return t
    End Function
End Class

''' <summary>
''' A conjunction: a document must meet every clause.
''' </summary>
Public Class DNFFilterTerm
    Inherits FilterTerm

    Public Sub New(ByVal aCats As CatList)
        MyBase.New(aCats)
    End Sub

    Public Overrides ReadOnly Property LogOperator() As String
        Get
            Return "AND"
        End Get
    End Property

    Protected Overrides Function NewTerm() As FilterTerm
        Return New DNFFilterTerm(If(Cats Is Nothing, Nothing, Cats.NewList))
    End Function
End Class

''' <summary>
''' A disjunction: a document must meet one of the clauses.
''' </summary>
Public Class CNFFilterTerm
    Inherits FilterTerm

    Public Sub New(ByVal aCats As CatList)
        MyBase.New(aCats)
    End Sub

    Public Overrides ReadOnly Property LogOperator() As String
        Get
            Return "OR"
        End Get
    End Property

    Protected Overrides Function NewTerm() As FilterTerm
        Return New CNFFilterTerm(If(Cats Is Nothing, Nothing, Cats.NewList))
    End Function
End Class

''' <summary>
''' A conjunction of conditions on document attributes.
''' </summary>
Public Class DocDNFTerm
    Inherits DNFFilterTerm

    Public Sub New()
        MyBase.New(New CatListID)
    End Sub

    Public Sub AddDocClause(ByVal att As DOCATTRIB, ByVal comp As Comparation, ByVal value As Object)
        Add(New DocClause(att, comp, value))
    End Sub

    ''' <summary>
    ''' A new term holding the clauses of both terms, limited to the categories of a.
    ''' </summary>
    Public Shared Function Join(ByVal a As DocDNFTerm, ByVal b As DocDNFTerm) As DocDNFTerm
        Dim t As DocDNFTerm = CType(a.Clone, DocDNFTerm)
        If a.Cats IsNot Nothing Then t.Cats = a.Cats.NewList
        b.CloneClauses(t)
        Return t
    End Function

    Protected Overrides Function NewTerm() As FilterTerm
        Return New DocDNFTerm
    End Function
End Class

''' <summary>
''' A conjunction of conditions on the categories.
''' </summary>
Public Class CatDNFTerm
    Inherits DNFFilterTerm

    Public Sub New()
        MyBase.New(New CatListID)
    End Sub

    Protected Overrides Function NewTerm() As FilterTerm
        Return New CatDNFTerm
    End Function
End Class

''' <summary>
''' The document terms of a DBFilter.
''' </summary>
Public Class DocDNFFilter
    Inherits DNFFilter

    ''' <summary>
    ''' True when a clause asks for a column of lngdoc; every DOCATTRIB is a column of documents.
    ''' </summary>
    Public ReadOnly Property LangFilter As Boolean = False

    ''' <summary>
    ''' The value of the first clause on att; throws when no term holds one.
    ''' </summary>
    Public Function FindFirstClauseValue(ByVal att As DOCATTRIB) As Object
        For Each t As FilterTerm In List
            For Each c As FilterClause In t
                If TypeOf c Is DocClause AndAlso CType(c, DocClause).Attribute = att Then Return c.Value
            Next
        Next
        Throw New KeyNotFoundException(att.ToString)
    End Function

    Public Overrides Function Clone() As Object
        Dim c As New DocDNFFilter()
        CloneTerms(c)
        Return c
    End Function
End Class

''' <summary>
''' The categories a term is limited to.
''' </summary>
Public MustInherit Class CatList
    Implements ICloneable

    Public MustOverride ReadOnly Property Count As Integer
    Public MustOverride Function GetIDs() As IDSet
    Public MustOverride Function Contains(ByVal cat As I_Category) As Boolean
    Public MustOverride Function NewList() As CatList

    Public Function Clone() As Object Implements ICloneable.Clone
        Return NewList()
    End Function
End Class

''' <summary>
''' Categories by id_cat; -1 stands for all categories, -2 for all projects.
''' </summary>
Public Class CatListID
    Inherits CatList
    Implements I_Reportable_NEW, IEnumerable(Of Integer)

    Private ReadOnly ids As New List(Of Integer)

    Public Event DataChange As EventHandler Implements I_Reportable_NEW.DataChange

    Public ReadOnly Property Data As Object Implements I_Reportable_NEW.Data
        Get
            Return Me
        End Get
    End Property

    Public Sub Add(ByVal id As Integer)
        If Not ids.Contains(id) Then ids.Add(id)
        RaiseEvent DataChange(Me, EventArgs.Empty)
    End Sub

    Public Sub Remove(ByVal id As Integer)
        ids.Remove(id)
        RaiseEvent DataChange(Me, EventArgs.Empty)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
        Return ids.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return ids.GetEnumerator
    End Function

    Public Overloads Function Contains(ByVal id As Integer) As Boolean
        Return ids.Contains(id)
    End Function

    Public Overrides Function Contains(ByVal cat As I_Category) As Boolean
        Return ids.Contains(cat.ID)
    End Function

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return ids.Count
        End Get
    End Property

    Public Overrides Function GetIDs() As IDSet
        Dim s As New IDSet
        s.AddFrom(ids.ToArray)
        Return s
    End Function

    Public Overrides Function NewList() As CatList
        Dim l As New CatListID
        l.ids.AddRange(ids)
        Return l
    End Function
End Class

''' <summary>
''' Categories by GUID; every version of a category belongs to the list.
''' </summary>
Public Class CatListGUID
    Inherits CatList

    Private ReadOnly guids As New List(Of String)

    Public Sub Add(ByVal aGuid As String)
        If Not guids.Contains(aGuid) Then guids.Add(aGuid)
    End Sub

    Public Overrides Function Contains(ByVal cat As I_Category) As Boolean
        Return guids.Contains(cat.GUIDVer.GUID)
    End Function

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return guids.Count
        End Get
    End Property

    Public Overrides Function GetIDs() As IDSet
        Dim s As New IDSet
        For Each g As String In guids
            s.AddFrom(DB.DBCat.GetIDsByGUID(g))
        Next
        Return s
    End Function

    Public Overrides Function NewList() As CatList
        Dim l As New CatListGUID
        l.guids.AddRange(guids)
        Return l
    End Function
End Class

''' <summary>
''' Documents given by GUID, put into a temporary table (column aguid) before they are read.
''' </summary>
Public Class DocGUIDFilter
    Private ReadOnly guids As New List(Of String)
    Public tempTable As String = ""

    Public Sub SetGUIDSFrom(ByVal aGuids As String())
        guids.Clear()
        If aGuids IsNot Nothing Then guids.AddRange(aGuids)
        tempTable = ""
    End Sub

    Public ReadOnly Property IsNull As Boolean
        Get
            Return guids.Count = 0
        End Get
    End Property

    Public ReadOnly Property IsTempReady As Boolean
        Get
            Return tempTable <> ""
        End Get
    End Property

    Public Sub CreateNewTemp()
        tempTable = DB.Administrative.CreateNewTempTable("aguid char(32)")
        For Each g As String In guids
            BaseDB.ExecParams("insert into " & tempTable & " (aguid) values ({0})", g)
        Next
    End Sub

    Public Function Clone() As DocGUIDFilter
        Dim f As New DocGUIDFilter
        f.guids.AddRange(guids)
        f.tempTable = tempTable
        Return f
    End Function
End Class

''' <summary>
''' What a document list asks of the catalogue: document, category and value terms, projects and
''' document GUIDs; Order is the DOCATTRIB the documents are sorted by (-1: none).
''' </summary>
Public Class DBFilter
    Public Event AfterUpdate()

    Private m_ValFilter As DNFFilter
    Private m_SimpleValTerm As FilterTerm

    Public Property DocFilter As New DocDNFFilter
    Public Property CatFilter As New DNFFilter
    Public Property ProjectIDList As New IDSet
    Public Property DocGUIDFilter As New DocGUIDFilter
    Public Property Order As Integer = -1

    Public Property ValFilter As DNFFilter
        Get
            Return m_ValFilter
        End Get
        Set(ByVal value As DNFFilter)
            m_ValFilter = value
            RaiseEvent AfterUpdate()
        End Set
    End Property

    Public Property SimpleValTerm As FilterTerm
        Get
            Return m_SimpleValTerm
        End Get
        Set(ByVal value As FilterTerm)
            m_SimpleValTerm = value
            RaiseEvent AfterUpdate()
        End Set
    End Property

    ''' <summary>
    ''' Tells the listeners that the filter's terms were changed in place.
    ''' </summary>
    Public Sub UpdateFilterContent()
        RaiseEvent AfterUpdate()
    End Sub

    Public Function Clone() As DBFilter
        Dim f As New DBFilter
        f.DocFilter = CType(DocFilter.Clone, DocDNFFilter)
        f.CatFilter = CType(CatFilter.Clone, DNFFilter)
        If m_ValFilter IsNot Nothing Then f.m_ValFilter = CType(m_ValFilter.Clone, DNFFilter)
        If m_SimpleValTerm IsNot Nothing Then f.m_SimpleValTerm = CType(m_SimpleValTerm.Clone, FilterTerm)
        f.ProjectIDList = CType(ProjectIDList.Clone, IDSet)
        f.DocGUIDFilter = DocGUIDFilter.Clone
        f.Order = Order
        Return f
    End Function
End Class
