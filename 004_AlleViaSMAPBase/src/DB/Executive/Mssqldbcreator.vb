Imports System.Reflection
Imports AlleVia.SMAP.Base.Controls
Imports System.Data.SqlClient


Namespace DB.Executive
    '''<summary>
    '''make dedicated Db from script
    '''</summary>
    <CLSCompliant(False)> _
    Public Class Mssqldbcreator
        Inherits _connBase

        ''' <summary>
        ''' Allowed server major versions, compared as strings in GetDBList with the text before the
        ''' first dot of the server's product version. For example, "15.0.2000.5" gives "15", which
        ''' is listed, and "8.00.2039" gives "8", which is rejected. Entries must be written without
        ''' leading zeros because the comparison is plain string equality.
        ''' </summary>
        Private supportedVer() As String = {"9", "10", "11", "12", "13", "14", "15"}

        ''' <summary>
        ''' Opens the shared connection directly with the given credentials instead of through
        ''' ConnectSMAP; CreateProfile relies on it to reach master as an administrator. A null,
        ''' empty or whitespace user switches to integrated Windows security and ignores pwd. With
        ''' PersistSecurityInfo off, the password is not kept in the connection string once the
        ''' connection is open. Open throws on failure, and every caller catches that.
        ''' </summary>
        Protected Overrides Sub Connect(ByVal server As String, ByVal fullDbName As String, ByVal user As String, ByVal pwd As String, Optional ByVal timeout As Integer = 0)
            ' A new adapter and command replace whatever the shared fields held, so a previous
            ' command's text and parameters do not carry over into this connection.
            myadapt = New SqlClient.SqlDataAdapter
            mycmd = New SqlClient.SqlCommand
            Dim xBuilder As New SqlConnectionStringBuilder
            If String.IsNullOrWhiteSpace(user) Then
                xBuilder.IntegratedSecurity = True
            Else
                xBuilder.PersistSecurityInfo = False
                xBuilder.UserID = user
                xBuilder.Password = pwd
            End If
            xBuilder.InitialCatalog = fullDbName
            xBuilder.DataSource = Administrative.GetNormalizedLocalInstanceString(server)
            xBuilder.PacketSize = 4096

            ' With pooling off, each Open creates a new physical connection, and closing it really
            ' ends the server session.
            xBuilder.Pooling = False
            ' A timeout of 0 keeps the builder's default connect timeout rather than meaning "wait
            ' forever".
            If timeout <> 0 Then
                xBuilder.ConnectTimeout = timeout
            End If
            Dim xConnStr As String = xBuilder.ToString
            myconn = New SqlClient.SqlConnection(xConnStr)
            myconn.Open()
            ' The command is bound only after Open succeeds. If Open throws, mycmd is left without
            ' a connection.
            mycmd.Connection = myconn
        End Sub

        ''' <summary>
        ''' Connects to Db, creates  Db and fills default properties.
        ''' </summary>
        ''' <param name="server">Server name</param>
        ''' <param name="dbNameWithoutPrefix">Name of Db without prefix</param>
        Public Sub ConnectDB(ByVal server As String, _
                                   ByVal dbNameWithoutPrefix As String, _
                                   ByVal aSTDProps As I_PropArray, _
                          Optional ByVal Platform As Settings.ETargetPlatform = Settings.ETargetPlatform.ANY, _
                          Optional ByVal bIgnoreTargetPlatform As Boolean = False, Optional ByVal isServerLocal As Boolean = True)

            ' Ensures the prefixed database and the GUID database both exist. An existing database
            ' is validated and any failed check becomes a typed exception. A missing one is
            ' created, seeded with the language list and the standard properties, and then
            ' followed by the GUID database.
            Const guidDbName As String = "xCP_localGUIDdb95"
            ' Uses the same prefix as CreateDB, so "Plant" becomes "xsmp95_Plant" in both places
            ' and the existence check finds what CreateDB made.
            Dim fullDbName As String = "xsmp95_" & dbNameWithoutPrefix
            Dim log As String
            Dim testres As AlleVia.SMAP.Base.DB.Administrative.eDBtestResult = Administrative.eDBtestResult.Noerror
            Dim vererr As String
            Dim bsmall As Boolean = False

            ' Check if DB exists
            If DBExists(server, isServerLocal, fullDbName) Then
                ' if exists, check conformity
                testres = Testdb(server, isServerLocal, fullDbName)
                ' throw error if testres <> noerror
                ' if testres = noerror check version
                Select Case testres
                    Case Administrative.eDBtestResult.NotSmapDB
                        Throw New DBNotSmapDBException
                    Case Administrative.eDBtestResult.WrongLangs
                        Throw New DBLanguageNotSupported
                    Case Administrative.eDBtestResult.WrongVersion
                        Throw New DBWrongVersionException(vererr)
                    ' When creation fails here, the message in es and the return value are
                    ' dropped. The GUID database check after the Select then throws
                    ' DBMissingGUIDDBException instead.
                    Case Administrative.eDBtestResult.NotInitialized
                        'db is not initialized. do it
                        Dim es As String = ""
                        CreateGuidDB(server, isServerLocal, es)
                    Case Else
                        ' The first three conditions are combined with And, and AndAlso skips
                        ' CorrectPlatform, which opens its own connection, unless all three hold.
                        ' A Platform of ANY or bIgnoreTargetPlatform = True therefore never
                        ' touches the Documents table.
                        If Platform <> Settings.ETargetPlatform.ANY And Not bsmall And Not bIgnoreTargetPlatform AndAlso Not CorrectPlatform(server, isServerLocal, fullDbName, Platform) Then Throw New DBPlatformPellmell
                End Select
                ' check guid db
                If Not DBExists(server, isServerLocal, guidDbName) Then Throw New DBMissingGUIDDBException

            Else
                ' if db missing, create db.....

                log = ""
                ' CreateDB reports a failure through log and returns False. The text in log
                ' becomes the exception message.
                If Not CreateDB(server, dbNameWithoutPrefix, log, isServerLocal) Then Throw New DBCannotConnectException(log)

                ' The default language always goes in first. The user's language is added only
                ' when it differs, so a matching language is not listed twice. The list is
                ' published to Settings before OnNewDBFill receives it.
                Dim supportedLanguages As New ArrSupportedLanguages
                supportedLanguages.Add(Settings.DefaultLanguage)
                If BaseSettings.Language <> Settings.DefaultLanguage Then supportedLanguages.Add(BaseSettings.Language)
                Settings.SupportedLanguages = supportedLanguages

                Administrative.OnNewDBFill(aSTDProps, supportedLanguages, Settings.DefaultLanguage, "")
                log = ""
                ' This runs after the new database is filled. Its errors and return value are
                ' ignored here.
                CreateGuidDB(server, isServerLocal, log)
            End If

        End Sub


        Private Function CorrectPlatform(ByVal Server As String, ByVal isLocalServer As Boolean, ByVal fullDbName As String, ByVal Platform As Settings.ETargetPlatform) As Boolean
            Try
                Dim x As Object = Nothing

                ConnectSMAP(Server, fullDbName, isLocalServer, 0)
                mycmd.CommandText = "SELECT TOP 1 filepath FROM Documents"
                Try
                    ' The inner Catch swallows query errors, such as a missing Documents table, so
                    ' they fall into the "no row" branch and not the outer Catch.
                    x = mycmd.ExecuteScalar
                Catch ex As Exception
                End Try
                If x IsNot Nothing Then
                    Dim filepath As String = CStr(x)
                    Dim vPlatform As Settings.ETargetPlatform = Settings.ETargetPlatform.ANY
                    If filepath.StartsWith("tc://", StringComparison.InvariantCultureIgnoreCase) Then
                        vPlatform = Settings.ETargetPlatform.TeamCenter
                    Else
                        vPlatform = Settings.ETargetPlatform.FileSystem
                    End If
                    Return (Platform = vPlatform)
                Else
                    'xTars da stelnetai sto Teamcenter
                    'oute sto filesystem
                    Return True
                End If
            Catch ex As Exception
                Return False
            Finally
                Final()
            End Try
        End Function


        ''' <summary>
        ''' Checks if the given db exists
        ''' </summary>
        ''' <param name="server">Server name</param>
        ''' <param name="fullDbName">Full name of Db</param>
        ''' <returns>True if Db exists, false if not.</returns>
        Public Function DBExists(ByVal server As String, _
                                  ByVal isLocalServer As Boolean, _
                                  ByVal fullDbName As String) As Boolean

            ' A failed connection to master is reported as False, so an unreachable server looks
            ' the same to callers as a database that does not exist.
            Try
                ConnectSMAP(server, "master", isLocalServer, 0)
            Catch ex As Exception
                Final()
                Return False
            End Try
            Try
                ' The name is passed as a parameter, so quotes in it need no escaping. CBool turns
                ' a count of 1 into True and 0 into False.
                mycmd.CommandText = "select count(*) from master.dbo.sysdatabases where name = @name"
                mycmd.Parameters.Add(New SqlParameter("name", String.Format("{0}", fullDbName)))
                Return CBool(mycmd.ExecuteScalar)
            Catch ex As Exception
            Finally
                Final()
            End Try
            ' Reached only when the query threw, because the success path returns from inside the
            ' Try.
            Return False
        End Function

        ''' <summary>
        ''' Checks if GUID db exists
        ''' </summary>
        ''' <param name="server">Server name</param>
        ''' <returns>True if Db exists, false if not.</returns>
        Public Function GuidDBExists(ByVal server As String, _
                                  ByVal isLocalServer As Boolean) As Boolean
            ' The literal must match the GUID database name used by ConnectDB, CreateGuidDB and
            ' Setupuser.
            Return DBExists(server, isLocalServer, "xCP_localGUIDdb95")

        End Function

        ''' <summary>
        ''' Tests connection to SQL Server
        ''' </summary>
        ''' <param name="server">The server name </param>
        ''' <returns>true, if the connection was succesful</returns>
        Public Function TestServerConnection(ByVal server As String, _
                                              ByVal timeoutSec As Integer, _
                                              ByVal isLocalServer As Boolean) As Boolean
            ' An empty catalog lets the server pick the login's default database. Success means
            ' only that the connection could be opened within timeoutSec.
            Try
                ConnectSMAP(server, String.Empty, isLocalServer, timeoutSec)
            Catch ex As Exception
                Return False
            End Try
            Final()
            Return True

        End Function

        ''' <summary>
        ''' Checks database instance access with admin privileges,
        ''' gives "false", if use info is missing
        ''' </summary>
        Public Function TestAdminAccess(ByVal server As String, ByVal user As String, ByVal pwd As String) As Boolean
            ' Uses a private connection disposed by Using, so the shared myconn and mycmd are left
            ' untouched. Any failure, including a refused login, leaves bRes False.
            Dim bRes As Boolean = False
            Try
                Dim xBuilder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder
                If String.IsNullOrWhiteSpace(user) Then
                    xBuilder.IntegratedSecurity = True
                Else
                    ' The empty-server guard applies only to SQL authentication. With integrated
                    ' security, an empty server still goes on to GetNormalizedLocalInstanceString.
                    If String.IsNullOrEmpty(server) Then Return False
                    xBuilder.PersistSecurityInfo = False
                    xBuilder.UserID = user
                    xBuilder.Password = pwd
                End If
                xBuilder.InitialCatalog = "master"
                xBuilder.DataSource = Administrative.GetNormalizedLocalInstanceString(server)
                xBuilder.PacketSize = 4096

                xBuilder.Pooling = False
                Dim sqlConnStr As String = xBuilder.ToString

                Using xConnection As IDbConnection = New SqlConnection(sqlConnStr)
                    xConnection.Open()
                    Dim xCommand As IDbCommand = xConnection.CreateCommand
                    ' IS_SRVROLEMEMBER returns 1 for a sysadmin member and 0 otherwise. CBool maps
                    ' 1 to True.
                    xCommand.CommandText = "SELECT IS_SRVROLEMEMBER('sysadmin')"
                    bRes = CBool(xCommand.ExecuteScalar)
                    xConnection.Close()
                End Using
            Catch
            End Try
            Return bRes
        End Function

        Protected Overrides Sub ConnectORA(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal dbName As String, ByVal passw As String)
        End Sub

        ''' <summary>
        ''' Creates database for GUID uses
        ''' </summary>
        ''' <param name="Server">The server name. Use "." for local machine.</param>
        Public Function CreateGuidDB(ByVal server As String, ByVal isLocalServer As Boolean, ByRef errs As String) As Boolean

            ' Creation happens in four steps. First, an empty database is created from master.
            ' Next, guest access is granted on local servers. Then the connection is reopened on
            ' the new database to run the table script. Last, the property data from guiddef.xml
            ' is pumped in. errs is filled only when an exception is caught. A False from
            ' Createtables returns False with errs unchanged.
            Try
                ConnectSMAP(server, "master", isLocalServer, 0)
            Catch ex As Exception
                Final()
                errs = ex.Message
                Return False
            End Try

            ' The name is fixed, so this fails when the GUID database already exists, and the
            ' server's message goes to errs.
            mycmd.CommandText = "create database xCP_localGUIDdb95 COLLATE Latin1_General_CI_AS"
            Try
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                errs = ex.Message
                Final()
                Return False
            End Try

            ' GrantAccess2DB issues USE on this same command, so the master connection is switched
            ' to the new database before Final. Its result is ignored.
            If isLocalServer Then GrantAccess2DB("xCP_localGUIDdb95", mycmd)

            Final()

            Try
                ConnectSMAP(server, "xCP_localGUIDdb95", isLocalServer, 0)
                ' The script is looked up in the folder of the executing assembly and not in the
                ' current directory.
                If Not Createtables(System.IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName, "MSSQLguid95.script") Then
                    Final()
                    Return False
                End If
            Catch ex As Exception
                Final()
                errs = ex.Message
                Return False
            End Try

            'se afto to shmeio eimaste set to ugsdbname kai o user 
            'kai mporei na ginei fill
            Dim dres As New DataSet()
            ' From here on, nothing is in a Try. A missing guiddef.xml or a failed pump propagates
            ' to the caller.
            dres.ReadXml(FileServer.BuildPath(System.IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName, "guiddef.xml"))
            Datapumper.Pumpdata(dres.Tables("lngprop"), "lngprop", mycmd, DBType.MSSQL, 0)
            ' Turning identity_insert on lets the property rows keep the explicit identity values
            ' from the XML. It must be turned off afterwards because a session can have it on for
            ' only one table at a time.
            Execquery("set identity_insert property on")
            Datapumper.Pumpdata(dres.Tables("property"), "property", mycmd, DBType.MSSQL, 0)
            Execquery("set identity_insert property off")
            Final()
            Return True
        End Function

        ''' <summary>
        ''' Runs on the caller's command and connection. The USE switches that connection into
        ''' fullDbName, so every grant that follows applies to the guest user of that database. A
        ''' closing bracket in the name is doubled, so "a]b" becomes "[a]]b]". The first failing
        ''' statement skips the remaining grants and returns False.
        ''' </summary>
        Private Function GrantAccess2DB(ByVal fullDbName As String, ByVal mycmd As IDbCommand) As Boolean
            Try
                mycmd.CommandText = String.Format("use [{0}]", Replace(fullDbName, "]", "]]"))
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT CONNECT TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT ALTER ON SCHEMA::dbo TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT CREATE DEFAULT TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT CREATE TABLE TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT DELETE TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT EXECUTE TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT INSERT TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT SELECT TO [guest]"
                mycmd.ExecuteNonQuery()
                mycmd.CommandText = "GRANT UPDATE TO [guest]"
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function


        ''' <summary>
        ''' Lists the version suffix of every database whose name starts with "xcp_local". SUBSTRING
        ''' from position 16 skips the 15 characters of "xCP_localGUIDdb", so "xCP_localGUIDdb95"
        ''' yields 95. A suffix that CInt cannot convert throws, the exception is swallowed, and the
        ''' list holds only the versions read up to that point.
        ''' </summary>
        Private Function GetServerGuidVersions(ByVal server As String, ByVal isLocalServer As Boolean) As List(Of Integer)
            Dim res As New List(Of Integer)
            Try
                ConnectSMAP(server, "master", isLocalServer, 0)
            Catch ex As Exception
                Final()
                Return res
            End Try

            Try
                mycmd.CommandText = "select SUBSTRING(name, 16 ,5) from master.dbo.sysdatabases where name like 'xcp_local%'"
                Dim readerList As IDataReader = mycmd.ExecuteReader
                While readerList.Read
                    res.Add(CInt(readerList.GetValue(0)))
                End While
            Catch
            Finally
                Final()
            End Try

            Return res
        End Function

        Public Sub FillGuidFromOld(ByVal server As String, ByVal isLocalServer As Boolean)
            ' Removing the current version's number leaves only older GUID databases. List.Remove
            ' takes out one occurrence. For example, a server with 90 and 95 leaves [90].
            Dim vers As List(Of Integer) = GetServerGuidVersions(server, isLocalServer)
            vers.Remove(BaseDBInfo.GetGuidDbVersionFromName("xCP_localGUIDdb95"))
            If vers.Count > 0 Then
                ' The message box is shown only when an older GUID database was found. Localized
                ' texts report either the upgrade or the failure.
                Dim myMsgBox As IMsgBox = Controls.MsgBox.Create
                If FillGuidFromOld(server, isLocalServer, vers) Then
                    myMsgBox.Show(LocalLRS.GetStr("dbGuidDbUpgrade"), MessageBoxIcon.Information, "")
                Else
                    myMsgBox.Show(LocalLRS.GetStr("dbGuidDbCovertFailed"), MessageBoxIcon.Exclamation, "")
                End If
            End If
        End Sub


        ''' <summary>
        ''' Sorts ascending and converts from the newest old version only. The list must be
        ''' non-empty, because ver(ver.Count - 1) is out of range otherwise; the Sub overload checks
        ''' Count &gt; 0 before calling. It returns the ConvertTo95 result when the newest version
        ''' is 90, and True otherwise. Exceptions are not caught, but both connections are still
        ''' disposed.
        ''' </summary>
        Public Function FillGuidFromOld(ByVal server As String, ByVal isLocalServer As Boolean, ByVal ver As List(Of Integer)) As Boolean
            ver.Sort()
            Dim lastver As Integer = ver(ver.Count - 1)
            Dim fullguid9x As String = BaseDBInfo.GetGuidDbName(lastver, DBType.MSSQL)
            Dim _connFromOld As SqlConnection = Nothing
            Dim _connToNew As SqlConnection = Nothing
            Try
                ConnectSMAP(server, fullguid9x, isLocalServer, 0)
                ' Each ConnectSMAP replaces myconn, so the source connection must be captured
                ' before the second call overwrites the field.
                _connFromOld = CType(Me.myconn, SqlConnection)
                ConnectSMAP(server, "xCP_localGUIDdb95", isLocalServer, 0)
                _connToNew = CType(Me.myconn, SqlConnection)
                'se 9
                guiddbtransform.ConvertTo90(_connFromOld, _connToNew, DBType.MSSQL, lastver)
                'se 9x
                ' Only a 9.0 source is copied over; an older one was converted straight into 9.5 above.
                If lastver = 90 Then Return guiddbtransform.ConvertTo95(_connFromOld, _connToNew, DBType.MSSQL, 90)
            Finally
                If _connFromOld IsNot Nothing Then
                    _connFromOld.Dispose()
                End If
                If _connToNew IsNot Nothing Then
                    _connToNew.Dispose()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Creates Db and its tables from script.
        ''' </summary>
        ''' <param name="server">The server name. Use "." for local machine.</param>
        ''' <returns>True if the Db was created, false on error.</returns>
        Public Function CreateDB(ByVal server As String, _
                                 ByVal dbNameWithoutPrefix As String, _
                                 ByRef errs As String, ByVal isServerLocal As Boolean) As Boolean
            ' Creates the prefixed database from master, grants guest access when
            ' Administrative.IsLocalServer accepts the server name, and registers the database in
            ' Administrative.DBInfo. It then builds the tables with the script from the assembly
            ' folder. Only a failure to connect or create reports False through errs. Exceptions
            ' from the registration or table steps propagate, and otherwise the result is True.
            Try
                ConnectSMAP(server, "master", isServerLocal, 0)
            Catch ex As Exception
                errs = ex.Message
                Final()
                Return False
            End Try

            Dim fullDbName As String = "xsmp95_" & dbNameWithoutPrefix
            ' Brackets quote the name and a closing bracket is doubled, so names with spaces or
            ' "]" still form one identifier.
            mycmd.CommandText = "create database [" & Replace(fullDbName, "]", "]]") & "] COLLATE Latin1_General_CI_AS"
            Try
                mycmd.ExecuteNonQuery()
                ' Locality here is decided from the server name, not from the isServerLocal
                ' argument that CreateGuidDB uses. The grant result is ignored.
                If Administrative.IsLocalServer(server) Then GrantAccess2DB(String.Format("{0}", fullDbName), mycmd)
            Catch ex As Exception
                errs = ex.Message
                Return False
            Finally
                Final()
            End Try
            ' Registers the new database as MSSQL with the program's fixed login, whose name
            ' matches the login created by Setupuser, and with the isServerLocal flag.
            ' UseNewEMPTYDBInfo and the table script depend on this registration being in place
            ' first.
            Administrative.DBInfo.SetNewDBInfo(server, fullDbName, DBType.MSSQL, "cadpartner123", "YOUR_DB_USER_PASSWORD", "", "", "", True, isServerLocal)

            Try
                ' Only DBLanguageNotSupported is swallowed. Any other exception from switching to
                ' the new database info propagates out of CreateDB.
                Administrative.UseNewEMPTYDBInfo()

            Catch ex As DBLanguageNotSupported
                'ignore 
            End Try

            mssql.createtables(System.IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName)
            Return True
        End Function

        ''' <summary>
        ''' Drops Db.
        ''' First it reads the Db.ugs_dbname table, in order to locate the path of the Db
        ''' file, and deletes that file. Then it drops the Db.
        ''' </summary>
        ''' <param name="server">Server name</param>
        ''' <param name="fullDbName">Full name of Db</param>
        ''' <returns>true, if the Db was successfully dropped, false if not.</returns>
        Public Function DropDB(ByVal server As String, _
                                  ByVal isLocalServer As Boolean, _
                                  ByVal fullDbName As String, _
                                  ByRef errs As String) As Boolean

            ' Connects to the database itself to read its stored file path, closes that
            ' connection, and deletes the file and its companion flag file. It then drops the
            ' database from a fresh master connection. File deletion errors are ignored, so the
            ' drop still runs.
            Try
                ConnectSMAP(server, fullDbName, isLocalServer, 0)
            Catch ex As Exception
                errs = ex.Message
                Final()
                Return False
            End Try

            Dim path As String = Datapumper.Getugsdbname(mycmd)

            'close pool in order to unlock ugs files
            Final()

            'delete Db files
            Try
                ' The companion file name replaces the last four characters, so "C:\d\x.prt"
                ' becomes "C:\d\x.st5flg". A path shorter than four characters makes Remove throw,
                ' and the empty Catch ignores it.
                If path > "" Then
                    Call FileServer.DeleteFile(path, True)
                    Call FileServer.DeleteFile(path.Remove(path.Length - 4) & ".st5flg", True)
                End If
            Catch ex As Exception
            End Try

            ' Collecting and waiting for finalizers lets unreferenced objects release their
            ' handles before the database is dropped.
            GC.Collect()
            GC.WaitForPendingFinalizers() 'Waits until all data is written and db is unlocked

            Try
                ConnectSMAP(server, "master", isLocalServer, 0)
            Catch ex As Exception
                errs = ex.Message
                Final()
                Return False
            End Try

            ' Bracket quoting with a doubled "]" is the same as in CreateDB, so any name that
            ' CreateDB produced can be dropped.
            mycmd.CommandText = "drop database [" & Replace(fullDbName, "]", "]]") & "]"
            Try
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                errs = ex.Message
                Return False
            Finally
                Final()
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Gets list of databases on a SQL Server instance.
        ''' </summary>
        ''' <param name="server">The name of the server.</param>
        ''' <param name="dblist">This parameter is used only for output. On return, contains the list of dabases.</param>
        ''' <returns>An enumeration, containing possible error message or "OK" message</returns>
        Public Function GetDBList(ByVal server As String, _
                                  ByRef dblist As DataTable, _
                                  Optional ByVal withNewUserPass As Boolean = True, _
                                  Optional ByVal user As String = "", _
                                  Optional ByVal password As String = "", _
                                  Optional ByVal isServerLocal As Boolean = False) As Defaultdbcreatorerr

            ' Returns a status code instead of throwing: cannotconnect, UnsupportedServer,
            ' cannotgetlist or noerror. dblist is assigned only on noerror.
            Try
                ConnectSMAP(server, "master", isServerLocal, 0)
            Catch ex As Exception
                Final()
                Return Defaultdbcreatorerr.cannotconnect
            End Try

            ' check server version, throw error what server cannot support.
            Try
                mycmd.CommandText = "select cast(serverproperty('productversion') as varchar)"
                ' The major version is the part before the first dot, so "13.0.5026.0" gives "13".
                ' Any error while reading it is swallowed and the listing goes ahead.
                Dim ver As String = CStr(mycmd.ExecuteScalar).Split("."c)(0)
                If Not supportedVer.Contains(ver) Then
                    Final()
                    Return Defaultdbcreatorerr.UnsupportedServer
                End If
            Catch
            End Try

            Dim ds As New DataSet
            mycmd.CommandText = "select * from sys.databases"
            myadapt.SelectCommand = mycmd
            Try
                myadapt.Fill(ds)
            Catch ex As Exception
                ' Final in the Finally block still runs after this Return, and dblist keeps its
                ' previous value.
                Return Defaultdbcreatorerr.cannotgetlist

            Finally
                Final()
            End Try

            ' The first table of the filled set holds the rows of sys.databases.
            dblist = ds.Tables(0)

            Return Defaultdbcreatorerr.noerror
        End Function

        ''' <summary>
        ''' Sets up the database login used by the program, if it cannot connect yet.
        ''' </summary>
        ''' <param name="servername">the SQL Server name</param>
        ''' <param name="username">user name of an administrative login (if Windows authentication is not used)</param>
        ''' <param name="passw">password of that login</param>
        ''' <returns>noerror if succeeded.</returns>
        Public Function CreateProfile(ByVal servername As String, _
                                      ByVal isLocalServer As Boolean, _
                                      Optional ByVal username As String = "", _
                                      Optional ByVal passw As String = "") As Defaultdbcreatorerr
            ' First proves that the administrative connection works: integrated security on a
            ' local server, or the given credentials otherwise. It then tests the program's own
            ' login. Only when that login fails does it reconnect as administrator and recreate
            ' the logins.
            Try
                If isLocalServer Then
                    Connect(servername, "master", "", "", 0)
                Else
                    Connect(servername, "master", username, passw, 0)
                End If
            Catch ex As Exception
                Final()
                Return Defaultdbcreatorerr.cannotconnect
            End Try
            Final()
            ' check connection
            Try
                ' isLocalServer is passed as False here whatever the caller gave, so the test
                ' always uses the non-local login path of ConnectSMAP.
                ConnectSMAP(servername, "master", False, 0)
            Catch ex As Exception
                ' This reconnect sits inside the Catch, so if it fails its exception propagates
                ' out of CreateProfile instead of returning cannotconnect.
                If isLocalServer Then
                    Connect(servername, "master", "", "", 0)
                Else
                    Connect(servername, "master", username, passw, 0)
                End If
                ' setup logins
                Setupuser()
            End Try
            Final()
            Return Defaultdbcreatorerr.noerror
        End Function

        ''' <summary>
        ''' Runs on the current connection, which CreateProfile has opened on master. The user and
        ''' login are dropped and then recreated, so the method can run again when they already
        ''' exist. The results of the drop steps are not checked. The password comes from
        ''' Settings.DBServerUserPwd when that is not blank, and a built-in default is used
        ''' otherwise.
        ''' </summary>
        Private Function Setupuser() As Defaultdbcreatorerr

            Dim userNametwo As String = "cadpartner123"
            Dim userName As String = "cad-partner123"
            Dim passwort As String = "YOUR_DB_SERVER_PASSWORD"

            Dim aPasswort As String = Settings.DBServerUserPwd
            If Not String.IsNullOrWhiteSpace(aPasswort) Then passwort = aPasswort

            Dim sqlcmd As String = String.Format("sp_dropuser '{0}' ", userName)
            Execquery(sqlcmd)
            sqlcmd = String.Format("sp_droplogin '{0}' ", userNametwo)
            Execquery(sqlcmd)
            ' Single quotes in the password are doubled, so "a'b" is sent as 'a''b' and the
            ' literal stays closed.
            sqlcmd = String.Format("sp_addlogin '{0}','{1}' ", userNametwo, passwort.Replace("'", "''"))
            Execquery(sqlcmd)
            ' Maps the new login to a database user in the current database and gives that user
            ' the db_owner role.
            sqlcmd = String.Format("sp_adduser '{0}','{1}','db_owner' ", userNametwo, userName)
            Execquery(sqlcmd)
            sqlcmd = String.Format(" grant all to [{0}] ", userName)
            Execquery(sqlcmd)
            sqlcmd = "USE xCP_localGUIDdb95"
            ' The GUID database roles are set only if USE succeeds. If that database does not
            ' exist, the login keeps its master rights only.
            If Execquery(sqlcmd) Then
                sqlcmd = String.Format("sp_adduser '{0}','{1}','db_datareader' ", userNametwo, userName)
                ' When sp_adduser fails, for example because the user is already mapped in the
                ' GUID database, the existing user is added to db_datareader instead.
                If Not Execquery(sqlcmd) Then
                    sqlcmd = String.Format("sp_addrolemember 'db_datareader','{0}' ", userName)
                    Execquery(sqlcmd)
                End If
                ' db_datawriter is added whichever way the reader role was granted.
                sqlcmd = String.Format("sp_addrolemember 'db_datawriter','{0}' ", userName)
                Execquery(sqlcmd)
            End If

            Return Defaultdbcreatorerr.noerror
        End Function

    End Class
End Namespace
