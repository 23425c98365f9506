' Manages one database file on a LocalDB instance. The constructor derives a database name and two
' connection strings from the file path. TestConnection makes sure the instance exists and that
' the name is attached to this exact file. The query methods then read documents, categories and
' invalid entries through the catalog connection. Attach, detach and existence checks run on a
' connection that names no catalog, while each query opens and closes its own connection.
Imports System.Data.SqlClient

Namespace DB.Executive
    Public Class LocalDb
        ''' <summary>
        ''' Names DbName as Initial Catalog, so it only works once the database is attached under
        ''' that name.
        ''' </summary>
        Dim ConnectionString As String
        ''' <summary>
        ''' Names no catalog; TestConnection uses it for attach, detach and lookups in master.
        ''' </summary>
        Dim MasterConnectionString As String

        Dim DbPath As String
        Dim DbName As String


        Public Sub New(filepath As String)
            DbPath = filepath
            ' The argument has already lost its directory, so it holds no backslash and
            ' GetNormalizedNameFromPath returns it unchanged, dots included.
            DbName = LocalDbSupport.GetNormalizedNameFromPath(IO.Path.GetFileNameWithoutExtension(filepath))
            ConnectionString = LocalDbSupport.GetLocalDbConnStr(DbName)
            MasterConnectionString = LocalDbSupport.GetLocalDbMasterConnStr()

        End Sub

        ''' <summary>
        ''' Any error from sp_attach_db, for instance when the name is already in use, is swallowed.
        ''' The following use statement then throws only if no database of that name exists, which
        ''' is how a failed attach surfaces.
        ''' </summary>
        Private Sub AttachDatabase(con As SqlConnection)
            Try

                Dim request As String = "sp_attach_db"

                Dim command As New SqlCommand(request, con)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.AddWithValue("@dbname", DbName)
                command.Parameters.AddWithValue("@filename1", DbPath)
                command.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            SwitchToDb(con)

        End Sub

        ''' <summary>
        ''' Either returns True or rethrows, so callers can ignore the result.
        ''' </summary>
        Private Function DetachDatabase(con As SqlConnection, dbName As String) As Boolean
            Try
                Dim request As String = "sp_detach_db"
                Dim command As New SqlCommand(request, con)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.AddWithValue("@dbname", dbName)
                ' Skips the statistics update that sp_detach_db would otherwise run before
                ' detaching.
                command.Parameters.AddWithValue("@skipchecks", "true")
                command.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Sub SwitchToDb(connection As SqlConnection)
            ' Doubling each closing bracket keeps the name a single bracketed identifier, e.g. a]b
            ' becomes [a]]b].
            Dim request As String = $"use [{DbName.Replace("]", "]]")}];"
            Dim command As New SqlCommand(request, connection)
            command.ExecuteNonQuery()
        End Sub

        Private Function DbExists(connection As SqlConnection) As Boolean
            Dim request As String = "select count(*) FROM master.sys.databases WHERE name = @name"
            Dim command As New SqlCommand(request, connection)
            command.Parameters.AddWithValue("@name", DbName)

            ' ExecuteScalar returns an Object that is converted implicitly to Integer.
            Dim result As Integer = command.ExecuteScalar()

            ' Database names are unique in sys.databases, so the count is 0 or 1.
            Return (result = 1)

        End Function

        Public Sub TestConnection()
            ' The instance name is derived from the highest installed LocalDB version, and the
            ' instance is created on first use.
            If Not LocalDbSupport.NamedInstanceSTExists() Then
                LocalDbSupport.CreateNamedInstanceST()
            End If

            Using connection As New SqlConnection(MasterConnectionString)
                connection.Open()

                Try
                    If DbExists(connection) Then
                        Dim attachedDbPath As String = GetAttachedDBPath(connection, DbName)
                        ' The compare ignores case, so C:\A.mdf and c:\a.mdf count as the same
                        ' file and no reattach happens.
                        If String.Compare(attachedDbPath.ToLower, DbPath.ToLower) <> 0 Then
                            DetachDatabase(connection, DbName)
                            AttachDatabase(connection)
                        End If
                    Else
                        ' Not yet attached under this name, so attach it from DbPath.
                        AttachDatabase(connection)
                    End If
                Catch ex As Exception
                    ' Any failure in the checks ends in a detach and reattach. An error from the
                    ' detach or from the reattach's use statement leaves this method.
                    DetachDatabase(connection, DbName)
                    AttachDatabase(connection)
                End Try

            End Using

        End Sub

        ''' <summary>
        ''' Returns Nothing when no database has this name, because ExecuteScalar yields Nothing for
        ''' an empty result. A ToLower call on that in TestConnection then lands in its Catch.
        ''' </summary>
        Private Function GetAttachedDBPath(con As SqlConnection, dbName As String) As String
            Dim request As String = <![CDATA[
select mf.physical_name
from sys.master_files mf,
	sys.databases dbs
where mf.database_id = dbs.database_id 
  and dbs.name = @name
	and mf.type = 0
]]>.Value

            Dim cmd As New SqlCommand(request, con)
            cmd.Parameters.AddWithValue("@name", dbName)
            Dim physical_name As String = cmd.ExecuteScalar()

            Return physical_name
        End Function

        Public Function GetDocumentCount() As Integer
            Dim docCount As Integer = 0
            ' Uses the catalog connection, so the database must be attached under DbName, as
            ' TestConnection arranges.
            Using connection As New SqlConnection(ConnectionString)
                connection.Open()

                Dim request As String = "select count(*) from documents;"
                Dim command As New SqlCommand(request, connection)
                docCount = command.ExecuteScalar()
            End Using


            Return docCount
        End Function

        Public Function GetSimplifiedDocuments() As DataTable
            Dim ResultTable As New DataTable

            Using connection As New SqlConnection(ConnectionString)
                connection.Open()

                ' Because the join is inner, documents whose id_cat has no category row are left
                ' out.
                Dim request As String = "select doc.aguid as guid, doc.version as version, doc.sourcefilepath as sourcefilepath, cat.aguid as guidCategory from documents doc join categories cat on (doc.id_cat = cat.id_cat) order by doc.aguid;"
                Dim command As New SqlCommand(request, connection)
                ' Zero removes the command time limit.
                command.CommandTimeout = 0

                Using dataReader As IDataReader = command.ExecuteReader
                    ResultTable = GetDataTableFromDataReader(dataReader)
                End Using

            End Using

            Return ResultTable
        End Function

        Public Function GetInvalidParts() As List(Of String)
            Dim InvalidParts As New List(Of String)
            Using connection As New SqlConnection(ConnectionString)
                connection.Open()

                Dim request As String = "select aguid from invalid order by aguid"
                Dim command As New SqlCommand(request, connection)
                command.CommandTimeout = 0

                Using dataReader As IDataReader = command.ExecuteReader
                    While dataReader.Read
                        ' Expects aguid to be non-null text, since GetString cannot return a NULL.
                        Dim newaguid As String = dataReader.GetString(0)
                        InvalidParts.Add(newaguid)
                    End While
                End Using
            End Using

            Return InvalidParts
        End Function

        ''' <summary>
        ''' Rebuilds the reader's schema as DataTable columns, then copies each row value by column
        ''' index until the reader is exhausted. The reader is consumed, and closing it stays with
        ''' the caller.
        ''' </summary>
        Public Function GetDataTableFromDataReader(dataReader As IDataReader) As DataTable
            Dim schemaTable As DataTable = dataReader.GetSchemaTable()

            Dim dataTable As New DataTable

            For Each row As DataRow In schemaTable.Rows
                Dim column As DataColumn = New DataColumn
                column.ColumnName = row("ColumnName").ToString()
                ' The schema row holds a .NET type name such as System.String, which Type.GetType
                ' resolves.
                column.DataType = Type.GetType(row("DataType").ToString())
                column.ReadOnly = CBool(row("IsReadOnly"))
                column.AutoIncrement = CBool(row("IsAutoIncrement"))
                ' A Unique flag adds a constraint, so a duplicate value would make Rows.Add throw.
                column.Unique = CBool(row("IsUnique"))
                dataTable.Columns.Add(column)
            Next

            While dataReader.Read
                Dim aRow As DataRow = dataTable.NewRow()
                For i As Integer = 0 To dataTable.Columns.Count - 1
                    aRow(i) = dataReader(i)
                Next
                dataTable.Rows.Add(aRow)
            End While

            Return dataTable
        End Function

        Public Function GetCategories() As DataTable
            Dim dataTable As New DataTable
            Using connection As New SqlConnection(ConnectionString)
                connection.Open()
                ' The language is an Integer formatted straight into the query text rather than
                ' passed as a parameter.
                Dim lang As Integer = CType(LocalLRS.Lang, Integer)
                Dim request As String = String.Format(<![CDATA[
select cat.aguid as aguid, cat.version as version, doc.sourcefilepath as sourcefilepath, lc.branch as branch, lc.specification, count
from categories cat 
	join (select id_cat, sourcefilepath, count(*) as count from documents group by id_cat, sourcefilepath) doc on cat.id_cat = doc.id_cat
	join lngcat lc on cat.id_cat = lc.id_cat
where lc.id_lang = {0}]]>.Value, lang)

                Dim command As New SqlCommand(request, connection)
                command.CommandTimeout = 0

                Using dataReader As IDataReader = command.ExecuteReader
                    dataTable = GetDataTableFromDataReader(dataReader)
                End Using

            End Using

            Return dataTable

        End Function
    End Class
End Namespace
