Namespace DB.Executive
<CLSCompliant(False)>
Public Class Oracledbcreator
    Inherits _connBase

#Region "Constructor"

    Public Sub New()
    End Sub

#End Region

#Region " Private Methods "
    Protected Overrides Sub Connect(ByVal server As String, ByVal dbname As String, ByVal user As String, ByVal pwd As String, Optional ByVal timeout As Integer = 0)
    End Sub

    ''' <summary>
    ''' ConnectORA replaces myadapt, mycmd and myconn on every call, so each ConnectORA call in the
    ''' methods below starts a new session. The sid argument is written into SERVICE_NAME, not SID,
    ''' and dbName becomes the User Id. For example, server "dbhost", port "1521" and sid "ORCL"
    ''' give HOST=dbhost, PORT=1521 and SERVICE_NAME=ORCL.
    ''' </summary>
    Protected Overrides Sub ConnectORA(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal dbName As String, ByVal passw As String)
        myadapt = New ORASmapDataAdapter()
        mycmd = New ORASmapCommand()

        Dim conn As String = "Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & server & ")(PORT=" & port & ")))(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=" & sid & ")));User Id=" & dbName & ";Password=" & passw & ";Unicode=True;Pooling=true;"
        myconn = New System.Data.OracleClient.OracleConnection(conn)
        ' Open throws when the server or the login is rejected. Every caller wraps ConnectORA in a
        ' Try and turns that exception into its own failure result.
        myconn.Open()

        ' mycmd is bound only after Open succeeds. Every later ExecuteNonQuery, ExecuteScalar and
        ' myadapt.Fill in this class runs through this connection.
        mycmd.Connection = myconn
    End Sub

    ''' <summary>
    ''' Runs in three sessions. As xsmpsys96_renvolia_root it creates the xCP_localGUIDdb90 user. As
    ''' that user it runs ORAGUID.script, then loads ORAGuidDef.xml into the tables. Connect and DDL
    ''' failures return False with errs set. A False from CreatetablesORA returns False without
    ''' setting errs. Steps after the script are outside any Try, so their exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function CreateGuidDB(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal oraSmapTableSpaceName As String, ByRef errs As String) As Boolean
        '1- Create SYSTEM Guid database
        Try
            ConnectORA(server, port, sid, "xsmpsys96_renvolia_root", "SYS_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            Final()
            errs = ex.Message
            Return False
        End Try
        Try
            ' oraSmapTableSpaceName is placed into the DDL as written, so it has to name a
            ' tablespace that already exists on the server.
            mycmd.CommandText = "create user xCP_localGUIDdb90 identified by SYS_PASSWORD_PLACEHOLDER default tablespace " + oraSmapTableSpaceName
            mycmd.ExecuteNonQuery()

            mycmd.CommandText = "GRANT CONNECT, RESOURCE, DBA TO xCP_localGUIDdb90"
            mycmd.ExecuteNonQuery()

            mycmd.CommandText = "ALTER USER xCP_localGUIDdb90 QUOTA UNLIMITED ON " + oraSmapTableSpaceName
            mycmd.ExecuteNonQuery()
        Catch ex As Exception
            Final()
            errs = ex.Message
            Return False
        End Try
        ' The root session ends here. The next ConnectORA logs in as the new user, so the tables
        ' the script creates belong to that schema.
        Final()

        Try
            ConnectORA(server, port, sid, "xCP_localGUIDdb90", "SYS_PASSWORD_PLACEHOLDER")
            ' The script path is the folder that holds the executing assembly. CreateDB passes
            ' that same folder to oracle.createtables.
            If Not CreatetablesORA(IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly.Location).FullName, "ORAGUID.script") Then
                Final()
                Return False
            End If
        Catch ex As Exception
            Final()
            errs = ex.Message
            Return False
        End Try

        Dim ds As System.Data.DataSet
        ds = New System.Data.DataSet
        ds.ReadXml(FileServer.BuildPath(IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly.Location).FullName, "ORAGuidDef.xml"))
        ' lngprop is loaded first. The property sequence and trigger are then dropped before
        ' property is loaded. The trigger always overwrites :new.id_prop, so without the drop the
        ' id_prop values from the XML would be replaced.
        Datapumper.Pumpdata(ds.Tables("lngprop"), "lngprop", mycmd, DBType.Oracle)
        Execquery("DROP SEQUENCE PROPERTY_id_prop_SEQ")
        Execquery("DROP TRIGGER property_id_prop_seq_trigger")
        Dim rowscount As Integer = 0
        ' rowscount receives the number of rows in the DataTable, not the number of inserts that
        ' succeeded, because Pumpdata ignores failed inserts.
        Datapumper.Pumpdata(ds.Tables("property"), "property", mycmd, DBType.Oracle, rowscount)
        rowscount += 1
        ' The sequence continues after the loaded rows. For example, 120 property rows make
        ' rowscount 121 after the increment, so the next insert gets id_prop 121.
        Execquery("create sequence PROPERTY_id_prop_SEQ start with " & rowscount.ToString & " increment by 1 nomaxvalue")
        Execquery("create trigger PROPERTY_id_prop_SEQ" & "_TRIGGER before insert on PROPERTY for each row begin select PROPERTY_id_prop_SEQ.nextval into :new.id_prop from dual; End;")

        ' CREATE TRIGGER without OR REPLACE fails if the trigger already exists, so each trigger
        ' is dropped first. The DOCUMENT and CATEGORY sequences named in these triggers are not
        ' created in this method.
        Execquery("DROP TRIGGER DOCUMENT_id_doc_SEQ_TRIGGER")
        Execquery("create trigger DOCUMENT_id_doc_SEQ" & "_TRIGGER before insert on DOCUMENT for each row begin select DOCUMENT_id_doc_SEQ.nextval into :new.id_doc from dual; End;")
        Execquery("DROP TRIGGER CATEGORY_id_cat_SEQ_TRIGGER")
        Execquery("create trigger CATEGORY_id_cat_SEQ" & "_TRIGGER before insert on CATEGORY for each row begin select CATEGORY_id_cat_SEQ.nextval into :new.id_cat from dual; End;")
        Final()
        Return True
    End Function

    Public Sub FillGuidfromOld(ByVal server As String, ByVal ver As List(Of Integer))

    End Sub


    ''' <summary>
    ''' As root, this optionally creates a tablespace, then creates the user xsmp95_&lt;name&gt;
    ''' with grants and quota. It then points Administrative at that schema, builds its tables and
    ''' rebuilds five ID triggers. It returns False only for failures in the root session. After
    ''' that point it returns True, and BaseDB.ExecQuery errors are not checked.
    ''' </summary>
    Public Function CreateDB(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal name As String,
        ByRef oraSmapTableSpaceName As String, ByRef errs As String, Optional createNewOraSmapTableSpace As Boolean = False,
        Optional oraSmapTableSpacePath As String = "", Optional oraSmapTableSpaceSize As String = "", Optional oraSmapTableSpaceAutoextendOnNext As String = "",
        Optional oraSmapTableSpaceMaxSize As String = "") As Boolean
        Try
            ConnectORA(server, port, sid, "xsmpsys96_renvolia_root", "SYS_PASSWORD_PLACEHOLDER")
            If createNewOraSmapTableSpace Then
                Try
                    ' The size arguments must be plain numbers, because "m" is appended to each.
                    ' For example, name "TS1", path "D:\ora", sizes "100", "10" and "500" give
                    ' datafile 'D:\ora\TS1.dbf' size 100m autoextend on next 10m maxsize 500m.
                    mycmd.CommandText = "create tablespace " + oraSmapTableSpaceName + " logging datafile '" + oraSmapTableSpacePath + "\" + oraSmapTableSpaceName + ".dbf' size " + oraSmapTableSpaceSize + "m autoextend on next " + oraSmapTableSpaceAutoextendOnNext + "m maxsize " + oraSmapTableSpaceMaxSize + "m extent management local"
                    mycmd.ExecuteNonQuery()
                Catch ex As Exception
                    errs = ex.Message
                    ' The ByRef name is cleared so the caller sees that no tablespace exists. This
                    ' Return is inside the outer Try, so the outer Finally still calls Final.
                    oraSmapTableSpaceName = ""
                    Return False
                End Try
            End If

            ' The xsmp95_ prefix is what GetOraSmapTableSpaceName searches for when it recovers a
            ' tablespace name.
            mycmd.CommandText = "create user xsmp95_" & name & " identified by USER_PASSWORD_PLACEHOLDER default tablespace " + oraSmapTableSpaceName
            mycmd.ExecuteNonQuery()

            mycmd.CommandText = "GRANT CONNECT, RESOURCE, DBA TO xsmp95_" & name
            mycmd.ExecuteNonQuery()

            mycmd.CommandText = "ALTER USER xsmp95_" & name & " QUOTA UNLIMITED ON " + oraSmapTableSpaceName
            mycmd.ExecuteNonQuery()
        Catch ex As Exception
            errs = ex.Message
            Return False
        Finally
            ' Final runs on every exit from the root session, including both early Returns above.
            Final()
        End Try

        ' From here on, work goes through Administrative, oracle and BaseDB with the new schema's
        ' details, not through mycmd.
        Administrative.DBInfo.SetNewDBInfo(server, "xsmp95_" & name, DBType.Oracle, "", "USER_PASSWORD_PLACEHOLDER", port, sid, oraSmapTableSpaceName, True, True)
        Try
            ' Only DBLanguageNotSupported is ignored here. Any other exception from this call
            ' reaches the caller.
            Administrative.UseNewEMPTYDBInfo()
        Catch ex As DBLanguageNotSupported
        End Try
        oracle.createtables(System.IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly.Location).FullName)

        Administrative.TestConn()
        ' execErr is reset before each call and never read afterwards. A DROP for a trigger that
        ' does not exist therefore does not stop the CREATE that follows it.
        Dim execErr As Exception = Nothing
        BaseDB.ExecQuery("DROP TRIGGER DOCUMENTS_id_doc_SEQ_TRIGGER", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("DROP TRIGGER CATEGORIES_id_cat_SEQ_TRIGGER", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("DROP TRIGGER PROPERTIES_id_prop_SEQ_TRIGGER", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("DROP TRIGGER QP_METHOD_id_qmtd_SEQ_TRIGGER", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("DROP TRIGGER PROJECT_id_proj_SEQ_TRIGGER", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("create trigger DOCUMENTS_id_doc_SEQ_TRIGGER before insert on DOCUMENTS for each row begin select DOCUMENTS_id_doc_SEQ.nextval into :new.id_doc from dual; End;", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("create trigger CATEGORIES_id_cat_SEQ_TRIGGER before insert on CATEGORIES for each row begin select CATEGORIES_id_cat_SEQ.nextval into :new.id_cat from dual; End;", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("create trigger PROPERTIES_id_prop_SEQ_TRIGGER before insert on PROPERTIES for each row begin select PROPERTIES_id_prop_SEQ.nextval into :new.id_prop from dual; End;", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("create trigger QP_METHOD_id_qmtd_SEQ_TRIGGER before insert on QP_METHOD for each row begin select QP_METHOD_id_qmtd_SEQ.nextval into :new.id_qpmethod from dual; End;", execErr)
        execErr = Nothing
        BaseDB.ExecQuery("create trigger PROJECT_id_proj_SEQ_TRIGGER before insert on PROJECT for each row begin select PROJECT_id_proj_SEQ.nextval into :new.id_proj from dual; End;", execErr)
        Return True
    End Function

    ''' <summary>
    ''' Logs in as the schema being dropped to read dbconfig.ugsdb, then deletes that file and its
    ''' .st5flg companion. It then logs in as root and runs DROP USER ... CASCADE, which also
    ''' removes every object the schema owns.
    ''' </summary>
    Public Function DropDB(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal dbNameToDrop As String, ByRef errs As String) As Boolean
        Dim ugsDBFile As String
        Try
            ConnectORA(server, port, sid, dbNameToDrop, "USER_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            errs = ex.Message
            Final()
            Return False
        End Try

        ugsDBFile = Datapumper.Getugsdbname(mycmd)

        Final()
        Try
            ' Any non-empty string compares greater than "". An empty value or Nothing from
            ' Getugsdbname skips the file deletion.
            If ugsDBFile > "" Then
                FileServer.DeleteFile(ugsDBFile, True)
                ' The last four characters are replaced, so "C:\data\db.ugs" becomes
                ' "C:\data\db.st5flg". A name shorter than four characters throws here, and the
                ' empty Catch ignores it.
                FileServer.DeleteFile(ugsDBFile.Remove(ugsDBFile.Length - 4) & ".st5flg", True)
            End If
        Catch ex As Exception
        End Try

        GC.Collect()
        GC.WaitForPendingFinalizers()
        Try
            ConnectORA(server, port, sid, "xsmpsys96_renvolia_root", "SYS_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            errs = ex.Message
            Final()
            Return False
        End Try
        mycmd.CommandText = "drop user " + dbNameToDrop + " cascade"
        Try
            mycmd.ExecuteNonQuery()
        Catch ex As Exception
            errs = ex.Message
            ' This Return still runs the Finally, so the root session is closed on failure too.
            Return False
        Finally
            Final()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Passing Nothing for the server skips both ConnectORA and Final. The query then runs on
    ''' whatever connection mycmd and myadapt already hold; Setup_renvolia_root depends on this.
    ''' </summary>
    Public Sub GetOraSmapTableSpaceName(ByRef oraSmapTableSpaceName As String, Optional ByRef errs As String = "")
        GetOraSmapTableSpaceName(Nothing, Nothing, Nothing, oraSmapTableSpaceName, errs)
    End Sub

    ''' <summary>
    ''' Scans all_users in the order returned and takes the default tablespace of the first user
    ''' whose name starts with XSMP95_. If none is found and the ByRef value is still empty, it
    ''' falls back to the root user's tablespace. A non-empty value passed in is kept when nothing
    ''' matches. Any error empties the value and fills errs.
    ''' </summary>
    Public Sub GetOraSmapTableSpaceName(ByVal server As String, ByVal port As String, ByVal sid As String, ByRef oraSmapTableSpaceName As String, Optional ByRef errs As String = "")
        Try
            If server IsNot Nothing Then
                ConnectORA(server, port, sid, "xsmpsys96_renvolia_root", "SYS_PASSWORD_PLACEHOLDER")
            End If

            Dim ds = New System.Data.DataSet
            mycmd.CommandText = "select * from all_users"
            myadapt.SelectCommand = mycmd

            myadapt.Fill(ds)

            Dim ret
            If ds.Tables(0).Rows.Count > 0 Then
                Dim u As String
                Dim userName As String = "xsmp95_".ToUpper
                For i = 0 To (ds.Tables(0).Rows.Count - 1)
                    ' Column 0 of all_users is USERNAME, so the name is upper-cased before the
                    ' prefix test.
                    u = ds.Tables(0).Rows(i).Item(0).ToString.ToUpper

                    If u.StartsWith(userName) Then
                        ret = Execscalar("select default_tablespace from dba_users where username=upper('" & u & "')")
                        oraSmapTableSpaceName = ret.ToString
                        Exit For
                    End If
                Next
            End If

            If String.IsNullOrEmpty(oraSmapTableSpaceName) Then
                ret = Execscalar("select default_tablespace from dba_users where username=upper('xsmpsys96_renvolia_root')")
                oraSmapTableSpaceName = ret.ToString
            End If
        Catch ex As Exception
            errs = ex.Message
            oraSmapTableSpaceName = String.Empty
        Finally
            ' Final runs only when this call opened its own connection. A shared connection stays
            ' open for the caller.
            If server IsNot Nothing Then
                Final()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns cannotconnect, UnsupportedServer, cannotgetlist or noerror. On success, dblist holds
    ''' every user on the server sorted by name, not only the schemas that CreateDB made.
    ''' </summary>
    Public Function GetDBList(ByVal server As String, ByVal port As String, ByVal sid As String, ByRef dblist As Datatable) As Defaultdbcreatorerr
        Try
            ConnectORA(server, port, sid, "xsmpsys96_renvolia_root", "SYS_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            Final()
            Return Defaultdbcreatorerr.cannotconnect
        End Try
        Try
            ' check the oracle server version and raise error if it is not supported
            mycmd.CommandText = "Select * from v$version where banner like 'CORE%'"
            Dim val As String = CStr(mycmd.ExecuteScalar())
            ' A banner such as "CORE<tab>11.2.0.1.0<tab>Production" loses "CORE", then the leading
            ' whitespace, leaving "11.2..." which passes the check. If no row is returned, CStr
            ' yields Nothing and Remove throws. The empty Catch then skips the version check
            ' entirely.
            val = val.Remove(0, 4)
            val = val.TrimStart()
            If Not (val.StartsWith("10.") OrElse val.StartsWith("11.") OrElse val.StartsWith("12.")) Then
                Final()
                Return Defaultdbcreatorerr.UnsupportedServer
            End If
        Catch ex As Exception
        End Try

        Dim ds As System.Data.DataSet = New System.Data.DataSet
        mycmd.CommandText = "select * from all_users ORDER BY username ASC"
        myadapt.SelectCommand = mycmd
        Try
            myadapt.Fill(ds)
        Catch ex As Exception
            ' Final still runs through the Finally on this early Return.
            Return Defaultdbcreatorerr.cannotgetlist
        Finally
            Final()
        End Try
        dblist = ds.Tables(0)
        Return Defaultdbcreatorerr.noerror
    End Function

    ''' <summary>
    ''' Logs in with credentials the caller supplies, not the root account, because
    ''' Setup_renvolia_root is what creates the root user. That connection stays open through the
    ''' setup step, and Final closes it afterwards.
    ''' </summary>
    Public Function CreateProfile(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal user As String, ByVal passw As String, ByVal oraSmapTableSpaceName As String, ByVal oraSmapTableSpaceScript As String) As Defaultdbcreatorerr
        Try
            ConnectORA(server, port, sid, user, passw)
        Catch ex As Exception
            Final()
            Return Defaultdbcreatorerr.cannotconnect
        End Try

        Dim setupErr As Defaultdbcreatorerr = Setup_renvolia_root(server, port, sid, user, passw, oraSmapTableSpaceName, oraSmapTableSpaceScript)

        Final()
        Return setupErr
    End Function

    Private Function Setup_renvolia_root(ByVal server As String, ByVal port As String, ByVal sid As String, ByVal user As String, ByVal passw As String, ByVal oraSmapTableSpaceName As String, ByVal oraSmapTableSpaceScript As String) As Defaultdbcreatorerr
        Dim cmdtext As String

        'create smap tablespace using oraSmapTableSpaceScript and get oraSmapTableSpaceName again
        Dim conn As System.Data.OracleClient.OracleConnection = Nothing
        Dim cmd As System.Data.OracleClient.OracleCommand = Nothing
        Try
            ' When no script is given, the tablespace name passed in is used as it is.
            If oraSmapTableSpaceScript IsNot Nothing Then
                Dim connstr As String = "Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & server & ")(PORT=" & port & ")))(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=" & sid & ")));User Id=" & user & ";Password=" & passw & ";Unicode=True;Pooling=true;"
                conn = New System.Data.OracleClient.OracleConnection(connstr)
                conn.Open()

                cmd = conn.CreateCommand()
                cmd.CommandType = CommandType.Text
                ' The whole script is sent as a single command text.
                cmd.CommandText = oraSmapTableSpaceScript
                cmd.ExecuteNonQuery()

                Dim tableSpaceErrs As String = Nothing
                ' This lookup uses the overload that takes no server, so it runs on
                ' CreateProfile's connection, not on conn. It overwrites only this method's copy
                ' of the name.
                Call GetOraSmapTableSpaceName(oraSmapTableSpaceName, tableSpaceErrs)

                If String.IsNullOrEmpty(oraSmapTableSpaceName) Then
                    Call AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LocalLRS.GetStr("strOraTableSpaceCreationFailed", Nothing, Nothing), System.Windows.Forms.MessageBoxIcon.Exclamation, "")
                    Return Defaultdbcreatorerr.cannotadduserrenvolia
                End If
            End If
        Catch ex As Exception
            Call AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LocalLRS.GetStr("strOraTableSpaceCreationFailed", Nothing, Nothing) & Environment.NewLine & ex.Message, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
            Return Defaultdbcreatorerr.cannotadduserrenvolia
        Finally
            ' Only the script's private connection is disposed here. The shared connection from
            ' CreateProfile stays open for the Execquery calls below.
            If (cmd IsNot Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (conn IsNot Nothing) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
        End Try

        'create xsmpsys96_renvolia_root
        cmdtext = "create user xsmpsys96_renvolia_root identified by SYS_PASSWORD_PLACEHOLDER default tablespace " + oraSmapTableSpaceName
        ' These Execquery calls run as the user CreateProfile connected with. Their results are
        ' not inspected, and reaching the end returns noerror.
        Execquery(cmdtext)

        cmdtext = "GRANT CONNECT, RESOURCE, DBA TO xsmpsys96_renvolia_root"
        Execquery(cmdtext)

        cmdtext = "ALTER USER xsmpsys96_renvolia_root QUOTA UNLIMITED ON " + oraSmapTableSpaceName
        Execquery(cmdtext)

        ' CreateProfile calls Final again after this method returns.
        Final()

        Return Defaultdbcreatorerr.noerror
    End Function

#End Region

End Class

#Region "DataPumper"
''' <summary>
''' The private constructor leaves only the Shared members usable.
''' </summary>
Friend Class Datapumper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds one INSERT per DataRow, using the DataTable's column names in order. A row whose
    ''' insert fails is skipped silently, and the loop continues.
    ''' </summary>
    Public Shared Sub Pumpdata(ByVal t As DataTable, ByVal dbtablename As String, ByVal cmd As IDbCommand, ByVal typ As DBType, Optional ByRef rowsCount As Integer = 0)
        Dim sqlfix, sqlinsert As String
        sqlfix = "insert into " & dbtablename & " ("
        For Each c As DataColumn In t.Columns
            sqlfix &= c.ColumnName & " ,"
        Next
        ' The trailing " ," is trimmed down to a space. For example, columns id and name give
        ' "insert into lngprop (id ,name ) values (".
        sqlfix = sqlfix.TrimEnd(","c)
        sqlfix &= ") values ("
        sqlinsert = sqlfix
        For Each r As DataRow In t.Rows
            sqlfix = sqlinsert
            For i = 0 To r.ItemArray.Length - 1
                ' Each cell is converted with CStr, passed through ResolveStr, and placed into the
                ' template from DBUnicodeStr(0, typ) as format argument 0. Values are taken by
                ' position, matching the order of the column list.
                sqlfix &= String.Format(BaseDB.DBUnicodeStr(0, typ) & " ,", BaseDB.ResolveStr(CStr(r(i))))
            Next
            sqlfix = sqlfix.TrimEnd(","c)
            sqlfix &= " )"
            cmd.CommandText = sqlfix
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        Next
        ' rowsCount is the total number of rows, including any whose insert failed.
        rowsCount = t.Rows.Count
    End Sub

    ''' <summary>
    ''' Reads dbconfig.ugsdb on the given command. Any error, such as the table not existing in the
    ''' schema, returns "".
    ''' </summary>
    Public Shared Function Getugsdbname(ByVal c As IDbCommand) As String
        Try
            c.CommandText = "select ugsdb from dbconfig"
            Return CStr(c.ExecuteScalar())
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
#End Region
End Namespace
