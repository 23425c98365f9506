Imports System.Data
Imports Xunit

Public Class UtilityTests

    <Fact>
    Public Sub ChildFinderFindsTheChildOfEachParent()
        Dim ds As New DataSet()
        Dim parent As DataTable = ds.Tables.Add("parent")
        parent.PrimaryKey = New DataColumn() {parent.Columns.Add("id", GetType(Integer))}
        Dim child As DataTable = ds.Tables.Add("child")
        child.PrimaryKey = New DataColumn() {child.Columns.Add("cid", GetType(Integer))}
        child.Columns.Add("pid", GetType(Integer))
        For Each id As Integer In New Integer() {10, 20, 30}
            parent.Rows.Add(id)
        Next
        ' Children are added in the order 30, 10, 20, so matching by row position instead of by
        ' key would fail.
        child.Rows.Add(1, 30)
        child.Rows.Add(2, 10)
        child.Rows.Add(3, 20)

        ' The relation links parent "id" to child "pid", and the finder searches the rows given in
        ' ChildRows.
        Dim finder As New ChildFinder(ds.Relations.Add(parent.Columns("id"), child.Columns("pid")))
        finder.ChildRows = child.Select()
        For Each p As DataRow In parent.Rows
            ' Each parent's found child must carry that parent's id in "pid".
            Assert.Equal(p("id"), finder.Find(p)("pid"))
        Next
    End Sub

    <Fact>
    Public Sub TranslatingATableKeepsItsPendingRows()
        Dim dt As New DataTable("parts")
        dt.Columns.Add("name", GetType(String))
        ' The row is never accepted, so it starts in the Added state.
        dt.Rows.Add("M8 x 20")

        DataUtils.TranslateDataTable(dt)

        ' After translation the row is still Added, so pending changes are kept.
        Assert.Equal(DataRowState.Added, dt.Rows(0).RowState)
    End Sub

    <Fact>
    Public Sub TextIntervalKeepsItsBoundsInOrder()
        ' Format "M" wraps the bounds in parentheses, and bounds already in order stay as given.
        Assert.Equal("(abc ; xyz)", New SmapInterval("abc ; xyz").ToString("M"))
    End Sub

End Class
