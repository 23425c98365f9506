' Creates, lists and drops the program's MySQL schemas and Access database files, and builds the
' identifier database on each, carrying data over from an older identifier database when one is
' found. Both classes inherit _connBase and override Connect, which fills the shared myadapt,
' mycmd and myconn fields that most methods then use. Those methods connect, run statements
' through mycmd and call Final before returning, so calls on one instance must not overlap. The
' MySQL side detects older identifier schemas by name, and the Access side by file name, and
' converts only the highest version found.
Imports AlleVia.SMAP.Base.DB.Executive

Namespace DB.Executive

#Region "MySQL DATABASE CREATOR"
	''' <summary>
	''' This class handles MySQL project schemas named xsmp95_&lt;name&gt; and the identifier schema
	''' xCP_localGUIDdb95, always through the login the settings hold.
	''' </summary>
	<CLSCompliant(False)> Public Class MySQLDBCreator : Inherits _connBase
#Region "Connect / Disconnect"
		''' <summary>
		''' Builds the connection string from the four arguments and opens it; timeout is not used.
		''' Each call replaces all three shared fields, which is why methods that reconnect, such as
		''' CreateGuiddb, call Final before the second Connect.
		''' </summary>
		Protected Overrides Sub Connect(ByVal server As String, ByVal dbname As String, ByVal user As String, ByVal pwd As String, Optional ByVal timeout As Integer = 0)
			myadapt = New Global.MySql.Data.MySqlClient.MySqlDataAdapter
			mycmd = New Global.MySql.Data.MySqlClient.MySqlCommand
			Dim Myconnstring As String = "database=" & dbname & ";data source=" & server & ";user id=" & user & ";password=" & pwd & ";SslMode=None"
			myconn = New Global.MySql.Data.MySqlClient.MySqlConnection(Myconnstring)
			myconn.Open()
			mycmd.Connection = myconn
		End Sub
		Protected Overrides Sub ConnectORA(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal dbName As String, ByVal passw As String)
		End Sub
		''' <summary>
		''' isLocalServer and timeout are not used; the login always comes from Settings.
		''' </summary>
		Protected Overrides Sub ConnectSMAP(ByVal server As String, ByVal dbname As String, ByVal isLocalServer As Boolean, Optional ByVal timeout As Integer = 0)
			Connect(server, dbname, Settings.DBServerUser, Settings.DBServerPwd)
		End Sub
#End Region

