Imports System.Data

Namespace DB

Public Class DBCollection
    Implements ICountable

    ''' <summary>
    ''' Command that returns the rows to enumerate; nothing runs until GetEnumerator is called, and
    ''' then it runs again on every call.
    ''' </summary>
    Protected cmd As IDbCommand
    ''' <summary>
    ''' Command that must return a single numeric scalar, read by Count.
    ''' </summary>
    Protected cmdCnt As IDbCommand

    Friend Sub New(ByVal command As IDbCommand, ByVal commandCount As IDbCommand)
        cmd = command
        cmdCnt = commandCount
    End Sub

    ''' <summary>
    ''' The enumerator's constructor opens the connection and executes the reader at once, so each
    ''' For Each starts a new query here rather than at the first MoveNext.
    ''' </summary>
    Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return New DBEnumerator(cmd)
    End Function

    ''' <summary>
    ''' Count runs its own query every time it is read. The connection is closed in Finally, so
    ''' after Count it is closed even if it was already open beforehand or the query threw.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            If cmdCnt.Connection.State = ConnectionState.Closed Then
                cmdCnt.Connection.Open()
            End If
            Dim c As Integer
            Try
                c = CInt(cmdCnt.ExecuteScalar)
            Finally
                cmdCnt.Connection.Close()
            End Try
            Return c
        End Get
    End Property

    ''' <summary>
    ''' Current is the live reader itself, so every item seen in a loop is the same object
    ''' positioned at the current row; values must be read before the next MoveNext.
    ''' </summary>
    Public Class DBEnumerator
        Implements IEnumerator
        Implements IDisposable

        Protected cmd As IDbCommand
        Protected idr As IDataReader

        Friend Sub New(ByVal command As IDbCommand)
            cmd = command
            ' Reset doubles as the start-up step, so building an enumerator already executes the
            ' query.
            Reset()
        End Sub

        Public Overridable ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return idr
            End Get
        End Property

        Public Overridable Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' A Nothing reader counts as an empty result; otherwise Read both advances and reports
            ' whether a row exists.
            If idr Is Nothing Then Return False Else Return idr.Read()
        End Function

        ''' <summary>
        ''' Restarting does not rewind: the old reader is disposed and the command is executed
        ''' again, so the rows may differ from the first pass.
        ''' </summary>
        Public Overridable Sub Reset() Implements System.Collections.IEnumerator.Reset
            If Not idr Is Nothing Then
                idr.Dispose()
                idr = Nothing
            End If
            If cmd.Connection.State = ConnectionState.Closed Then
                cmd.Connection.Open()
            End If
            Try
                idr = cmd.ExecuteReader(CommandBehavior.SingleResult)
            Catch
                cmd.Connection.Close()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' For Each calls this at loop end, so the connection is closed whenever enumeration
        ''' finishes or is abandoned.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Not idr Is Nothing Then
                idr.Dispose()
            End If
            idr = Nothing
            cmd.Connection.Close()
        End Sub
    End Class

End Class

''' <summary>
''' Same pair of commands, but enumeration yields one plain value per row instead of the reader.
''' </summary>
Public Class DBColumnCollection
    Inherits DBCollection

    Friend Sub New(ByVal command As IDbCommand, ByVal commandCount As IDbCommand)
        MyBase.New(command, commandCount)
    End Sub

    Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
        Return New DBColumnEnumerator(cmd)
    End Function

    Public Class DBColumnEnumerator
        Inherits DBCollection.DBEnumerator

        Friend Sub New(ByVal command As IDbCommand)
            MyBase.New(command)
        End Sub

        Public Overrides ReadOnly Property Current() As Object
            Get
                ' Column 0 of the current row; with a query like "select id_prop from properties",
                ' each loop item is one id_prop value.
                Return CType(idr, IDataRecord).Item(0)
            End Get
        End Property
    End Class

End Class

End Namespace
