' Puts an OracleCommand from System.Data.OracleClient behind IDbCommand. Text, timeout,
' transaction and parameters live in this class's fields. Each Execute method first checks that
' the connection is open, creates the inner OracleCommand on first use, and copies the fields onto
' it through SyncOracleCommand before running it. Dispose disposes the inner command and also
' closes the connection, so this command acts as owner of the connection it holds.
Imports System.Data
Imports System.Data.OracleClient
Namespace DB.Executive

    ''' <summary>
    ''' IDbCommand over OracleCommand that runs three ALTER SESSION statements each time an open
    ''' Connection is assigned. Only CommandType.Text is supported, and Cancel and Prepare throw.
    ''' </summary>
    Public Class ORASmapCommand
        Implements IDbCommand

        Private m_commandText As String
        Private m_connection As OracleConnection
        Private m_commandTimneout As Integer
        Private m_txn As OracleTransaction
        Private m_updatedRowSource As UpdateRowSource = UpdateRowSource.None
        ''' <summary>
        ''' Holds the caller's parameters. The inner command receives clones at every execute and
        ''' never these objects, so the same OracleParameter can be reused across executions.
        ''' </summary>
        Private m_parameters As OracleParameterCollection = New OracleParameterCollection()
        ''' <summary>
        ''' Created by the first Execute call and reused afterwards, which is why SyncOracleCommand
        ''' refreshes its Connection each time.
        ''' </summary>
        Private m_oracleCommand As OracleCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            m_commandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            m_commandText = cmdText
            ' Stores the connection directly in the field and bypasses the Connection setter, so
            ' no session statements run for a connection passed here.
            m_connection = connection
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection, ByVal txn As OracleTransaction)
            m_commandText = cmdText
            m_connection = connection
            m_txn = txn
        End Sub