#Region "GuidDB"
		''' <summary>
		''' Returns False at the first failing stage: connecting, creating the schema, or running
		''' the table script. The schema stays in place if a later stage fails.
		''' </summary>
		Public Function CreateGuiddb(ByVal server As String, ByRef errs As String) As Boolean
			Try
				' The target schema does not exist yet, so the first connection goes to the
				' server's mysql schema.
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				Final()
				errs = e.Message
				Return False
			End Try

			' Fails when the schema already exists, and the method then returns False with the
			' server's message in errs.
			mycmd.CommandText = "create database xCP_localGUIDdb95"
			Try
				mycmd.ExecuteNonQuery()
			Catch e As Exception
				Final()
				errs = e.Message
				Return False
			End Try
			Final()
			Try
				Connect(server, "xCP_localGUIDdb95", Settings.DBServerUser, Settings.DBServerPwd)

				' The script file is looked up in the folder of the executing assembly.
				If Not Createtables(IO.Directory.GetParent(Reflection.Assembly.GetExecutingAssembly.Location).FullName, "mysqlGUID95.script") Then
					Final()
					Return False
				End If
			Catch e As Exception
				Final()
				errs = e.Message
				Return False
			End Try

			Dim ds As New DataSet
			ds.ReadXml(FileServer.BuildPath(IO.Directory.GetParent(Reflection.Assembly.GetExecutingAssembly.Location).FullName, "guiddefmy.xml"))

			' Both tables are written through mycmd while the connection to the new schema is
			' still open; Final runs only after the second one.
			Datapumper.Pumpdata(ds.Tables("lngprop"), "lngprop", mycmd, DBType.MySQL, 0)
			Datapumper.Pumpdata(ds.Tables("property"), "property", mycmd, DBType.MySQL, 0)
			Final()
			Return True
		End Function

		Public Function GuidDBExists(ByVal server As String) As Boolean
			Return DBExists(server, "xCP_localGUIDdb95")
		End Function

		''' <summary>
		''' Any failure, including a failed connection, returns False, so an unreachable server
		''' cannot be told apart from a missing schema.
		''' </summary>
		Public Function DBExists(ByVal server As String, ByVal dbName As String) As Boolean
			Try
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				Final()
				Return False
			End Try
			Try
				mycmd.CommandText = "select count(*) from information_schema.SCHEMATA where SCHEMA_NAME = @SCHEMA_NAME"
				mycmd.Parameters.Add(New Global.MySql.Data.MySqlClient.MySqlParameter("SCHEMA_NAME", String.Format("{0}", dbName)))
				' The scalar is the number of matching schemas: 0 gives False and 1 gives True.
				' The Finally block still calls Final after this Return.
				Return CBool(mycmd.ExecuteScalar)
			Catch e As Exception
			Finally
				Final()
			End Try
			Return False
		End Function

		''' <summary>
		''' Reads characters 16 to 20 of each matching schema name as the version. For
		''' xCP_localGUIDdb95 the first 15 characters are the prefix, so "95" is read. A name whose
		''' tail is not a number throws, and the list keeps what was read before it.
		''' </summary>
		Private Function GetServerGuidVersions(ByVal server As String) As List(Of Integer)
			Dim versions As New List(Of Integer)
			Try
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				Final()
				Return versions
			End Try
			Try
				'guess Guid db version from schema name
				mycmd.CommandText = "select substring(schema_name, 16, 5) from information_schema.SCHEMATA where schema_name like 'xcp_loca%'"
				Dim reader As IDataReader = mycmd.ExecuteReader()
				While reader.Read()
					versions.Add(CType(reader.GetValue(0), Integer))
				End While
			Catch e As Exception
			Finally
				Final()
			End Try
			Return versions
		End Function

		''' <summary>
		''' The current version is removed first, so only older identifier schemas trigger a
		''' conversion. The upgrade message appears only when the conversion reports success.
		''' </summary>
		Public Sub FillGuidFromOld(ByVal server As String)
			Dim versions As List(Of Integer) = GetServerGuidVersions(server)
			versions.Remove(BaseDBInfo.GetGuidDbVersionFromName("xCP_localGUIDdb95"))
			If versions.Count > 0 Then
				If FillGuidFromOld(server, versions) Then
					Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbUpgrade"), MessageBoxIcon.Information)
				End If
			End If
		End Sub

		''' <summary>
		''' Opens its own two connections and does not use the shared fields, so it can be Shared.
		''' ver must not be empty: with Count 0, Item(-1) throws before the Try.
		''' </summary>
		Public Shared Function FillGuidFromOld(ByVal server As String, ByVal ver As List(Of Integer)) As Boolean
			ver.Sort()
			' After the ascending sort the last item is the highest version; for {80, 90, 85} the
			' source is version 90.
			Dim version As Integer = ver.Item(ver.Count - 1)
			Dim OldGuidDb As String = BaseDBInfo.GetGuidDbName(version, DBType.MySQL)
			Dim Myconnstring As String = "database=" & OldGuidDb & ";data source=" & server & ";user id=" & Settings.DBServerUser & ";password=" & Settings.DBServerPwd & ";SslMode=None"
			Dim conOldGuiddb As New Global.MySql.Data.MySqlClient.MySqlConnection(Myconnstring)
			Myconnstring = "database=xCP_localGUIDdb95;data source=" & server & ";user id=" & Settings.DBServerUser & ";password=" & Settings.DBServerPwd & ";SslMode=None"
			Dim cnGuidDb95 As New Global.MySql.Data.MySqlClient.MySqlConnection(Myconnstring)

			Try
				conOldGuiddb.Open()
				cnGuidDb95.Open()
				guiddbtransform.ConvertTo90(conOldGuiddb, cnGuidDb95, DBType.MySQL, version)
				' Only a 90 source is copied over by the second step; an older one was converted
				' straight into xCP_localGUIDdb95 by the first. The Finally block disposes both
				' connections.
				If version <> 90 OrElse guiddbtransform.ConvertTo95(conOldGuiddb, cnGuidDb95, DBType.MySQL, 90) Then Return True
				' Reached only for a version-90 source whose second conversion step returned
				' False.
				Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbCovertFailed"), MessageBoxIcon.Exclamation)
			Catch e As Exception
				Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbCovertFailed") & vbNewLine & "[" & e.Message & "]", MessageBoxIcon.Exclamation)
			Finally
				If Not conOldGuiddb Is Nothing Then
					conOldGuiddb.Dispose()
				End If
				If Not cnGuidDb95 Is Nothing Then
					cnGuidDb95.Dispose()
				End If
			End Try
			Return False
		End Function
#End Region

#Region "CREATE DB"
		''' <summary>
		''' name gets the xsmp95_ prefix, and backticks are doubled so the name stays inside the
		''' quoted identifier: a`b becomes `xsmp95_a``b`.
		''' </summary>
		Public Function CreateDB(ByVal server As String, ByVal name As String, ByRef errs As String) As Boolean
			Try
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				Final()
				errs = e.Message
				Return False
			End Try

			mycmd.CommandText = "create database `xsmp95_" & name.Replace("`", "``") & "`"
			Try
				mycmd.ExecuteNonQuery()
			Catch e As Exception
				errs = e.Message
				Return False
			Finally
				' Runs on the early Return above as well, so the connection is finalized on both
				' paths.
				Final()
			End Try
			' Registers the new schema with the same fixed account name that Createprofil inserts,
			' then makes it the active database before its tables are created.
			Administrative.DBInfo.SetNewDBInfo(server, "xsmp95_" & name, DBType.MySQL, "appuser123", "<password>", "", "", "", True, True)
			Try
				Administrative.UseNewEMPTYDBInfo()
			Catch e As DBLanguageNotSupported
			End Try
			' Tables are created through the newly active database info, not through mycmd. The
			' method returns True here without checking this step.
			mysql.createtables(IO.Directory.GetParent(Reflection.Assembly.GetExecutingAssembly.Location).FullName)
			Return True
		End Function

		''' <summary>
		''' Unlike CreateDB, name is the full schema name, with no prefix added.
		''' </summary>
		Public Function DropDB(ByVal server As String, ByVal name As String, ByRef errs As String) As Boolean
			Try
				Connect(server, name, Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				errs = e.Message
				Final()
				Return False
			End Try
			' Reads the associated file name from the schema itself, so this must happen before
			' the drop.
			Dim ugs As String = Datapumper.Getugsdbname(mycmd)
			Final()
			Try
				' Comparing with "" skips both an empty string and Nothing. File deletion errors
				' are ignored, and the drop still proceeds.
				If ugs > "" Then
					FileServer.DeleteFile(ugs, True)
					' Cuts the last four characters and appends the flag extension, so data.abc
					' becomes data.st5flg.
					FileServer.DeleteFile(ugs.Remove(ugs.Length - 4) & ".st5flg", True)
				End If
			Catch e As Exception
			End Try
			Try
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				errs = e.Message
				Final()
				Return False
			End Try
			mycmd.CommandText = "drop database `" & name.Replace("`", "``") & "`"
			Try
				mycmd.ExecuteNonQuery()
			Catch e As Exception
				errs = e.Message
				Return False
			Finally
				Final()
			End Try
			Return True
		End Function
#End Region

#Region "create function"
		''' <summary>
		''' dt is set only on success and keeps its previous value on every error return.
		''' </summary>
		Public Function GetDBList(ByVal server As String, ByRef dt As DataTable) As Defaultdbcreatorerr
			Try
				Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
			Catch e As Exception
				Final()
				Try
					' Fallback: if the settings login fails, the default account is tried and used
					' to insert the account row. The method then connects again with the settings
					' login, and any failure in this chain returns cannotconnect.
					Connect(server, "mysql", "appuser", "<default-password>")
					' Final must come first because Createprofil calls Connect on the same shared
					' fields.
					Final()
					Createprofil(server, "appuser", "<default-password>")
					Connect(server, "mysql", Settings.DBServerUser, Settings.DBServerPwd)
				Catch ex As Exception
					Final()
					Return Defaultdbcreatorerr.cannotconnect
				End Try
			End Try
			Try
				mycmd.CommandText = "show variables like 'version'"
				Dim dataread As IDataReader = mycmd.ExecuteReader
				dataread.Read()
				' The statement returns a name and a value column, and column 1 holds the version
				' text.
				Dim server_version As String = dataread.GetString(1)
				dataread.Close()
				' Accepts 4.0, 4.1, any 5.x, or text containing MariaDB. "8.0.33" returns
				' UnsupportedServer, while "10.6.12-MariaDB" passes through the Contains test.
				If Not (server_version.StartsWith("4.0") Or server_version.StartsWith("4.1") Or server_version.StartsWith("5") Or server_version.Contains("MariaDB")) Then
					Final()
					Return Defaultdbcreatorerr.UnsupportedServer
				End If
			Catch ex As Exception
				Final()
				Return Defaultdbcreatorerr.cannotconnect
			End Try
			Dim ds As New DataSet
			Dim strSQL As String = "show databases"
			mycmd.CommandText = strSQL
			myadapt.SelectCommand = mycmd
			Try
				myadapt.Fill(ds)
			Catch e As Exception
				Return Defaultdbcreatorerr.cannotgetlist
			Finally
				Final()
			End Try
			' show databases returns one table, so the first table of the filled DataSet is handed
			' back.
			dt = ds.Tables(0)
			Return Defaultdbcreatorerr.noerror
		End Function

		''' <summary>
		''' Connects with the given login but inserts an account row with fixed values. It tries
		''' four column layouts of the user table in turn, each only if the previous insert failed.
		''' The result is noerror whenever the connection opened, even if every insert failed.
		''' </summary>
		Public Function Createprofil(ByVal servername As String, ByVal username As String, ByVal passw As String) As Defaultdbcreatorerr
			Dim str As String
			Try
				Connect(servername, "mysql", username, passw)
			Catch e As Exception
				Final()
				Return Defaultdbcreatorerr.cannotconnect
			End Try
			str = "insert into user (host, user, password, select_priv, insert_priv,update_priv, delete_priv, create_priv, drop_priv, reload_priv, shutdown_priv,	process_priv, file_priv, grant_priv, references_priv, index_priv, alter_priv) "
			str &= " values ('%', '{0}', password('{1}'), 'y', 'y','y', 'y', 'y', 'y', 'y', 'y','y', 'y', 'y', 'y', 'y', 'y')"
			str = String.Format(str, "appuser123", "<password>")
			If Not Execquery(str) Then
				' Same row with host 'localhost' instead of any host.
				str = "insert into user (host, user, password, select_priv, insert_priv,update_priv, delete_priv, create_priv, drop_priv, reload_priv, shutdown_priv,	process_priv, file_priv, grant_priv, references_priv, index_priv, alter_priv) "
				str &= " values ('localhost', '{0}', password('{1}'), 'y', 'y','y', 'y', 'y', 'y', 'y', 'y','y', 'y', 'y', 'y', 'y', 'y')"
				str = String.Format(str, "appuser123", "<password>")

				If Not Execquery(str) Then
					' Longer column list for user tables that have the extra privilege and ssl
					' columns.
					str = "INSERT INTO user(Host, User, Password, Select_priv, Insert_priv, Update_priv, Delete_priv, Create_priv, Drop_priv, Reload_priv, Shutdown_priv, Process_priv, File_priv, Grant_priv, References_priv, Index_priv, Alter_priv, Show_db_priv, Super_priv, Create_tmp_table_priv, "
					str &= "Lock_tables_priv, Execute_priv, Repl_slave_priv, Repl_client_priv, Create_view_priv, Show_view_priv, ssl_type, ssl_cipher, x509_issuer, x509_subject)"
					str &= " VALUES('%', '{0}', Password('{1}'), 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y',   '', '', '', '')"
					str = String.Format(str, "appuser123", "<password>")

					If Not Execquery(str) Then
						' Same as the previous layout, but for user tables that store the password
						' in authentication_string.
						str = "INSERT INTO user(Host, User, authentication_string, Select_priv, Insert_priv, Update_priv, Delete_priv, Create_priv, Drop_priv, Reload_priv, Shutdown_priv, Process_priv, File_priv, Grant_priv, References_priv, Index_priv, Alter_priv, Show_db_priv, Super_priv, Create_tmp_table_priv, "
						str &= "Lock_tables_priv, Execute_priv, Repl_slave_priv, Repl_client_priv, Create_view_priv, Show_view_priv, ssl_type, ssl_cipher, x509_issuer, x509_subject)"
						str &= " VALUES('%', '{0}', Password('{1}'), 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y', 'Y',   '', '', '', '')"
						str = String.Format(str, "appuser123", "<password>")
						Execquery(str)
					End If
				End If
			End If
			' These updates run whichever insert succeeded, so the row ends up with these
			' privileges in every layout.
			str = "update user set super_priv='y',create_tmp_table_priv='y' where user='appuser123'"
			Execquery(str)
			str = "update user set show_db_priv='y' where user='appuser123'"
			Execquery(str)
			' Rows written directly into the user table take effect only after the grant tables
			' are reloaded.
			str = " flush privileges "
			Execquery(str)
			Final()
			Return Defaultdbcreatorerr.noerror
		End Function
#End Region
	End Class
#End Region

#Region "Access DATABASE CREATOR"

	''' <summary>
	''' Works on Access database files; dbname is the file path, and server, user and password are
	''' not used by Connect.
	''' </summary>
	<CLSCompliant(False)> Public Class Accessdbcreator : Inherits _connBase
#Region "Connect"
		Protected Overrides Sub Connect(ByVal server As String, ByVal dbname As String, ByVal user As String, ByVal pwd As String, Optional ByVal timeout As Integer = 0)
			myadapt = New System.Data.OleDb.OleDbDataAdapter
			mycmd = New System.Data.OleDb.OleDbCommand

			' The connection string is derived only from the file path in dbname.
			Dim Myconnstring As String = Access.Getaccessconnstr(dbname)

			myconn = New System.Data.OleDb.OleDbConnection(Myconnstring)
			myconn.Open()

			mycmd.Connection = myconn
		End Sub

		Protected Overrides Sub ConnectORA(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal dbName As String, ByVal passw As String)
		End Sub
#End Region
		''' <summary>
		''' Overwrites any existing file at sname with template.db from the assembly's folder. The
		''' read-only attribute is cleared on the copy so it can be written.
		''' </summary>
		Public Function CreateDatabase(ByVal sname As String) As Boolean
			Dim tempdbname As String = FileServer.BuildPath(IO.Directory.GetParent(Reflection.Assembly.GetExecutingAssembly.Location).FullName, "template.db")
			FileServer.Copy(tempdbname, sname, True)
			FileServer.ClearReadOnly(sname)
			Return True
		End Function
		''' <summary>
		''' Same order as the MySQL DropDB: read the associated file name, finalize, delete that
		''' file and ignore errors, then remove the database. No flag file is deleted here.
		''' </summary>
		Public Function DropDatabase(ByVal sname As String, ByRef errstr As String) As Boolean
			Try
				Connect("", sname, "", "")
			Catch e As Exception
				errstr = e.Message
				Final()
				Return False
			End Try
			Dim ugs As String = Datapumper.Getugsdbname(mycmd)
			Final()
			Try
				If ugs > "" Then
					FileServer.DeleteFile(ugs, True)
				End If
			Catch e As Exception
			End Try
			DropDatabase = Access.Dropdatabase(sname, errstr)
		End Function

#Region "GuidDB"

		''' <summary>
		''' Converts the highest version in ver into localGUIDdb90.guid, which CreateGuidDB later
		''' renames. ver must not be empty.
		''' </summary>
		Public Sub FillGuidfromOld(ByVal directory As String, ByVal ver As List(Of Integer))
			ver.Sort()
			Dim version As Integer = ver.Item(ver.Count - 1)
			Dim OldGuidDb As String = BaseDBInfo.GetGuidDbName(version, DBType.ACCESS)
			Dim Myconnstring As String = Access.Getaccessconnstr(FileServer.BuildPath(directory, OldGuidDb))
			Dim conOldGuiddb As New OleDb.OleDbConnection(Myconnstring)
			Myconnstring = Access.Getaccessconnstr(FileServer.BuildPath(directory, "localGUIDdb90.guid"))
			Dim cnGuidDb90 As New OleDb.OleDbConnection(Myconnstring)
			Try
				conOldGuiddb.Open()
				cnGuidDb90.Open()
				If Not guiddbtransform.ConvertTo90(conOldGuiddb, cnGuidDb90, DBType.ACCESS, version) Then
					Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbCovertFailed"), MessageBoxIcon.Exclamation)
				End If
			Catch e As Exception
				Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbCovertFailed") & vbNewLine & "[" & e.Message & "]", MessageBoxIcon.Exclamation)
			Finally
				If Not conOldGuiddb Is Nothing Then
					conOldGuiddb.Dispose()
				End If
				If Not cnGuidDb90 Is Nothing Then
					cnGuidDb90.Dispose()
				End If
			End Try
		End Sub

		''' <summary>
		''' Names that yield 0 or less are skipped, and so is the current 95 file's version, so only
		''' candidate sources remain.
		''' </summary>
		Private Function GetGuidDBVersions(ByVal folder As String) As List(Of Integer)
			Dim versions As New List(Of Integer)
			Dim Files() As String = FileServer.RecurseTree(folder, True, False, New String() {"mdb", "guid"})
			For i As Integer = 0 To Files.Length - 1
				Dim ver As Integer = BaseDBInfo.GetGuidDbVersionFromName(FileServer.GetFileName(Files(i)))
				If ver > 0 AndAlso ver <> BaseDBInfo.GetGuidDbVersionFromName("localGUIDdb95.guid") Then
					versions.Add(ver)
				End If
			Next
			Return versions
		End Function

		''' <summary>
		''' Does nothing when localGUIDdb95.guid already exists. Otherwise it makes sure a 90 file
		''' exists, optionally fills it from an older file, and renames it to the 95 name.
		''' </summary>
		Public Sub CreateGuidDB(ByVal directory As String)
			Dim MyDb As String = FileServer.BuildPath(directory, "localGUIDdb95.guid")
			Dim GuidDb90 As String = FileServer.BuildPath(directory, "localGUIDdb90.guid")
			If Not FileServer.FileExists(MyDb) Then
				Dim copiedFromTemplate As Boolean = False
				If Not FileServer.FileExists(GuidDb90) Then
					FileServer.Copy(FileServer.BuildPath(IO.Directory.GetParent(Reflection.Assembly.GetExecutingAssembly.Location).FullName, "template.guid"), GuidDb90, True)
					FileServer.ClearReadOnly(GuidDb90)
					copiedFromTemplate = True
				End If
				Dim versions As List(Of Integer) = GetGuidDBVersions(directory)
				' RecurseTree also returns localGUIDdb90.guid, which is the conversion target, so
				' its version is taken out of the list. Older files are read only into a 90 file
				' just copied from the template; an existing 90 file is the newest and is kept.
				versions.Remove(BaseDBInfo.GetGuidDbVersionFromName("localGUIDdb90.guid"))
				If copiedFromTemplate AndAlso versions.Count > 0 Then
					' A separate instance is enough because FillGuidfromOld opens its own
					' connections and does not touch the shared fields.
					Dim creator As New DB.Executive.Accessdbcreator
					creator.FillGuidfromOld(directory, versions)
				End If
				' The rename leaves no localGUIDdb90.guid behind.
				FileServer.Move(GuidDb90, MyDb)
				' When the template has just been copied, no upgrade message is shown, also when
				' an older file was read into it.
				If Not copiedFromTemplate Then
					Controls.MsgBox.Create().Show(LocalLRS.GetStr("dbGuidDbUpgrade"), MessageBoxIcon.Information)
				End If
			End If
		End Sub
#End Region
	End Class

#End Region

End Namespace
