' Loads the quick-search settings rows into four collections: quick-search, result, view and alias
' properties. Each collection is keyed by GUID and keeps insertion order for enumeration. Load
' empties all four collections. It then skips rows that fail the database check in TestCustPropDB,
' and adds one shared QSearchProp object to each collection whose flag is set on the row. One
' entry can therefore appear in several lists.
#Region "Imports"
Imports AlleVia.SMAP.Base.DB
#End Region '"Imports"

Public Class QSearchProp
    Public AliasName, Name As String
    Public Typ As AlleVia.Common.Streams.PROP_CLASS
    Public GUIDProp As String
End Class
Public Class QSearchCollection
    Implements System.Collections.IEnumerable


    ''' <summary>
    ''' Keys are compared case-sensitively. The orderList next to it holds the same objects in
    ''' insertion order, and enumeration uses that order.
    ''' </summary>
    Private List As New System.Collections.Specialized.HybridDictionary(False)
    Private orderList As New ArrayList
    Default Public Property Item(ByVal GUIDp As String) As QSearchProp
        Get
            If List.Contains(GUIDp) Then
                Return CType(List.Item(GUIDp), QSearchProp)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As QSearchProp)
            ' Replacing an existing key keeps its place in the order: the old object is found with
            ' IndexOf and overwritten in place. A new key is appended at the end.
            Dim i As Integer = -1
            If List.Contains(GUIDp) Then
                i = orderList.IndexOf(List.Item(GUIDp))
            End If
            If i >= 0 Then
                orderList(i) = Value
            Else
                orderList.Add(Value)
            End If
            List.Item(GUIDp) = Value
        End Set
    End Property

    Public Sub Add(ByVal value As QSearchProp)
        ' Entries with a duplicate GUIDProp are ignored, so the first object added for a GUID
        ' stays and later ones are dropped.
        If Not List.Contains(value.GUIDProp) Then
            List.Add(value.GUIDProp, value)
            orderList.Add(value)
        End If
    End Sub
    ''' <summary>
    ''' Only GUIDProp is compared, so a different object with the same GUID counts as contained.
    ''' </summary>
    Public Function Contains(ByVal value As QSearchProp) As Boolean
        Return List.Contains(value.GUIDProp)
    End Function

    Public Function GetCustomByName(ByVal Name As String) As QSearchProp
        Return GetByNameType(Name, AlleVia.Common.Streams.PROP_CLASS.PROP_C)

    End Function

    ''' <summary>
    ''' Scans linearly in insertion order and returns the first entry whose Name and Typ both match,
    ''' or Nothing if none does.
    ''' </summary>
    Public Function GetByNameType(ByVal Name As String, ByVal type As AlleVia.Common.Streams.PROP_CLASS) As QSearchProp
        Dim enu As IEnumerator
        Dim p As QSearchProp
        enu = Me.GetEnumerator
        Do While enu.MoveNext
            p = CType(enu.Current, QSearchProp)
            If p.Name = Name And p.Typ = type Then
                Return p

            End If
        Loop
        Return Nothing

    End Function
    Public Sub Clear()
        List.Clear()
        orderList.Clear()

    End Sub


    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Return orderlist.GetEnumerator
    End Function

End Class

Public Class QuickSearchClass
    Private ReadOnly m_QS As New QSearchCollection
    Private ReadOnly m_Result As New QSearchCollection
    Private ReadOnly m_View As New QSearchCollection
    Private ReadOnly m_Alias As New QSearchCollection
    Public Sub Load()

        Dim p As QSearchProp = Nothing
        ' All four collections are emptied first, so calling Load again rebuilds them from the
        ' current settings instead of merging with the old entries.
        QS.Clear()
        Result.Clear()
        View.Clear()
        Aliases.Clear()
        If Settings.DtQuickSearch IsNot Nothing Then
            For Each R As dsSMAPSettings.QuickSearchRow In Settings.DtQuickSearch
                If TestCustPropDB(R) Then
                    If R.Quick Or R.Result Or R.View Or Not R.Is_AliasNull AndAlso Not R._Alias = "" Then
                        p = New QSearchProp With
                            {
                                .GUIDProp = R.ID, .Name = R.Name, .AliasName = R._Alias,
                                .Typ = CType(R.Typ, AlleVia.Common.Streams.PROP_CLASS)
                            }
                    End If
                    ' The same object p goes into every collection whose flag is set, so a change
                    ' made through one collection shows in the others.
                    If R.Quick Then
                        QS.Add(p)
                    End If
                    If R.Result Then
                        Result.Add(p)
                    End If
                    If R.View Then
                        View.Add(p)
                    End If
                    If Not R.Is_AliasNull AndAlso Not R._Alias = "" Then
                        Aliases.Add(p)
                    End If

                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Only rows of type PROP_C, TAB_C or GRID_C are checked against the database; rows of any
    ''' other type pass.
    ''' </summary>
    Private Function TestCustPropDB(ByVal R As dsSMAPSettings.QuickSearchRow) As Boolean
        Dim NB As Integer
        If R.Typ = AlleVia.Common.Streams.PROP_CLASS.PROP_C Or R.Typ = AlleVia.Common.Streams.PROP_CLASS.TAB_C Or
                    R.Typ = AlleVia.Common.Streams.PROP_CLASS.GRID_C Then
            Dim sgr As AlleVia.Common.Streams.PROP_CLASS
            ' An ID of "0" starts a lookup by name and type. If that lookup reports NB above zero,
            ' the row passes without the GUID check.
            If R.ID = "0" Then
                DB.DBProp.GetIDGByNameTyp(R.Name, R.Typ, R.ID, NB)

                If NB > 0 Then
                    Return True

                End If
            End If
            ' Otherwise the row passes only when the lookup by ID reports NB above zero.
            DB.DBProp.GetIDSMtypByGUID(R.ID, NB, sgr)
            If NB <= 0 Then
                Return False

            End If
        End If
        Return True
    End Function


    Public ReadOnly Property QS() As QSearchCollection
        Get
            Return m_QS
        End Get

    End Property
    Public ReadOnly Property Result() As QSearchCollection
        Get
            Return m_Result
        End Get

    End Property
    Public ReadOnly Property View() As QSearchCollection
        Get
            Return m_View
        End Get

    End Property
    Public ReadOnly Property Aliases() As QSearchCollection
        Get
            Return m_Alias
        End Get

    End Property

End Class
