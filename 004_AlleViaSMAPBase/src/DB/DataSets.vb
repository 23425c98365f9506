' The typed data sets of the database layer: their tables, columns and the row members the code
' uses.

Imports AlleVia.Common.Streams.Datasets

''' <summary>
''' The document priorities, one name per priority and language.
''' </summary>
Public Class dsPrior
    Inherits DataSet

    ''' <summary>
    ''' The property initializer creates the table once per instance, and the constructor adds that
    ''' same object to Tables, so DataSet operations and the typed property share it.
    ''' </summary>
    Public ReadOnly Property Priority As New PriorityDataTable

    Public Sub New()
        Tables.Add(Priority)
    End Sub

    ''' <summary>
    ''' The base constructor takes the table name, the key column names, then name and type pairs in
    ''' column order; AddRow and Find take their values in those orders.
    ''' </summary>
    Public Class PriorityDataTable
        Inherits TypedTable(Of PriorityRow)

        Public Sub New()
            MyBase.New("Priority", {"ID", "ID_Lang"}, "ID", GetType(Integer), "ID_Lang", GetType(Integer), "Priority", GetType(String))
        End Sub

        ''' <summary>
        ''' Values are passed in column order, so ID, ID_Lang and Priority must stay aligned with
        ''' the constructor's list.
        ''' </summary>
        Public Function AddPriorityRow(ByVal ID As Integer, ByVal ID_Lang As Integer, ByVal Priority As String) As PriorityRow
            Return AddRow(ID, ID_Lang, Priority)
        End Function

        ''' <summary>
        ''' The key is the pair, so one ID may exist once per language: ID 3 with ID_Lang 1 and ID 3
        ''' with ID_Lang 2 are separate rows.
        ''' </summary>
        Public Function FindByIDID_Lang(ByVal ID As Integer, ByVal ID_Lang As Integer) As PriorityRow
            Return Find(ID, ID_Lang)
        End Function
    End Class

    Public Class PriorityRow
        Inherits DataRow

        ''' <summary>
        ''' DataRow has no public constructor; the table builds rows through a DataRowBuilder, so
        ''' each typed row class needs this constructor.
        ''' </summary>
        Public Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        ''' <summary>
        ''' There is no DBNull check: CInt on a null field throws InvalidCastException, and so do
        ''' the other typed getters in these classes.
        ''' </summary>
        Public ReadOnly Property ID As Integer
            Get
                Return CInt(Me("ID"))
            End Get
        End Property

        Public ReadOnly Property ID_Lang As Integer
            Get
                Return CInt(Me("ID_Lang"))
            End Get
        End Property

        ''' <summary>
        ''' Only the name is writable; the key columns are exposed read-only through this class.
        ''' </summary>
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
            ' The empty key list gives this table no key, so there is no FindBy method; rows are
            ' found by scanning or kept by reference.
            MyBase.New("TblID", New String() {}, "TableName", GetType(String), "ProcessID", GetType(Integer))
        End Sub

        Public Function AddTblIDRow(ByVal TableName As String, ByVal ProcessID As Integer) As TblIDRow
            Return AddRow(TableName, ProcessID)
        End Function

        ''' <summary>
        ''' Rows.Remove takes the row out at once rather than marking it Deleted, so no pending
        ''' deletion is left for a data adapter to apply.
        ''' </summary>
        Public Sub RemoveTblIDRow(ByVal row As TblIDRow)
            Rows.Remove(row)
        End Sub
    End Class

    Public Class TblIDRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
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

    ''' <summary>
    ''' The leading underscore is needed because Property is a Visual Basic keyword; the table
    ''' itself is named "property".
    ''' </summary>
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
            ' The table is keyed on propguid rather than id_prop, so lookups go from the GUID
            ' string to the row, and propguid values must differ between rows.
            MyBase.New("property", {"propguid"}, "id_prop", GetType(Integer), "propguid", GetType(String))
        End Sub

        ''' <summary>
        ''' The GUID must be passed in the same text form as stored, because it is the single key
        ''' column given to the base constructor.
        ''' </summary>
        Public Function FindBypropguid(ByVal propguid As String) As _propertyRow
            Return Find(propguid)
        End Function
    End Class

    Public Class _propertyRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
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
            ' There are no key columns, so one id_cat may appear with many id_prop values, and
            ' there is no FindBy lookup.
            MyBase.New("cat_prop", New String() {}, "id_cat", GetType(Integer), "id_prop", GetType(Integer))
        End Sub
    End Class

    Public Class cat_propRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property id_cat As Integer
            Get
                Return CInt(Me("id_cat"))
            End Get
        End Property

        Public ReadOnly Property id_prop As Integer
            Get
                Return CInt(Me("id_prop"))
            End Get
        End Property
    End Class

    Public Class lngPropDataTable
        Inherits TypedTable(Of lngPropRow)

        Public Sub New()
            ' The name column comes first, matching AddlngPropRow's first parameter; id_prop and
            ' id_lang tie each name to a property and a language.
            MyBase.New("lngProp", New String() {}, "name", GetType(String), "id_prop", GetType(Integer), "id_lang", GetType(Integer), "smap_type", GetType(Integer), "unitclass", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Values go in the constructor's column order, with name before id_prop.
        ''' </summary>
        Public Function AddlngPropRow(ByVal Name As String, ByVal id_prop As Integer, ByVal id_lang As Integer, ByVal smap_type As Integer, ByVal unitclass As Integer) As lngPropRow
            Return AddRow(Name, id_prop, id_lang, smap_type, unitclass)
        End Function
    End Class

    Public Class lngPropRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return CStr(Me("name"))
            End Get
        End Property

        Public ReadOnly Property id_prop As Integer
            Get
                Return CInt(Me("id_prop"))
            End Get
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
            MyBase.New("QuickSearch", New String() {}, {"Alias"}, "ID", GetType(String), "Name", GetType(String), "Alias", GetType(String), "Typ", GetType(Integer), "Quick", GetType(Boolean), "Result", GetType(Boolean), "View", GetType(Boolean))
        End Sub

    End Class

    Public Class QuickSearchRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        ''' <summary>
        ''' ID is stored as a string and is the only writable column, so code can reassign the
        ''' identifier of an existing row.
        ''' </summary>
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

        ''' <summary>
        ''' Named with an underscore because Alias is a Visual Basic keyword. Call Is_AliasNull
        ''' first, since CStr on a DBNull field throws InvalidCastException.
        ''' </summary>
        Public ReadOnly Property _Alias As String
            Get
                Return CStr(Me("Alias"))
            End Get
        End Property

        ''' <summary>
        ''' IsNull checks for DBNull by column name without converting, which the _Alias getter
        ''' cannot do.
        ''' </summary>
        Public Function Is_AliasNull() As Boolean
            Return IsNull("Alias")
        End Function

        Public ReadOnly Property Typ As Integer
            Get
                Return CInt(Me("Typ"))
            End Get
        End Property

        ''' <summary>
        ''' Quick, Result and View are independent flags, so one property may be offered in any
        ''' combination of the three; CBool on DBNull throws like the other getters.
        ''' </summary>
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
