' The typed data sets of the database layer: their tables, columns and the row members the code
' uses.

''' <summary>
''' A data table whose rows are of type TRow; columns are given as name/type pairs.
''' </summary>
Public Class TypedTable(Of TRow As DataRow)
    Inherits DataTable
    Implements IEnumerable(Of TRow)

    Public Sub New(ByVal name As String, ByVal ParamArray cols() As Object)
        MyBase.New(name)
        For i As Integer = 0 To cols.Length - 1 Step 2
            Columns.Add(CStr(cols(i)), CType(cols(i + 1), Type))
        Next
    End Sub

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return CType(Activator.CreateInstance(GetType(TRow), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Object() {builder}, Nothing), DataRow)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
        Get
            Return CType(Rows(index), TRow)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Protected Function AddRow(ByVal ParamArray values() As Object) As TRow
        Return CType(Rows.Add(values), TRow)
    End Function

    Protected Function FindRow(ByVal ParamArray keys() As Object) As TRow
        Return CType(Rows.Find(keys), TRow)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of TRow) Implements IEnumerable(Of TRow).GetEnumerator
        Return Rows.Cast(Of TRow)().GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary>
''' The document priorities, one name per priority and language.
''' </summary>
Public Class dsPrior
    Inherits DataSet

    Public ReadOnly Property Priority As New PriorityDataTable

    Public Sub New()
        Tables.Add(Priority)
    End Sub

    Public Class PriorityDataTable
        Inherits TypedTable(Of PriorityRow)

        Public Sub New()
            MyBase.New("Priority", "ID", GetType(Integer), "ID_Lang", GetType(Integer), "Priority", GetType(String))
            PrimaryKey = {Columns("ID"), Columns("ID_Lang")}
        End Sub

        Public Function AddPriorityRow(ByVal ID As Integer, ByVal ID_Lang As Integer, ByVal Priority As String) As PriorityRow
            Return AddRow(ID, ID_Lang, Priority)
        End Function

        Public Function FindByIDID_Lang(ByVal ID As Integer, ByVal ID_Lang As Integer) As PriorityRow
            Return FindRow(ID, ID_Lang)
        End Function
    End Class

    Public Class PriorityRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ID As Integer
            Get
                Return CInt(Me("ID"))
            End Get
            Set(ByVal value As Integer)
                Me("ID") = value
            End Set
        End Property

        Public Property ID_Lang As Integer
            Get
                Return CInt(Me("ID_Lang"))
            End Get
            Set(ByVal value As Integer)
                Me("ID_Lang") = value
            End Set
        End Property

        Public Property Priority As String
            Get
                Return CStr(Me("Priority"))
            End Get
            Set(ByVal value As String)
                Me("Priority") = value
            End Set
        End Property
    End Class
End Class

''' <summary>
''' The temporary tables an Access connection made, with the process that made them.
''' </summary>
Public Class dsTablesID
    Inherits DataSet

    Public ReadOnly Property TblID As New TblIDDataTable

    Public Sub New()
        Tables.Add(TblID)
    End Sub

    Public Class TblIDDataTable
        Inherits TypedTable(Of TblIDRow)

        Public Sub New()
            MyBase.New("TblID", "TableName", GetType(String), "ProcessID", GetType(Integer))
        End Sub

        Public Function AddTblIDRow(ByVal TableName As String, ByVal ProcessID As Integer) As TblIDRow
            Return AddRow(TableName, ProcessID)
        End Function

        Public Sub RemoveTblIDRow(ByVal row As TblIDRow)
            Rows.Remove(row)
        End Sub
    End Class

    Public Class TblIDRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property TableName As String
            Get
                Return CStr(Me("TableName"))
            End Get
        End Property

        Public ReadOnly Property ProcessID As Integer
            Get
                Return CInt(Me("ProcessID"))
            End Get
        End Property
    End Class
End Class

