Imports System.Data
Public Class DataUtils
    ' Performs a binary search for a specific element using the IComparable
    '   interface implemented by each element of the Array.
    Public Shared Function BinarySearch(ByVal array As Array, ByVal value As Object, ByVal nearestDirection As Integer) As Integer
        ' Check for null array.
        If array Is Nothing Then Throw New ArgumentNullException("array")
        ' Check for a multi-dimensional array.
        If array.Rank > 1 Then Throw New RankException()
        ' Return -1 if the array is empty.
        If array.Length = 0 Then Return -1
        ' lower bound, upper bound, and current position.
        Dim bounds(2) As Integer
        bounds(0) = 0               ' LBound
        bounds(1) = 0               ' Current position
        bounds(2) = array.Length - 1 ' UBound

        Dim compareValue As Integer
        Dim elementValue As Object
        Dim prevPosition, position As Integer
        ' Check for a one-element array.
        If array.Length > 1 Then

            ' Find the mid element and compare it to the value.
            Dim delta() As Integer = {0, 0, array.Length}
            ' nearestDirection selects the search range. With 5 elements, 1 gives delta
            ' {1,0,5} and a first probe at 3, -1 gives {0,0,4} and a first probe at 2, and 0
            ' leaves {0,0,5}.
            delta(2 - (nearestDirection + 1)) += nearestDirection
            ' The loop stops when the probe position repeats, meaning the range no longer
            ' shrinks.
            Do
                prevPosition = position
                position = (delta(0) + delta(2)) \ 2
                compareValue = CType(array.GetValue(position), IComparable).CompareTo(value)
                ' Accepts an exact match. It also accepts an element on the requested side
                ' whose neighbour toward the other side lies beyond the value: with direction
                ' 1 that is the smallest element greater than the value.
                If compareValue = 0 Or (compareValue = nearestDirection And CType(array.GetValue(position - nearestDirection), IComparable).CompareTo(value) = -nearestDirection) Then
                    Return position
                End If
                ' If the value is less than the mid element,
                '   mark the current upper bound, and set the
                '   current position to the mid element.
                ' If the value is greater than the mid element,
                '   mark the current lower bound, and set the
                '   current position to the mid element.
                delta(compareValue + 1) = position
                ' Loop while the value is unequal and the last position is unequal.
            Loop Until position = prevPosition
        End If

        ' The value is not in the array.

        ' Check the bound on the side of the nearest direction.
        ' If it matches or lies in that direction, return it;
        '   otherwise return -1.
        position = bounds(2 - (nearestDirection + 1))
        ' Fallback: direction 1 checks element 0, so a value below every element returns 0.
        ' Direction -1 checks the last element. Direction 0 checks element 0.
        elementValue = array.GetValue(position)
        compareValue = CType(elementValue, IComparable).CompareTo(value)
        ' Anything other than an exact match or an element on the requested side gives -1.
        If compareValue = 0 OrElse compareValue = nearestDirection Then
            Return position
        End If
        Return -1
    End Function


    Public Shared Sub CopyDataSet(ByVal src As DataSet, ByRef trg As DataSet)
        Dim dt As DataTable

        ' The target is cleared first, so source rows replace its data instead of being added
        ' to it. Each source table needs a table of the same name in trg.
        trg.Clear()

        For Each dt In src.Tables
            CopyDataTable(dt, trg.Tables(dt.TableName))
        Next dt
        ' ImportRow keeps the source RowState; accepting here leaves the target with no
        ' pending changes.
        trg.AcceptChanges()
    End Sub
    Public Shared Sub CopyDataTable(ByVal src As DataTable, ByRef trg As DataTable)
        Dim row As DataRow

        trg.Clear()

        For Each row In src.Rows
            trg.ImportRow(row)
        Next

        trg.AcceptChanges()
    End Sub

    Public Shared Sub TranslateDataTable(ByRef dt As DataTable)
        Try
            ' A failed lookup keeps the old value and does not stop the remaining columns.
            dt.DisplayExpression = LocalLRS.GetStr(dt.TableName)
        Catch
        End Try
        Dim dc As DataColumn
        For Each dc In dt.Columns
            Try
                dc.Caption = LocalLRS.GetStr(dc.ColumnName)
            Catch
            End Try
        Next dc
    End Sub
    Public Shared Sub TranslateDataSet(ByRef ds As DataSet)
        Dim dt As DataTable
        For Each dt In ds.Tables
            TranslateDataTable(dt)
        Next dt
    End Sub
End Class
