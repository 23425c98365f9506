Imports System.IO
Imports System.Text.RegularExpressions

Namespace DB.Executive
    ''' <summary>
    ''' Holds only Shared members and, through the private constructor, cannot be instantiated;
    ''' every method works on the shared connection state or opens its own connection through
    ''' getconn.
    ''' </summary>
    Friend Class mssql
        ''' <summary>
        ''' True only after init has connected and the dbconfig version check has passed; the event
        ''' handlers below set it back to False, so it stays False until init runs again.
        ''' </summary>
        Private Shared b_isok As Boolean = False
        ''' <summary>
        ''' Set once the Administrative events are subscribed, so the getter attaches each handler
        ''' only once.
        ''' </summary>
        Private Shared b_handler As Boolean = False

        Private Sub New()

        End Sub
        ''' <summary>
        ''' Subscription happens lazily on the first read of this property; database changes raised
        ''' before any read do not clear b_isok. The handlers only clear the flag and never
        ''' reconnect.
        ''' </summary>
        Public Shared ReadOnly Property isok As Boolean
            Get
                If b_handler = False Then
                    AddHandler Administrative.DBContextChanged, AddressOf ondbcontextchange
                    AddHandler Administrative.NewDBInfo, AddressOf newdbinfo
                    AddHandler Administrative.NewEmptyDB, AddressOf newdbinfo
                    b_handler = True
                End If
                Return b_isok
            End Get
        End Property

        Public Shared Sub ondbcontextchange(ByVal recreate As Boolean)
            ' A context change makes the connection stale only when recreate is True; otherwise
            ' the current connection stays valid.
            If recreate Then
                b_isok = False
            End If
        End Sub

        Public Shared Sub newdbinfo()
            b_isok = False
        End Sub

        ''' <summary>
        ''' Each teardown step has its own Try, so a failing Close still lets the connection and
        ''' command be disposed; the ?. operator skips objects that were never created on the first
        ''' call.
        ''' </summary>
        Public Shared Sub init()
            Try
                myconn?.Close()
            Catch
            End Try
            Try
                myconn?.Dispose()
            Catch
            End Try
            Try
                mycmd?.Dispose()
            Catch
            End Try
            myadapt = Nothing
            GC.Collect()
            GC.Collect()

            Try
                mycmd = New SqlClient.SqlCommand
                myadapt = New SqlClient.SqlDataAdapter
                ' getconn returns an already opened connection, so an unreachable server fails
                ' here and is rethrown below as DBCannotConnectException.
                myconn = getconn()
                mycmd.Connection = myconn

                Dim vers As Integer
                ' -1 marks the version as unknown; any failure reading dbconfig or converting its
                ' value leaves it at -1 and skips the check.
                vers = -1
                Try
                    vers = CInt(GetFirstRc("select version from dbconfig"))
                Catch ex As Exception

                End Try
                If vers <> -1 Then
                    ' Only 10000 and 9500 are accepted. A stored 9000 throws
                    ' DBWrongVersionException("9000"), while an unreadable version (-1) is let
                    ' through.
                    If vers <> 10000 And vers <> 9500 Then
                        Throw New DBWrongVersionException(vers.ToString)
                    End If
                End If
                b_isok = True
            Catch ex As DBWrongVersionException
                ' Rethrown unchanged so the general Catch below does not wrap the version error
                ' into DBCannotConnectException.
                Throw
            Catch ex As Exception
                Throw New DBCannotConnectException(ex.Message)

            End Try
            ' Both Catch blocks throw, so this runs only after a successful connect and version
            ' check.
            Administrative.TestLRSLangSupport()

        End Sub


        Protected Shared Function Connect(ByVal server As String,
                                    ByVal fullDbName As String,
                                    ByVal user As String,
                                    ByVal pwd As String,
                                    Optional ByVal timeout As Integer = 0) As SqlClient.SqlConnection

            Dim sqlBuilder As New SqlClient.SqlConnectionStringBuilder
            ' A blank or whitespace user selects Windows integrated security. Otherwise a SQL
            ' login is used, and PersistSecurityInfo=False keeps the password out of the
            ' connection string once the connection is open.
            If String.IsNullOrWhiteSpace(user) Then
                sqlBuilder.IntegratedSecurity = True
            Else
                sqlBuilder.PersistSecurityInfo = False
                sqlBuilder.UserID = user
                sqlBuilder.Password = pwd
            End If
            sqlBuilder.InitialCatalog = fullDbName

            sqlBuilder.DataSource = Administrative.GetNormalizedLocalInstanceString(server)

            sqlBuilder.PacketSize = 4096

            ' With pooling off, Close and Dispose end the physical session, which init relies on
            ' when it tears down the old connection.
            sqlBuilder.Pooling = False

            ' A timeout of 0 keeps the builder's default ConnectTimeout.
            If timeout <> 0 Then
                sqlBuilder.ConnectTimeout = timeout
            End If

            Dim strConnection As String = sqlBuilder.ToString()

            Dim myconn As New SqlClient.SqlConnection(strConnection)

            ' The connection is opened before it is returned, so open failures reach the caller as
            ' exceptions.
            myconn.Open()
            Return myconn
        End Function

        Private Shared Function getconn() As SqlClient.SqlConnection

            Dim server As String = Administrative.DBInfo.Server
            Dim dbname As String = Administrative.DBInfo.DBName

            ' A local server always uses integrated security; a remote server tries the stored
            ' login/password pairs in list order.
            If Administrative.DBInfo.IsServerLocal Then
                Return Connect(server, dbname, "", "")
            Else
                Dim login_pwd_list As List(Of Tuple(Of String, String)) = Administrative.DBInfo.UserPasswordLoginList
                Dim excepts As New List(Of Exception)
                For Each t In login_pwd_list
                    Try
                        ' The first pair that opens wins, and the remaining pairs are not tried.
                        Return Connect(server, dbname, t.Item1, t.Item2)
                    Catch ex As Exception
                        excepts.Add(ex)
                    End Try
                Next
                ' Reached only when no pair connected; it carries every collected failure, and an
                ' empty list gives an AggregateException with no inner exceptions.
                Throw New AggregateException(excepts)
            End If
        End Function


        ''' <summary>
        ''' Returns the lexicographically largest filename, among documents with id_cat &lt;= 0,
        ''' that matches a LIKE pattern built from the template; "#" signals that the query threw.
        ''' </summary>
        Public Shared Function gener_get_maxname(ByVal template As String, ByVal init As String) As String
            Dim sQuery As String
            sQuery = "select max(filename) from documents where id_cat<=0 and  "
            ' Quotes are doubled so the pattern stays a valid SQL literal. Template "DOC-???" with
            ' init "doc-a12" gives DOC-[a-z][0-9][0-9].
            sQuery = sQuery & " filename like '" & makeregexp(init, template).Replace("'", "''") & "' "

            Try
                Return GetFirstRc(sQuery)
            Catch
                Return "#"
            End Try
        End Function

        ''' <summary>
        ''' The loop runs over initv's length, so a template shorter than initv throws
        ''' IndexOutOfRangeException, and template characters past that length are dropped.
        ''' </summary>
        Protected Shared Function makeregexp(ByVal initv As String, ByVal origtempl As String) As String
            Dim i As Integer
            makeregexp = ""
            For i = 0 To initv.Length - 1
                If origtempl(i) = "?" Then
                    If Char.IsLower(initv(i)) Then
                        makeregexp = makeregexp & "[a-z]"
                    End If
                    If Char.IsUpper(initv(i)) Then
                        makeregexp = makeregexp & "[a-z]"
                    End If
                    ' A '?' over a character that is neither a letter nor a digit, such as '-',
                    ' emits nothing, which makes the pattern shorter than the template.
                    If Char.IsNumber(initv(i)) Then makeregexp = makeregexp & "[0-9]"
                Else
                    makeregexp = makeregexp & origtempl(i)
                End If
            Next
            Return makeregexp
        End Function

        ''' <summary>
        ''' Prefixes the name with "xsmp95_", creates the database, runs the table script inside it
        ''' and then switches back to the configured database; only a failed CREATE returns early.
        ''' </summary>
        Public Shared Function createdatabase(ByVal sname As String, ByVal path As String) As Boolean
            Dim s As String
            Dim e As System.Exception = Nothing
            sname = "xsmp95_" & sname
            s = "create database  " & sname
            If Not ExecQuery(s, e) Then
                Return False
            End If
            ' USE changes the current database of the session, so the script's CREATE statements
            ' land in the new database; a failing USE is not checked.
            s = "use " & sname
            e = Nothing
            ExecQuery(s, e)
            Dim created As Boolean = createtables(path)
            ' Runs whether or not createtables succeeded, so the session always goes back to the
            ' configured database.
            s = "use " & Administrative.DBInfo.DBName
            e = Nothing
            ExecQuery(s, e)
            Return created
        End Function


        ''' <summary>
        ''' The name is used as given, without the "xsmp95_" prefix that createdatabase adds, and
        ''' the statement runs on the shared mycmd, so init must have run first.
        ''' </summary>
        Public Shared Function dropdatabase(ByVal sname As String, ByRef errstr As String) As Boolean
            Dim s As String
            s = "drop database " & sname
            mycmd.CommandText = s
            Try
                mycmd.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Try
                    ' With no inner exception this line throws NullReferenceException, and the
                    ' Catch falls back to the outer message.
                    errstr = ex.InnerException.Message
                Catch
                    errstr = ex.Message

                End Try
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Runs the script statements in file order and stops at the first failure; statements that
        ''' already ran stay applied.
        ''' </summary>
        Public Shared Function createtables(ByVal path As String) As Boolean
            Administrative.TestConn()
            Dim queries() As String = generatecreatedbsrcipt(path)
            For Each s In queries
                Dim e As System.Exception = Nothing
                If Not ExecQuery(s, e) Then
                    Return False
                End If
            Next
            Return True
        End Function


        ''' <summary>
        ''' Reads mssql.script from the given folder, strips comments and splits on ';'. For example
        ''' "create table a(x int);;create table b(y int);" yields two statements; whitespace-only
        ''' pieces are kept, because RemoveEmptyEntries drops only zero-length ones.
        ''' </summary>
        Public Shared Function generatecreatedbsrcipt(ByVal path As String) As String()
            Dim f As String = FileServer.BuildPath(path, "mssql.script")
            Dim sR As StreamReader = New StreamReader(f)
            Dim def As String = sR.ReadToEnd()
            sR.Close()
            Return removeComments(def).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Shared Function removeComments(s As String) As String
            Dim RegBlock = "/\*(.*?)\*/"
            Dim RegLine = "//(.*?)\r?\n"
            Dim EvalStr = s
            Dim Reg = RegBlock & "|" & RegLine
            Return Regex.Replace(EvalStr, Reg, Function(x As Match)
                                                   Dim result As String
                                                   If (x.Value.StartsWith("/*") Or x.Value.StartsWith("//")) Then
                                                       result = If(x.Value.StartsWith("//"), Environment.NewLine, "")
                                                   Else
                                                       result = x.Value
                                                   End If
                                                   Return result
                                               End Function, RegexOptions.Singleline)

        End Function

