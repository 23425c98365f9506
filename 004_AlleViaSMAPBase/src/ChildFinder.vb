Imports System.Collections

''' <summary>
''' Allows to find in array of DataRow of some table child rows conforming to condition of DataRelation
''' </summary>
''' <remarks>Objective of this class is to boost search process during basic creation of DateRow objects creation</remarks>
Public Class ChildFinder
    ''' <summary>
    ''' IComparer object which allows to compare DataRow rows of DataTable having DataRelation of ChildRelations type,
    ''' with rows of ParentRelations assigned to ParentTable
    ''' </summary>
    ''' <remarks>
    ''' When this DataRowComparer comparing parent row with child row it fact CORRECTLY compares only 
    ''' one property relatedTo, containing related column name and properties table and column, by which
    ''' value is taken from parent row.
    ''' This comparing is working if and only if name of parent column named in ParentRelations and
    ''' related column named in ChildRelations names are identical that is they are the SAME column in
    ''' parent and child tables
    ''' </remarks>
    Protected crcComparer As ChildRowComparer
    Protected drcComparer As DataRowComparer
    Protected rows As DataRow()
    Protected sortRows As DataRow()

    ''' <summary>
    ''' Both comparers are built once and reused. They hold the rows being compared in fields, so
    ''' one instance must not serve two threads at once.
    ''' </summary>
    Public Sub New(ByVal relation As DataRelation)
        drcComparer = New DataRowByColsComparer(relation.ChildKeyConstraint.Columns, relation.ChildKeyConstraint.Columns)
        crcComparer = New ChildRowComparer(relation)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no child rows are set or no row matches. BinarySearch passes each
    ''' sorted row as x and parentRow as y, so the child key columns are compared with the parent's
    ''' related columns.
    ''' </summary>
    Public Function Find(ByVal parentRow As DataRow) As DataRow
        If sortRows Is Nothing Then
            Return Nothing
        End If

        ' If several rows match, any one of them may be returned.
        Dim ix As Integer = System.Array.BinarySearch(sortRows, parentRow, crcComparer)
        If ix >= 0 Then
            Return sortRows(ix)
        End If
    End Function

    Public Property ChildRows() As DataRow()
        Get
            Return rows
        End Get
        Set
            rows = value
            If value Is Nothing Then
                sortRows = Nothing
                Return
            End If
            ' Sorting a copy leaves the array returned by ChildRows in the caller's order.
            sortRows = DirectCast(rows.Clone(), DataRow())
            System.Array.Sort(sortRows, drcComparer)
        End Set
    End Property
End Class

''' <summary>
''' IComparer object which allows to compare two rows of the same table by the Primary keys of this table
''' </summary>
Public Class DataRowComparer
    Implements IComparer
    Protected rowWhat As DataRow, rowTo As DataRow

    ''' <summary>
    ''' Keys are compared column by column, and the first difference decides. Equal keys return 0.
    ''' Every key value must implement IComparable. The length of colsWhat drives the loop, so
    ''' colsTo needs at least as many columns.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        rowWhat = DirectCast(x, DataRow)
        rowTo = DirectCast(y, DataRow)
        Dim compRes As Integer

        Dim colsWhat As DataColumn() = GetWhatColumns
        Dim colsTo As DataColumn() = GetToColumns

        For ikey As Integer = 0 To colsWhat.GetUpperBound(0)
            compRes = CType(rowWhat(colsWhat(ikey)), IComparable).CompareTo(rowTo(colsTo(ikey)))
            If compRes <> 0 Then
                Compare = compRes
                Exit For
            End If
        Next ikey
    End Function

    Protected Overridable Function GetWhatColumns() As DataColumn()
        Return rowWhat.Table.PrimaryKey
    End Function

    Protected Overridable Function GetToColumns() As DataColumn()
        Return rowTo.Table.PrimaryKey
    End Function
End Class

Public Class ChildRowComparer
    Inherits DataRowComparer
    Protected relation As DataRelation

    Public Sub New(ByVal relation As DataRelation)
        Me.relation = relation
    End Sub

    Protected Overrides Function GetWhatColumns() As DataColumn()
        Return relation.ChildKeyConstraint.Columns
    End Function

    Protected Overrides Function GetToColumns() As DataColumn()
        Return relation.ChildKeyConstraint.RelatedColumns
    End Function
End Class

''' <summary>
''' Compares rows on explicit column lists, matching the i-th column of the first list against the
''' i-th of the second.
''' </summary>
Public Class DataRowByColsComparer
    Inherits DataRowComparer


    Protected colsWhat As DataColumn()
    Protected colsTo As DataColumn()

    Public Sub New(ByVal whatCols As DataColumn(), ByVal toCols As DataColumn())
        colsWhat = whatCols
        colsTo = toCols
    End Sub

    Protected Overrides Function GetWhatColumns() As DataColumn()
        Return colsWhat
    End Function

    Protected Overrides Function GetToColumns() As DataColumn()
        Return colsTo
    End Function

End Class