''' <summary>
''' The property tables of a GUID database, as the conversion between its versions reads them.
''' </summary>
Public Class guiddbDS
    Inherits DataSet

    Public ReadOnly Property _property As New _propertyDataTable
    Public ReadOnly Property cat_prop As New cat_propDataTable
    Public ReadOnly Property lngProp As New lngPropDataTable

    Public Sub New()
        Tables.Add(_property)
        Tables.Add(cat_prop)
        Tables.Add(lngProp)
    End Sub

    Public Class _propertyDataTable
        Inherits TypedTable(Of _propertyRow)

        Public Sub New()
            MyBase.New("property", "id_prop", GetType(Integer), "propguid", GetType(String))
            PrimaryKey = {Columns("propguid")}
        End Sub

        Public Function FindBypropguid(ByVal propguid As String) As _propertyRow
            Return FindRow(propguid)
        End Function
    End Class

    Public Class _propertyRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property id_prop As Integer
            Get
                Return CInt(Me("id_prop"))
            End Get
        End Property

        Public ReadOnly Property propguid As String
            Get
                Return CStr(Me("propguid"))
            End Get
        End Property
    End Class

    Public Class cat_propDataTable
        Inherits TypedTable(Of cat_propRow)

        Public Sub New()
            MyBase.New("cat_prop", "id_cat", GetType(Integer), "id_prop", GetType(Integer))
        End Sub
    End Class

    Public Class cat_propRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property id_cat As Integer
            Get
                Return CInt(Me("id_cat"))
            End Get
            Set(ByVal value As Integer)
                Me("id_cat") = value
            End Set
        End Property

        Public Property id_prop As Integer
            Get
                Return CInt(Me("id_prop"))
            End Get
            Set(ByVal value As Integer)
                Me("id_prop") = value
            End Set
        End Property
    End Class

    Public Class lngPropDataTable
        Inherits TypedTable(Of lngPropRow)

        Public Sub New()
            MyBase.New("lngProp", "name", GetType(String), "id_prop", GetType(Integer), "id_lang", GetType(Integer), "smap_type", GetType(Integer), "unitclass", GetType(Integer))
        End Sub

        Public Function AddlngPropRow(ByVal Name As String, ByVal id_prop As Integer, ByVal id_lang As Integer, ByVal smap_type As Integer, ByVal unitclass As Integer) As lngPropRow
            Return AddRow(Name, id_prop, id_lang, smap_type, unitclass)
        End Function
    End Class

    Public Class lngPropRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return CStr(Me("name"))
            End Get
        End Property

        Public Property id_prop As Integer
            Get
                Return CInt(Me("id_prop"))
            End Get
            Set(ByVal value As Integer)
                Me("id_prop") = value
            End Set
        End Property

        Public ReadOnly Property id_lang As Integer
            Get
                Return CInt(Me("id_lang"))
            End Get
        End Property

        Public ReadOnly Property smap_type As Integer
            Get
                Return CInt(Me("smap_type"))
            End Get
        End Property

        Public ReadOnly Property unitclass As Integer
            Get
                Return CInt(Me("unitclass"))
            End Get
        End Property
    End Class
End Class

''' <summary>
''' The GUIDs of characteristics from before version 9.0 and the GUIDs that replace them.
''' </summary>
Public Class OldStreamSet
    Inherits DataSet

    Public ReadOnly Property CharGuidConv As New CharGuidConvDataTable

    Public Sub New()
        Tables.Add(CharGuidConv)
    End Sub

    Public Class CharGuidConvDataTable
        Inherits TypedTable(Of CharGuidConvRow)

        Public Sub New()
            MyBase.New("CharGuidConv", "guidOld", GetType(String), "guidNew", GetType(String))
            PrimaryKey = {Columns("guidOld")}
        End Sub

        Public Function FindByguidOld(ByVal guidOld As String) As CharGuidConvRow
            Return FindRow(guidOld)
        End Function
    End Class

    Public Class CharGuidConvRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property guidNew As String
            Get
                Return CStr(Me("guidNew"))
            End Get
        End Property
    End Class
End Class

''' <summary>
''' The settings tables; QuickSearch lists the properties quick search, result and view offer.
''' </summary>
Public Class dsSMAPSettings
    Inherits DataSet

    Public ReadOnly Property QuickSearch As New QuickSearchDataTable

    Public Sub New()
        Tables.Add(QuickSearch)
    End Sub

    Public Class QuickSearchDataTable
        Inherits TypedTable(Of QuickSearchRow)

        Public Sub New()
            MyBase.New("QuickSearch", "ID", GetType(String), "Name", GetType(String), "Alias", GetType(String), "Typ", GetType(Integer), "Quick", GetType(Boolean), "Result", GetType(Boolean), "View", GetType(Boolean))
        End Sub

    End Class

    Public Class QuickSearchRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ID As String
            Get
                Return CStr(Me("ID"))
            End Get
            Set(ByVal value As String)
                Me("ID") = value
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return CStr(Me("Name"))
            End Get
        End Property

        Public ReadOnly Property _Alias As String
            Get
                Return CStr(Me("Alias"))
            End Get
        End Property

        Public Function Is_AliasNull() As Boolean
            Return IsNull("Alias")
        End Function

        Public ReadOnly Property Typ As Integer
            Get
                Return CInt(Me("Typ"))
            End Get
        End Property

        Public ReadOnly Property Quick As Boolean
            Get
                Return CBool(Me("Quick"))
            End Get
        End Property

        Public ReadOnly Property Result As Boolean
            Get
                Return CBool(Me("Result"))
            End Get
        End Property

        Public ReadOnly Property View As Boolean
            Get
                Return CBool(Me("View"))
            End Get
        End Property
    End Class
End Class
