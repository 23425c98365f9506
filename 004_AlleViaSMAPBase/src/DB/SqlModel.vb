' The catalogue's tables, the document attributes and the SELECT builder the database layer
' writes its queries with.

''' <summary>
''' The catalogue tables. TblPrefix holds the alias of each table under the same value.
''' </summary>
Public Enum TBLNames
    documents
    categories
    lngdoc
    properties
    cats_prop
    prop_vals
    int_vals
    CatsMltlignPrpVal
    Projects
    ProjectsDoc
    prop_units
    languages
    doc_std_paths
    doc_prop_values
End Enum

''' <summary>
''' The alias each table of TBLNames carries in a query.
''' </summary>
Public Enum TblPrefix
    doc
    cat
    ldoc
    prop
    cp
    pv
    iv
    pc
    pj
    pd
    pu
    lng
    dsp
    dpv
End Enum

''' <summary>
''' The values of a document row, in the order of the document's row (partfile holds the part
''' name, DisplayFileName the linkfn column); Doc_nothing stands for "no attribute". The members
''' after it are report columns that are not in the row.
''' </summary>
Public Enum DOCATTRIB
    ID
    partfile
    FILEPATH
    sourcefilepath
    STATUS
    TYPE
    ID_CAT
    PRIORITY
    REVISION
    VERSION
    ivariant
    origdoc
    parentdoc
    Last_rev
    GUIDDOC
    DisplayFileName
    filename
    LASTMODIFICATION
    haslinks
    hasrefs
    check_status
    checked_out_to
    copy_to_wf
    Doc_nothing
    PATH
    NAME
    EXTENSION
    ID_TYPE
    DOCATTRIB_TREE
    DOCATTRIB_INTS
    DOCATTRIB_IS_LOCKED
    CATEGORY
    USERCATEGORY
    NCF_DownLinkPath
End Enum

''' <summary>
''' The document attributes a report shows; ListChange is raised by AddFrom.
''' </summary>
Public Class DocAttribList
    Inherits List(Of DOCATTRIB)
    Public Event ListChange()

    Public Sub AddFrom(ByVal L As DocAttribList)
        AddRange(L)
        RaiseEvent ListChange()
    End Sub
End Class

''' <summary>
''' The outcome of a synchronization; Added and SYNCHRONIZE_DONE are the names callers give
''' ACTION_EXECUTED_OK, the outcome of one that was carried out.
''' </summary>
Public Enum SYNCHRONIZE_CMD
    [Nothing]
    ACTION_EXECUTED_OK
    NO_SYNCHRONIZATION_NEEDED
    OY_SYNCHRONIZATION_ERROR
    GENERIC_ERROR
    Updated
    Added = ACTION_EXECUTED_OK
    SYNCHRONIZE_DONE = ACTION_EXECUTED_OK
End Enum

Public Enum PagerSortType
    AllDocs
    OnlyByProp
    AllThenProp
End Enum