#Region "docs"
        ''' <summary>
        ''' The identity column numbers the copied ids 1, 2, … in insertion order; without ORDER BY
        ''' that order is whatever the server returns. The caller owns the returned temp table.
        ''' </summary>
        Public Shared Function pg_loadsorttablenosort(ByVal tbl As String) As String
            Dim tmp As String
            tmp = Administrative.CreateNewTempTable("id integer identity primary key, id_doc integer")

            Dim sQuery2 As String
            sQuery2 = String.Format("insert into {0}(id_doc) select id_doc from {1}", tmp, tbl)
            Dim e As System.Exception = Nothing
            ExecQuery(sQuery2, e)

            Return tmp
        End Function

        Public Shared Function pg_loaddatabylimit(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
            Dim tmp As String

            ' The page table is filled first, then pg_filldoc loads the documents listed in it
            ' into da; the page table's name is returned.
            tmp = pg_preparetmptable(tbl, lfrom, lcnt)
            pg_filldoc(tmp, da)
            Return tmp
        End Function

        Private Shared Function pg_preparetmptable(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
            Dim tmp As String
            tmp = Administrative.CreateNewTempTable("id_doc integer")

            Dim sltDoc As New SQLSelect
            sltDoc.sel = "DISTINCT tmp.id_doc"
            sltDoc.header.Add("tmp", tbl)
            ' BETWEEN includes both ends, so lfrom=1 and lcnt=10 select ids 1 through 11. DISTINCT
            ' collapses repeated document ids.
            sltDoc.AddTerm(String.Format("tmp.id between {0} and {1}", lfrom, lfrom + lcnt))

            Dim sQuery As String = "insert into " & tmp & "  " & sltDoc.ToString
            Dim e As System.Exception = Nothing
            ExecQuery(sQuery, e)
            Return tmp
        End Function
        ''' <summary>
        ''' Deduplicates the ids into tmp_tmp2, then inserts them, sorted by the chosen attribute,
        ''' into an identity table, so each row's id is its rank in that sort.
        ''' </summary>
        Public Shared Function pg_loadsorttabledoc(ByVal tbl As String, ByVal fltdocatt As DOCATTRIB) As String
            Dim tmp, tmp_tmp2 As String
            Dim sltDoc As SQLSelect


            tmp = Administrative.CreateNewTempTable("id integer identity primary key, id_doc integer")
            tmp_tmp2 = Administrative.CreateNewTempTable("id_doc integer")

            Dim sQuerytmp As String
            sQuerytmp = String.Format("INSERT INTO {0} SELECT DISTINCT id_doc FROM {1}", tmp_tmp2, tbl)
            Dim e As System.Exception = Nothing
            ExecQuery(sQuerytmp, e)
            sltDoc = DocSQLSelect.CreateSelect(fltdocatt)
            sltDoc.sel = "tmp.id_doc"

            sltDoc.header.Add("tmp", tmp_tmp2)
            ' The filename attribute is taken from the lngdoc table; every other attribute is
            ' taken from documents.
            If fltdocatt = DOCATTRIB.filename Then
                sltDoc.order = GetTblPrefixStr(TBLNames.lngdoc) & "." & fltdocatt.ToString
            Else
                sltDoc.order = GetTblPrefixStr(TBLNames.documents) & "." & fltdocatt.ToString
            End If
            sltDoc.AddTerm("tmp.id_doc=" & GetTblPrefixStr(TBLNames.documents) & ".id_doc")

            Dim sQuery2 As String
            sQuery2 = String.Format("insert into {0}(id_doc)", tmp) & sltDoc.ToString
            e = Nothing
            ExecQuery(sQuery2, e)

            ' Only the intermediate table is dropped; the ranked table is returned to the caller.
            Administrative.DropTempTable(tmp_tmp2)

            Return tmp
        End Function
        Public Shared Function pg_loaddatabylimitdoc(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
            Dim tmp As String

            tmp = pg_preparetmptable(tbl, lfrom, lcnt)
            pg_filldoc(tmp, da)
            Return tmp
        End Function

#End Region

        Public Shared Function pg_loadsorttableproponly(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String

        End Function

        Public Shared Function pg_loaddatabylimitproponly(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String

        End Function

        Public Shared Function pg_loadsorttablepropall(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String
            Dim tmp, tmp2 As String
            ' The sort column is float when bnum is set and varchar(255) otherwise, so the values
            ' are compared numerically or as text.
            tmp = Administrative.CreateNewTempTable("id_doc integer primary key, sort " & IIf(bnum, "float", "varchar(255)"))
            Dim sQuery As String
            Dim e As System.Exception = Nothing
            sQuery = "create index isort on " & tmp & " (sort)"
            ExecQuery(sQuery, e)

            sQuery = String.Format("insert into {0} (id_doc) select DISTINCT id_doc from {1} ", tmp, tbl)
            e = Nothing
            ExecQuery(sQuery, e)

            ' Copies each document's value for id_prop: int_vals.minval for intervals, otherwise
            ' prop_vals numval or strval. Documents without a value keep a NULL sort.
            sQuery = String.Format("update {0} set sort=val.{2} from {0} tmp,{1} val where tmp.id_doc=val.id_doc and val.id_prop={3}",
                                   tmp,
                                   IIf(binterval, TBLNames.int_vals.ToString, TBLNames.prop_vals.ToString),
                                   IIf(binterval, "minval", IIf(bnum, "numval", "strval")),
                                   id_prop)
            e = Nothing
            ExecQuery(sQuery, e)

            tmp2 = Administrative.CreateNewTempTable("id integer identity primary key,id_doc integer , sort " & IIf(bnum, "float", "varchar(255)"))
            ' Inserting in sort order gives each row an identity rank; SQL Server sorts NULLs
            ' first in ascending order, so documents lacking the property come first.
            sQuery = String.Format("insert into {0}(id_doc,sort) select id_doc,sort from {1} order by sort", tmp2, tmp)
            e = Nothing
            ExecQuery(sQuery, e)

            Administrative.DropTempTable(tmp)
            Return tmp2

        End Function

        Public Shared Function pg_loaddatabylimitpropall(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
            ' The ranked table has the id and id_doc columns that pg_loaddatabylimit pages on, so
            ' the same paging applies.
            Return pg_loaddatabylimit(tbl, da, lfrom, lcnt)
        End Function


        ''' <summary>
        ''' Each call opens a separate connection through getconn, independent of the shared myconn;
        ''' with pooling off, the caller must close it.
        ''' </summary>
        Friend Shared Function getcommand() As System.Data.IDbCommand
            Dim cmd = New SqlClient.SqlCommand()
            cmd.Connection = getconn()
            Return cmd
        End Function

        Friend Shared Function edsgetdocs(ByVal ga() As String, ByVal cats As String(), ByVal orderby As String) As String(,)
            Dim r As System.Data.DataSet
            Dim i, j As Integer
            Dim tmp As String
            ' aguid is the primary key, so duplicate guids in ga violate it during the bulk
            ' insert.
            tmp = Administrative.CreateNewTempTable("aguid char(32) primary key")

            Dim dt As New System.Data.DataTable(tmp)
            dt.Columns.Add(New System.Data.DataColumn("aguid", GetType(System.String)))

            For Each s In ga
                dt.Rows.Add(s)
            Next

            If Not BulkCopy(tmp, "aguid", dt) Then
                Return Nothing
            End If

            Dim sQuery As String

            sQuery = "select doc.id_doc, doc.aguid, doc.filepath, doc.sourcefilepath, l.partname as partname, doc.priority, doc.status, {0}.branch,cat.id_norm, cat.id_cat "
            ' branch comes from categories in the default language and from lngcat otherwise; the
            ' lngcat table and its join are added only in that case.
            sQuery = String.Format(sQuery, IIf(LocalLRS.Lang = Settings.DefaultLanguage, "cat", "lc"))
            sQuery = sQuery & "from categories cat ,documents doc , lngdoc l, " & tmp & " tmp "

            If LocalLRS.Lang <> Settings.DefaultLanguage Then
                sQuery = sQuery & " ,lngcat lc "
            End If
            sQuery = sQuery & " WHERE cat.id_cat = doc.id_cat and l.id_doc=doc.id_doc and l.id_lang=" & CInt(LocalLRS.Lang)
            If LocalLRS.Lang <> Settings.DefaultLanguage Then
                sQuery = sQuery & " AND lc.id_cat = doc.id_cat AND lc.id_lang=" & CInt(LocalLRS.Lang)
            End If
            ' The explicit collation gives the temp-table guid and doc.aguid one case-insensitive
            ' collation for the comparison.
            sQuery = sQuery & " AND tmp.aguid collate Latin1_General_CI_AS = doc.aguid "

            ' Each category adds a substring match, ORed together: {"A","B"} gives ( (cat.branch
            ' like N'%A%' ) or (cat.branch like N'%B%' ) ). A Nothing entry becomes '%%'.
            If Not cats Is Nothing AndAlso cats.Length > 0 Then
                sQuery = sQuery & " and ("
                For i = 0 To cats.Length - 1
                    sQuery = sQuery & String.Format(" (cat.branch like N'%{0}%' )", If(cats(i), "").Replace("'", "''"))
                    If i < cats.Length - 1 Then
                        sQuery = sQuery & " or "
                    End If
                Next i
                sQuery = sQuery & " ) "
            End If
            If orderby <> "" Then
                sQuery = sQuery & " order by " & orderby
            End If
            r = New System.Data.DataSet()
            RunSQLcmd(sQuery, r)
            Administrative.DropTempTable(tmp)
            ' No table or no rows both give a 0×9 array, so callers never receive Nothing for an
            ' empty result.
            If r.Tables.Count = 0 Then
                Return CType(CType(Array.CreateInstance(GetType(System.String), 0, 9), System.Array), String(,))
            End If
            If r.Tables(0).Rows.Count = 0 Then
                Return CType(CType(Array.CreateInstance(GetType(System.String), 0, 9), System.Array), String(,))
            End If
            With r.Tables(0)
                ' The query selects 10 columns; width ItemArray.Length-1 = 9 drops the last one,
                ' id_cat, and j runs from 0 to 8.
                Dim res As String(,) = CType(CType(Array.CreateInstance(GetType(System.String), .Rows.Count, .Rows(0).ItemArray.Length - 1), System.Array), String(,))
                edsgetdocs = res
                For i = 0 To .Rows.Count - 1
                    Dim pathMng As Boolean = False
                    For j = 0 To .Rows(0).ItemArray.Length - 2
                        Select Case j
                            ' Column 2 is the file path; pathMng records whether it lies on the
                            ' MANAGED file system before the path is converted.
                            Case 2 'path
                                Dim pth = CStr(.Rows(i)(j))
                                pathMng = FileServer.GetFileSystem(pth) = FILE_SYSTEM.MANAGED
                                res(i, j) = FileServer.GetCADPath(pth, FileServer.CAD_ACTION.NONE)
                            ' Column 6 (status) becomes "0" for managed paths. This depends on
                            ' column 2 being processed earlier in the same row, and pathMng is
                            ' reset for each row.
                            Case 6
                                If pathMng Then
                                    res(i, j) = "0"
                                Else
                                    res(i, j) = CStr(.Rows(i)(j))
                                End If
                            Case Else
                                res(i, j) = CStr(.Rows(i)(j))
                        End Select
                    Next
                Next
            End With
        End Function
        ''' <summary>
        ''' For each property, collects the documents passing both filters that have no value for
        ''' it, one insert per property. With bAND, only documents missing every property are kept;
        ''' otherwise the union is returned, and a document can appear more than once.
        ''' </summary>
        Friend Shared Function flt_GetEmtyDoc(ByVal id_props As IDSet, ByVal bAND As Boolean, ByVal glFiltr As SQLSelect, ByVal catf As SQLSelect) As String
            Dim tmp As String
            tmp = Administrative.CreateNewTempTable("id_doc integer")

            Dim sltDoc As New SQLSelect

            For Each id_prop As Integer In id_props

                sltDoc.header.AddFrom(glFiltr)
                sltDoc.header.AddFrom(catf)
                sltDoc.AddTermFrom(glFiltr)
                sltDoc.AddTermFrom(catf)
                ' prop_vals is in the outer FROM, so only documents with at least one prop_vals
                ' row are candidates.
                sltDoc.header.Add(TBLNames.prop_vals)
                sltDoc.sel = "DISTINCT " & GetTblPrefixStr(TBLNames.prop_vals) & ".id_doc"

                ' Process properties are checked in pc_prop_val instead of prop_vals.
                If Not IsProcessProp(id_prop) Then
                    sltDoc.AddTerm(String.Format("{2}.id_doc NOT IN (SELECT id_doc FROM prop_vals {2} where {2}.id_prop={0} {1})", id_prop, "", GetTblPrefixStr(TBLNames.prop_vals), 0, 1))
                Else
                    sltDoc.AddTerm(String.Format("{2}.id_doc NOT IN (SELECT id_doc FROM pc_prop_val {2} where {2}.id_prop={0} {1})", id_prop, "", GetTblPrefixStr(TBLNames.prop_vals), 0, 1))
                End If

                Dim sQuery As String
                sQuery = "INSERT INTO " & tmp & " " & sltDoc.ToString()
                Dim e As System.Exception = Nothing
                ExecQuery(sQuery, e)
                ' Clearing the select resets its header and terms, so they do not pile up across
                ' properties.
                sltDoc.Clear()
            Next

            ' DISTINCT gives each document at most one row per property, so count = number of
            ' properties means it is missing all of them. With props {5,7}, a document missing
            ' both appears twice and is kept; one missing only 5 appears once and is dropped. A
            ' single property skips this step.
            If bAND And id_props.Count > 1 Then
                Dim tmp_and As String
                tmp_and = Administrative.CreateNewTempTable("id_doc integer")
                Dim sQuery As String
                sQuery = "INSERT INTO " & tmp_and & " " & " select id_doc from " & tmp & " group by id_doc having count(id_doc)=" & id_props.Count()
                Dim e As System.Exception = Nothing
                ExecQuery(sQuery, e)
                Administrative.DropTempTable(tmp)
                Return tmp_and
            Else
                Return tmp
            End If

        End Function

        ''' <summary>
        ''' Returns -1 when the query or the conversion fails, so a failure can be told apart from
        ''' an empty table (0).
        ''' </summary>
        Friend Shared Function tmpcount(ByVal tmp As String) As Integer
            Dim cnt As Integer
            Try
                cnt = CInt(GetFirstRc("SELECT count(distinct id_doc) FROM " & tmp))
            Catch ex As Exception
                Return -1
            End Try
            Return cnt
        End Function

    End Class


End Namespace
