' Builds an in-memory category tree from database rows and indexes its nodes three ways: by branch
' path, by numeric id and by guid. The constructor reads all categories into a DataSet and passes
' the first table to Load. Load walks each row's backslash-separated branch under a shared root,
' creating any missing intermediate nodes. Getsqlfromlist copies a category list's ids into a new
' temporary table, one insert per id, and returns that table's name.
Imports AlleVia.Common.Streams
#Region "cat tree"
Namespace DB.Filter
Friend Class Catresolver

    Private ReadOnly root As Catitem

    Private chtbr As Catht
        Private chtid As Catht
        Private chtguid As Catht


        Public Sub New()
            root = New Catitem()
            chtbr = New Catht()
            chtid = New Catht()
            chtguid = New Catht()
            Dim ds As New DataSet

            DBCat.ReadAllCatsToDS(ds)
            ' Only the first table is loaded; with no tables the tree holds just the root.
            If ds.Tables.Count <> 0 Then Load(ds.Tables(0))
        End Sub

#Region "load"
        Private Sub Load(ByVal dt As DataTable)
            Dim Ctbr() As String
            Dim i, j As Integer
            Dim ii As Catitem = Nothing
            Dim pp As Catitem = Nothing
            Dim path As String
            For i = 0 To dt.Rows.Count - 1
                ' Example: branch "A\B" yields the prefixes "A" and then "A\B". Each prefix is
                ' looked up in chtbr, so rows that share ancestors reuse the same nodes.
                Ctbr = Split(dt.Rows(i).Item("branch"), "\")
                path = ""
                pp = root
                For j = 0 To Ctbr.GetUpperBound(0)
                    If j = 0 Then
                        path = path + Ctbr(0)
                    Else
                        path = path + "\" + Ctbr(j)
                    End If
                    If chtbr.Contains(path) Then
                        pp = chtbr.Item(path)
                        ii = pp
                    Else
                        ' New nodes start with id -1 and an empty guid. Only the node for a row's
                        ' full path gets real values after the inner loop, so an ancestor with no
                        ' row of its own keeps -1.
                        ii = New Catitem(-1, System.Guid.Empty.ToString("n"), path, pp)
                        chtbr.Add(path, ii)
                        pp.Children.Add(ii)
                        pp = ii
                    End If
                Next
                ' After the inner loop, ii is the node for the last path segment, whether it was
                ' just created or already existed.
                ii.id = dt.Rows(i).Item("id_cat")
                ii.aguid = dt.Rows(i).Item("aguid")
                chtid.Add(ii.id.ToString, ii)
                ' Nodes whose guid equals General.EMPTY_GUID are left out of the guid index.
                If ii.aguid <> General.EMPTY_GUID Then chtguid.Add(ii.aguid, ii)
            Next
        End Sub
#End Region


        Public Function Getsqlfromlist(ByVal c As CatList) As String
            Dim lTbl As String
            Dim ids As IDSet = c.GetIDs
            ' An empty list returns an empty string instead of a table name, so callers must check
            ' the result before using it in SQL.
            If ids.Count = 0 Then Return ""
            lTbl = Administrative.CreateNewTempTable("id_cat integer primary key")
            Dim sql As String = "insert into " + lTbl + " values ( {0} )"
            Dim e As System.Collections.IEnumerator
            e = ids.GetEnumerator

            While e.MoveNext
                Dim r As Integer = e.Current
                ' An exception from an insert is caught and dropped, and exRes is never read. The
                ' returned table can therefore hold fewer ids than the list.
                Try
                    Dim sql1 As String = String.Format(sql, New Object() {r})
                    Dim exRes As Exception = Nothing
                    Executive.BaseDB.ExecQuery(sql1, exRes)
                Catch ex As Exception

                End Try
            End While
            Return lTbl
        End Function

    End Class

#Region "origine"

    Friend Class Catitem
        Public aguid As String
        Public id As Integer
        Private m_child As Catitemcoll
        ''' <summary>
        ''' apath and aparent are accepted but not stored; only the id and guid are kept.
        ''' </summary>
        Public Sub New(ByVal aid As Integer, ByVal ag As String, ByVal apath As String, ByVal aparent As Catitem)
            aguid = ag
            id = aid

        End Sub
        Public Sub New()
        End Sub
        Public ReadOnly Property Children() As Catitemcoll
            Get
                If m_child Is Nothing Then m_child = New Catitemcoll
                Return m_child
            End Get
        End Property
        ''' <summary>
        ''' Reads m_child directly instead of Children, so checking Isleaf never creates the
        ''' collection.
        ''' </summary>
        Public ReadOnly Property Childcount() As Integer
            Get
                If m_child Is Nothing Then Return 0
                Return m_child.Count
            End Get
        End Property


        Public ReadOnly Property Isleaf() As Boolean
            Get
                Return Childcount = 0
            End Get
        End Property
    End Class


    Friend Class Catitemcoll
        Inherits System.Collections.CollectionBase
        Public Function Add(ByVal value As Catitem) As Integer
            Return MyBase.List.Add(value)
        End Function
    End Class

    Friend Class Catht
        Inherits System.Collections.DictionaryBase

        Default Public Property Item(ByVal key As String) As Catitem
            Get
                Return Dictionary.Item(key)
            End Get
            Set(ByVal Value As Catitem)

                Dictionary.Item(key) = Value
            End Set
        End Property

        ''' <summary>
        ''' Any exception from Dictionary.Add is swallowed, so a duplicate key silently keeps the
        ''' first entry.
        ''' </summary>
        Sub Add(ByVal key As String, ByVal value As Catitem)
            Try
                Dictionary.Add(key, value)
            Catch ex As Exception

            End Try
        End Sub
        Function Contains(ByVal key As String) As Boolean
            Return Dictionary.Contains(key)
        End Function
    End Class
#End Region
End Namespace
#End Region