Namespace SqlHelper

    ''' <summary>
    ''' The FROM list of a query: catalogue tables under their alias and other tables (temporary
    ''' ones) under a given alias.
    ''' </summary>
    Public Class SQLHeader
        Private ReadOnly items As New Specialized.OrderedDictionary

        Public Shared Function TableName(ByVal t As TBLNames) As String
            Select Case t
                Case TBLNames.CatsMltlignPrpVal : Return "pc_prop_val"
                Case TBLNames.Projects : Return "pj_prop_val"
                Case TBLNames.ProjectsDoc : Return "proj_doc"
                Case TBLNames.languages : Return "alanguage"
                Case TBLNames.doc_prop_values : Return "doc_prop_vals"
                Case Else : Return t.ToString
            End Select
        End Function

        Public Sub Add(ByVal t As TBLNames)
            Add(General.GetTblPrefixStr(t), TableName(t))
        End Sub

        Public Sub Add(ByVal [alias] As String, ByVal table As String)
            If Not items.Contains([alias]) Then items.Add([alias], table)
        End Sub

        Public Sub AddFrom(ByVal s As SQLSelect)
            If s Is Nothing Then Return
            For Each e As DictionaryEntry In s.header.items
                Add(CStr(e.Key), CStr(e.Value))
            Next
        End Sub

        Public Function ContainsKey(ByVal t As TBLNames) As Boolean
            Return items.Contains(General.GetTblPrefixStr(t))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Sub Clear()
            items.Clear()
        End Sub

        Public Overrides Function ToString() As String
            Dim l As New List(Of String)
            For Each e As DictionaryEntry In items
                l.Add(Trim(e.Value & " " & e.Key))
            Next
            Return String.Join(", ", l)
        End Function
    End Class

    ''' <summary>
    ''' A SELECT put together from its parts. A table of the catalogue that joins the documents by
    ''' id_doc (or id_cat) is joined to them when both are in the header; the documents table comes
    ''' in as soon as a term names its alias.
    ''' </summary>
    Public Class SQLSelect
        Public sel As String = "*"
        Public order As String = ""
        Public group As String = ""
        Public having As String = ""
        Public postselect As String = ""
        Public ReadOnly header As New SQLHeader
        Protected ReadOnly terms As New List(Of String)

        Public Sub AddTerm(ByVal term As String)
            If Not String.IsNullOrEmpty(term) AndAlso Not terms.Contains(term) Then terms.Add(term)
        End Sub

        Public Sub AddTermFrom(ByVal s As SQLSelect)
            If s Is Nothing Then Return
            For Each t As String In s.terms
                AddTerm(t)
            Next
        End Sub

        Public Sub Clear()
            header.Clear()
            terms.Clear()
            sel = "*" : order = "" : group = "" : having = "" : postselect = ""
        End Sub

        Public Overrides Function ToString() As String
            Dim doc As String = General.GetTblPrefixStr(TBLNames.documents)
            Dim w As New List(Of String)(terms)
            If Not header.ContainsKey(TBLNames.documents) AndAlso Text.RegularExpressions.Regex.IsMatch(sel & " " & String.Join(" ", terms), "\b" & doc & "\.") Then header.Add(TBLNames.documents)
            If header.ContainsKey(TBLNames.documents) Then
                For Each t As TBLNames In {TBLNames.lngdoc, TBLNames.prop_vals, TBLNames.int_vals, TBLNames.CatsMltlignPrpVal, TBLNames.ProjectsDoc}
                    If header.ContainsKey(t) Then w.Add(String.Format("{0}.id_doc = {1}.id_doc", General.GetTblPrefixStr(t), doc))
                Next
                If header.ContainsKey(TBLNames.lngdoc) Then w.Add(String.Format("{0}.id_lang = {1}", General.GetTblPrefixStr(TBLNames.lngdoc), CInt(LocalLRS.Lang)))
                If header.ContainsKey(TBLNames.categories) Then w.Add(String.Format("{0}.id_cat = {1}.id_cat", General.GetTblPrefixStr(TBLNames.categories), doc))
            End If
            Dim s As String = "select " & sel & " from " & header.ToString
            If w.Count > 0 Then s &= " where " & String.Join(" and ", w)
            If group <> "" Then s &= " group by " & group
            If having <> "" Then s &= " having " & having
            If order <> "" Then s &= " order by " & order
            If postselect <> "" Then s &= " " & postselect
            Return s
        End Function
    End Class

    ''' <summary>
    ''' A SELECT of document attributes from the documents table, each column named after its
    ''' DOCATTRIB.
    ''' </summary>
    Public Class DocSQLSelect
        Private Shared ReadOnly Columns() As String = {"id_doc", "partfile", "filepath", "sourcefilepath", "status", "type", "id_cat", "priority", "revision", "version", "ivariant", "origdoc", "parentdoc", "lastrev", "aguid", "linkfn", "filename", "lastmodified", "haslinks", "hasrefs", "check_status", "checked_out_to", "copy_to_wf"}

        Public Shared Function ColumnName(ByVal att As DOCATTRIB) As String
            Return Columns(att)
        End Function

        Public Shared Function CreateSelect(ByVal ParamArray atts() As DOCATTRIB) As SQLSelect
            Dim s As New SQLSelect
            Dim doc As String = General.GetTblPrefixStr(TBLNames.documents)
            s.header.Add(TBLNames.documents)
            Dim l As New List(Of String)
            For Each a As DOCATTRIB In atts
                If a = DOCATTRIB.partfile Then
                    ' The row's partfile is the part name in the local language (documents.partfile
                    ' keeps "name@file" without blanks for look-ups).
                    s.header.Add(TBLNames.lngdoc)
                    l.Add(String.Format("{0}.partname as {1}", General.GetTblPrefixStr(TBLNames.lngdoc), a))
                ElseIf a <> DOCATTRIB.Doc_nothing Then
                    l.Add(String.Format("{0}.{1} as {2}", doc, ColumnName(a), a))
                End If
            Next
            s.sel = String.Join(", ", l)
            Return s
        End Function
    End Class
End Namespace

''' <summary>
''' How one document refers to another.
''' </summary>
Public Enum LinkType
    STDLINK
    INTERPLINK
    CONNECTION
End Enum

''' <summary>
''' The state of a project; ALL selects projects in any state.
''' </summary>
Public Enum PROJECT_STATE
    ALL = -1
    OPEN
    CLOSED
End Enum

''' <summary>
''' Property values, such as the defaults of a category.
''' </summary>
Public Class ValueList
    Inherits List(Of I_Value)
End Class

''' <summary>
''' The property a pager sorts by: bNum sorts by number, bInterval by the lower end of an interval.
''' </summary>
Public Class PagerSortIDInfo
    Public id_prop As Integer
    Public bNum As Boolean
    Public bInterval As Boolean

    Public Sub New(ByVal aId_prop As Integer, ByVal aNum As Boolean, ByVal aInterval As Boolean)
        id_prop = aId_prop
        bNum = aNum
        bInterval = aInterval
    End Sub
End Class