#Region "IDbCommand Members"

        Public Property CommandText() As String Implements IDbCommand.CommandText
            Get
                Return m_commandText
            End Get
            Set(ByVal value As String)
                m_commandText = value
            End Set
        End Property

        Public Property CommandTimeout() As Integer Implements IDbCommand.CommandTimeout
            Get
                Return m_commandTimneout
            End Get
            Set(ByVal value As Integer)
                m_commandTimneout = value
            End Set
        End Property

        Public Property CommandType() As CommandType Implements IDbCommand.CommandType
            Get
                Return CommandType.Text
            End Get
            Set(ByVal value As CommandType)
                If value <> CommandType.Text Then Throw New NotSupportedException()
            End Set
        End Property

        Public Property Connection() As IDbConnection Implements IDbCommand.Connection
            Get
                Return Me.m_connection
            End Get
            Set(ByVal value As IDbConnection)
                ' Switching to a different connection drops the transaction, which belongs to the
                ' old one. Reassigning the same object keeps the transaction but still reruns the
                ' session statements when it is open.
                If Not (Me.m_connection Is value) Then
                    Me.Transaction = Nothing
                End If
                ' CType throws InvalidCastException for a non-Oracle connection. Nothing passes
                ' the cast and detaches the command. The session is set up only on a connection
                ' that is already open, so a closed one is kept without the ALTERs.
                Me.m_connection = CType(value, OracleConnection)
                If Me.m_connection Is Nothing OrElse Me.m_connection.State <> ConnectionState.Open Then Return

                ' The caller's text is saved and put back because the session statements run
                ' through ExecuteNonQuery, which executes whatever m_commandText holds.
                Dim previousText As String = m_commandText
                'Must be set when we connect to oracle!!!'
                m_commandText = "alter session set optimizer_dynamic_sampling=0"
                ExecuteNonQuery()

                ' Together with nls_sort=binary_ci this makes string comparisons in the session
                ' case-insensitive, so WHERE name = 'abc' also matches 'ABC'.
                m_commandText = "alter session set nls_comp=linguistic"
                ExecuteNonQuery()
                m_commandText = "alter session set nls_sort=binary_ci"
                ExecuteNonQuery()
                m_commandText = previousText
            End Set
        End Property

        ''' <summary>
        ''' Protected, so outside code reaches the collection only through an IDbCommand reference.
        ''' </summary>
        Protected ReadOnly Property Parameters() As IDataParameterCollection Implements IDbCommand.Parameters
            Get
                Return Me.m_parameters
            End Get
        End Property

        Public Property Transaction() As IDbTransaction Implements IDbCommand.Transaction
            Get
                Return Me.m_txn
            End Get
            Set(ByVal value As IDbTransaction)
                ' DirectCast throws InvalidCastException for a non-Oracle transaction. Nothing
                ' passes the cast and clears the transaction.
                Me.m_txn = DirectCast(value, OracleTransaction)
            End Set
        End Property

        Public Property UpdatedRowSource() As UpdateRowSource Implements IDbCommand.UpdatedRowSource
            Get
                Return Me.m_updatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                Me.m_updatedRowSource = value
            End Set
        End Property

        Public Sub Cancel() Implements IDbCommand.Cancel
            Throw New NotSupportedException()
        End Sub

        Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
            Return New OracleParameter()
        End Function

        Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
            ' A missing or closed connection raises InvalidOperationException before the inner
            ' command is touched, and all four execute methods repeat this check.
            If Me.m_connection Is Nothing OrElse Not (Me.m_connection.State = ConnectionState.Open) Then Throw New InvalidOperationException("Connection must valid and open")
            If m_oracleCommand Is Nothing Then
                m_oracleCommand = New OracleCommand() With {
                    .Connection = m_connection
                }
            End If
            m_oracleCommand.CommandText = m_commandText
            ' Runs after the text is set and before execution. It replaces the connection,
            ' transaction, timeout and parameters, so property changes made since the last call
            ' take effect.
            SyncOracleCommand()
            Return m_oracleCommand.ExecuteNonQuery()
        End Function

        ''' <summary>
        ''' The reader comes straight from the inner OracleCommand. Dispose closes the connection,
        ''' so finish reading before disposing this command.
        ''' </summary>
        Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
            If Me.m_connection Is Nothing OrElse Not (Me.m_connection.State = ConnectionState.Open) Then Throw New InvalidOperationException("Connection must valid and open")
            If m_oracleCommand Is Nothing Then
                m_oracleCommand = New OracleCommand() With {
                    .Connection = m_connection
                }
            End If
            m_oracleCommand.CommandText = m_commandText
            SyncOracleCommand()
            Return m_oracleCommand.ExecuteReader()
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
            If Me.m_connection Is Nothing OrElse Not (Me.m_connection.State = ConnectionState.Open) Then Throw New InvalidOperationException("Connection must valid and open")
            If m_oracleCommand Is Nothing Then
                m_oracleCommand = New OracleCommand() With {
                    .Connection = m_connection
                }
            End If
            m_oracleCommand.CommandText = m_commandText
            SyncOracleCommand()
            Return m_oracleCommand.ExecuteReader(behavior)
        End Function

        Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
            If Me.m_connection Is Nothing OrElse Not (Me.m_connection.State = ConnectionState.Open) Then Throw New InvalidOperationException("Connection must valid and open")
            If m_oracleCommand Is Nothing Then
                m_oracleCommand = New OracleCommand() With {
                    .Connection = m_connection
                }
            End If
            m_oracleCommand.CommandText = m_commandText
            SyncOracleCommand()
            Return m_oracleCommand.ExecuteScalar()
        End Function

        Private Sub SyncOracleCommand()
            m_oracleCommand.Connection = m_connection
            m_oracleCommand.Transaction = m_txn
            m_oracleCommand.CommandTimeout = m_commandTimneout
            ' Clearing first keeps parameters from piling up over repeated executes: two calls
            ' with one parameter each still leave one on the inner command.
            m_oracleCommand.Parameters.Clear()
            For Each p As OracleParameter In m_parameters
                ' A parameter object can belong to only one collection at a time, so copies are
                ' added and m_parameters keeps its own.
                m_oracleCommand.Parameters.Add(CType(CType(p, ICloneable).Clone(), OracleParameter))
            Next
        End Sub

        Public Sub Prepare() Implements IDbCommand.Prepare
            Throw New NotSupportedException()
        End Sub

#End Region

#Region "IDisposable Members"

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private disposed As Boolean = False
        ''' <summary>
        ''' The disposed flag turns repeated Dispose calls into no-ops.
        ''' </summary>
        Private Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    If (Not m_oracleCommand Is Nothing) Then
                        m_oracleCommand.Dispose()
                        m_oracleCommand = Nothing
                    End If
                    If (Not m_connection Is Nothing) Then
                        ' This closes the connection even if the caller opened it and still holds
                        ' it. Setting Connection to Nothing beforehand detaches it, so Dispose
                        ' leaves it open.
                        m_connection.Close()
                        m_connection = Nothing
                    End If
                End If
                ' VB names are case-insensitive, so Disposed here is the disposed field.
                Disposed = True
            End If
        End Sub

#End Region

    End Class
End Namespace
