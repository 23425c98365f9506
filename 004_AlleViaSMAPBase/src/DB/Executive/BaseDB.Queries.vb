Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace DB.Executive

    ''' <summary>
    ''' The core of the catalogue access: running SQL on the connection of the database in use,
    ''' quoting, and the calls of DBDoc, DBCat, DBProp, DBProj and Administrative that the other
    ''' parts do not hold. New statements take their values as parameters, written {0}, {1}...
    ''' </summary>
    Partial Public Class BaseDB

#Region "Running SQL"

        ''' <summary>
        ''' Closes and disposes whatever reader idr holds, then clears it. Errors from Close or
        ''' Dispose are swallowed, so a broken reader never stops the next statement. Prepare calls
        ''' this before every command, so a reader opened by fillReader stays usable only until the
        ''' next statement runs on the shared command.
        ''' </summary>
        Friend Shared Sub _ClearIDR()
            ' Returns at once when no reader is open, so calling this repeatedly does no harm.
            If idr Is Nothing Then Return
            Try
                idr.Close()
                idr.Dispose()
            Catch
            End Try
            ' Cleared even when Close threw, so a later "idr Is Nothing" test never sees a stale
            ' reader.
            idr = Nothing
        End Sub

        ''' <summary>
        ''' The shared command with sql as its text; {i} in sql stands for values(i).
        ''' </summary>
        Private Shared Function Prepare(ByVal sql As String, ByVal values() As Object) As IDbCommand
            ' Every statement runs through the one shared mycmd. The earlier reader is closed
            ' first and the parameters from the last call are removed. The command returned is
            ' mycmd itself, so it is valid only until the next Prepare.
            _ClearIDR()
            mycmd.Parameters.Clear()
            ' Each {i} is rewritten for the provider: "?" on Access, ":p0" style on Oracle and
            ' "@p0" style elsewhere. For example, "where a = {0} and b = {1}" with values (5, "x")
            ' becomes "where a = @p0 and b = @p1" on SQL Server, with @p0 = 5 and @p1 = "x".
            ' Access binds "?" by position, so values must follow the order the placeholders
            ' appear in sql.
            For i As Integer = 0 To values.Length - 1
                Dim p As IDbDataParameter = mycmd.CreateParameter()
                Select Case Administrative.DBInfo.Typ
                    Case DBType.ACCESS : sql = sql.Replace("{" & i & "}", "?")
                    Case DBType.Oracle : sql = sql.Replace("{" & i & "}", ":p" & i)
                    Case Else : sql = sql.Replace("{" & i & "}", "@p" & i)
                End Select
                ' On Oracle the parameter name has no colon, although the text uses ":p0". Other
                ' providers carry the "@" in the name itself.
                p.ParameterName = If(Administrative.DBInfo.Typ = DBType.Oracle, "p", "@p") & i
                ' A Nothing value is sent as DBNull.Value, so the column is stored as SQL NULL.
                p.Value = If(values(i), DBNull.Value)
                mycmd.Parameters.Add(p)
            Next
            ' With an empty values array the text is assigned unchanged, so any literal braces in
            ' a statement without parameters are kept.
            mycmd.CommandText = sql
            Return mycmd
        End Function

        ''' <summary>
        ''' Runs a statement without parameters and drops the exception. The caller learns only
        ''' whether the statement ran.
        ''' </summary>
        Friend Shared Function ExecQuery(ByVal sql As String) As Boolean
            Dim ex As Exception = Nothing
            Return ExecQuery(sql, ex)
        End Function

        ''' <summary>
        ''' On failure ex receives the exception; on success it is left as passed in. Errors are
        ''' logged with the statement text and reported as False, never thrown.
        ''' </summary>
        Friend Shared Function ExecQuery(ByVal sql As String, ByRef ex As Exception) As Boolean
            Try
                ' The empty value array means sql is sent as written, so any {i} in it is not
                ' replaced.
                Prepare(sql, New Object() {}).ExecuteNonQuery()
                Return True
            Catch e As Exception
                ex = e
                Log.LogError("", sql & vbCrLf & e.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same contract as ExecQuery, with parameter values. Because failures only return False,
        ''' callers that ignore the result carry on with their next step after a failed one.
        ''' </summary>
        Friend Shared Function ExecParams(ByVal sql As String, ByVal ParamArray values() As Object) As Boolean
            Try
                Prepare(sql, values).ExecuteNonQuery()
                Return True
            Catch e As Exception
                Log.LogError("", sql & vbCrLf & e.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The first column of the first row; throws when the query fails or gives no row.
        ''' </summary>
        Friend Shared Function GetFirstRc(ByVal sql As String) As Object
            ' No values are passed, so sql must not contain any {i} placeholder.
            Return FirstRcParams(sql)
        End Function

        ''' <summary>
        ''' The value goes through CInt, so a failed query, no row, DBNull or a non-numeric value
        ''' all give False. In that case ret keeps its old value, because the conversion throws
        ''' before ret is assigned.
        ''' </summary>
        Friend Shared Function GetFirstRc(ByVal sql As String, ByRef ret As Integer) As Boolean
            Try
                ret = CInt(GetFirstRc(sql))
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Like GetFirstRc, but Nothing when the query fails or gives no row.
        ''' </summary>
        Friend Shared Function GetFirstRCEx(ByVal sql As String) As Object
            ' Any exception from GetFirstRc, including DBNoRowException, becomes Nothing. A DBNull
            ' value is still returned as DBNull.
            Try
                Return GetFirstRc(sql)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The value is read before Using closes the reader. A DBNull in the first column is
        ''' returned as is. Errors from ExecuteReader propagate unlogged to the caller.
        ''' </summary>
        Private Shared Function FirstRcParams(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using r As IDataReader = Prepare(sql, values).ExecuteReader()
                If Not r.Read() Then Throw New DBNoRowException(sql)
                Return r(0)
            End Using
        End Function

        ''' <summary>
        ''' Gives default on no row, on a DBNull value and on any error, and none of these is
        ''' logged. For example, "select max(version) ... where aguid = {0}" with no matching row
        ''' gives one row holding NULL, so cat_GetLastVersion receives -1.
        ''' </summary>
        Private Shared Function FirstRcOr(ByVal [default] As Object, ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Try
                Dim o As Object = FirstRcParams(sql, values)
                Return If(IsDBNull(o), [default], o)
            Catch
                Return [default]
            End Try
        End Function

        ''' <summary>
        ''' Opens idr on sql; idr stays Nothing when the query fails.
        ''' </summary>
        Friend Shared Sub fillReader(ByVal sql As String, ByVal ParamArray values() As Object)
            ' On success idr stays open. The caller reads it and then calls _ClearIDR. Any
            ' statement run before that, through Prepare, closes it.
            Try
                idr = Prepare(sql, values).ExecuteReader()
            Catch e As Exception
                idr = Nothing
                Log.LogError("", sql & vbCrLf & e.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Fill adds the result as a new table. With a fresh DataSet the rows land in ds.Tables(0).
        ''' On failure ds may hold no table at all, which is why ReplacePathPrefix checks
        ''' Tables.Count.
        ''' </summary>
        Friend Shared Function RunSQLcmd(ByVal sql As String, ByRef ds As DataSet, ByVal ParamArray values() As Object) As Boolean
            Try
                ' The adapter receives the shared mycmd, so the select must finish filling before
                ' any other statement is prepared.
                myadapt.SelectCommand = Prepare(sql, values)
                myadapt.Fill(ds)
                Return True
            Catch e As Exception
                Log.LogError("", sql & vbCrLf & e.Message)
                Return False
            End Try
        End Function

        Public Shared Function RunSQLQuery(ByVal sql As String, ByRef dt As DataTable) As Boolean
            Try
                ' dt is ByRef so that the table created here for a Nothing argument reaches the
                ' caller. An existing table receives the loaded rows on top of what it already
                ' holds.
                If dt Is Nothing Then dt = New DataTable
                Using r As IDataReader = Prepare(sql, New Object() {}).ExecuteReader()
                    dt.Load(r)
                End Using
                Return True
            Catch e As Exception
                Log.LogError("", sql & vbCrLf & e.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' s made fit for a quoted SQL literal: quotes doubled, and on MySQL backslashes escaped
        ''' (twice inside a LIKE pattern). Nothing and DBNull give "".
        ''' </summary>
        Friend Shared Function ResolveStr(ByVal s As Object, Optional ByVal bLike As Boolean = False) As String
            ' Example: O'Brien becomes O''Brien. On MySQL, a\b becomes a\\b, or a\\\\b when bLike
            ' is set. Values that are not strings go through CStr first.
            Dim r As String = If(s Is Nothing OrElse IsDBNull(s), "", CStr(s)).Replace("'", "''")
            If Administrative.DBInfo.Typ = DBType.MySQL Then r = r.Replace("\", If(bLike, "\\\\", "\\"))
            Return r
        End Function

        ''' <summary>
        ''' The quoted placeholder {i} of a string value, national on SQL Server and Oracle.
        ''' </summary>
        Friend Shared Function DBUnicodeStr(ByVal i As Integer) As String
            ' Uses the database type in use. The other overload lets the caller name the dialect.
            Return DBUnicodeStr(i, Administrative.DBInfo.Typ)
        End Function

        Friend Shared Function DBUnicodeStr(ByVal i As Integer, ByVal typ As DBType) As String
            ' Example: DBUnicodeStr(2, DBType.MSSQL) gives N'{2}', while on MySQL or Access it
            ' gives '{2}'.
            Return If(typ = DBType.MSSQL OrElse typ = DBType.Oracle, "N", "") & "'{" & i & "}'"
        End Function

        ''' <summary>
        ''' Makes dbname the database of the open connection (the schema on Oracle).
        ''' </summary>
        Friend Shared Function usedb(ByVal dbname As String) As Boolean
            ' Oracle has no database switch on a connection, so the session's current schema is
            ' changed instead. dbname is concatenated into the statement, not passed as a
            ' parameter.
            If Administrative.DBInfo.Typ = DBType.Oracle Then Return ExecQuery("alter session set current_schema=" & dbname)
            Try
                ' Any open reader is closed before the connection changes its database, just as
                ' Prepare does before every statement.
                _ClearIDR()
                myconn.ChangeDatabase(dbname)
                Return True
            Catch e As Exception
                Log.LogError("", e.Message)
                Return False
            End Try
        End Function

        Friend Shared Sub Truncate(ByVal table As String)
            ' Access has no TRUNCATE, so rows are deleted there instead. table is concatenated, so
            ' it must be a plain table name. A failure is only logged.
            ExecQuery(If(Administrative.DBInfo.Typ = DBType.ACCESS, "delete from ", "truncate table ") & table)
        End Sub

        Friend Shared Function createtable(ByVal table As String, ByVal params As String) As Boolean
            ' params is the column list placed inside the parentheses, e.g. "id int, name
            ' varchar(50)".
            Return ExecQuery("create table " & table & " ( " & params & " )")
        End Function

        Friend Shared Function droptable(ByVal table As String, ByVal typ As DBType) As Boolean
            ' On Oracle, PURGE drops the table without keeping it in the recycle bin. typ is
            ' passed in rather than read from DBInfo.
            Return ExecQuery("drop table " & table & If(typ = DBType.Oracle, " purge", ""))
        End Function

        Friend Shared Function get_table(ByVal name As String) As DataSet
            Dim ds As New DataSet
            ' Returns an empty DataSet when the select fails.
            RunSQLcmd("select * from " & name, ds)
            Return ds
        End Function

        ''' <summary>
        ''' Copies column col of every row of table tmp into res.
        ''' </summary>
        Friend Shared Sub ReadTMPTable(ByVal res As Collection, ByVal col As String, ByVal tmp As String)
            ' An empty name means no temporary table exists, so nothing is added. Values are added
            ' exactly as read, DBNull included.
            If tmp = "" Then Return
            fillReader("select " & col & " from " & tmp)
            If idr Is Nothing Then Return
            While idr.Read
                res.Add(idr(0))
            End While
            _ClearIDR()
        End Sub

        ''' <summary>
        ''' Copies the rows of dt into table (SQL Server).
        ''' </summary>
        Friend Shared Function BulkCopy(ByVal table As String, ByVal columns As String, ByVal dt As DataTable) As Boolean
            ' The connection is cast to a SqlClient connection. On any other provider the cast
            ' throws, the error is logged and the result is False.
            Try
                Using bc As New SqlClient.SqlBulkCopy(CType(myconn, SqlClient.SqlConnection))
                    bc.DestinationTableName = table
                    ' Each comma-separated name is trimmed and mapped to the same name on both
                    ' sides. For example, "id_doc, name" maps id_doc to id_doc and name to name.
                    For Each c As String In columns.Split(","c)
                        bc.ColumnMappings.Add(c.Trim, c.Trim)
                    Next
                    bc.WriteToServer(dt)
                End Using
                Return True
            Catch e As Exception
                Log.LogError("", e.Message)
                Return False
            End Try
        End Function

#End Region

#Region "Database"

        ''' <summary>
        ''' Fills a newly created catalogue: its configuration, its languages and the given
        ''' properties with their names in every language.
        ''' </summary>
        Friend Shared Sub fillnewdb(ByVal PA As I_PropArray, ByVal langs As ArrSupportedLanguages, ByVal defl As Language, ByVal ugsdb As String, ByVal caching As Boolean)
            ' Writes the single configuration row. A Nothing ugsdb is stored as "", and caching as
            ' 1 or 0. Each supported language then gets one alanguage row.
            ExecParams("insert into dbconfig (version, deflang, ugsdb, caching) values ({0}, {1}, {2}, {3})", BaseDBInfo.DBVersion, CInt(defl), If(ugsdb, ""), If(caching, 1, 0))
            For Each l As Language In langs
                ExecParams("insert into alanguage (id_lang) values ({0})", CInt(l))
            Next
            ' Without properties, only the configuration and the languages are written.
            If PA Is Nothing Then Return
            For Each e As DictionaryEntry In PA
                Dim p As I_Property = CType(e.Value, I_Property)
                ' Custom properties go through synchronizestdcustproperty. All other kinds keep
                ' their own IDs through addpropwithid.
                If p.SmapType = PROP_CLASS.CUSTOM Then
                    synchronizestdcustproperty(p)
                Else
                    addpropwithid(p, langs)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A standard, CAD or virtual property under its own ID, named in every language.
        ''' </summary>
        Private Shared Sub addpropwithid(ByVal p As I_Property, ByVal langs As ArrSupportedLanguages)
            ' id_prop is given explicitly from p.ID. On SQL Server that needs IDENTITY_INSERT
            ' switched on for the insert, and it is switched off again straight after, since a
            ' session can have it on for only one table at a time.
            If Administrative.DBInfo.Typ = DBType.MSSQL Then ExecQuery("set identity_insert properties on")
            ExecParams("insert into properties (id_prop, smap_type, aguid, unitclass, visible) values ({0}, {1}, {2}, {3}, 1)", p.ID, CInt(p.SmapType), p.GUIDProp, CInt(p.UnitClass))
            If Administrative.DBInfo.Typ = DBType.MSSQL Then ExecQuery("set identity_insert properties off")
            ' Every language receives the same name, p.Name, as its starting translation.
            For Each l As Language In langs
                ExecParams("insert into lngprop (id_prop, id_lang, name) values ({0}, {1}, {2})", p.ID, CInt(l), p.Name)
            Next
        End Sub

        Friend Shared Sub writenewugspath(ByVal path As String)
            ' There is no where clause, so every dbconfig row changes; fillnewdb writes exactly
            ' one such row.
            ExecParams("update dbconfig set ugsdb = {0}", path)
        End Sub

        Friend Shared Sub get_all_info(ByRef catCnt As Integer, ByRef stdCnt As Integer, ByRef userCnt As Integer, ByRef projCnt As Integer)
            ' Documents are split by the sign of id_cat: positive counts as standard, zero or
            ' below as user documents, matching gd_FillDoc and u_getuserdocs. Each count falls
            ' back to 0 when its query fails.
            catCnt = CInt(FirstRcOr(0, "select count(*) from categories"))
            stdCnt = CInt(FirstRcOr(0, "select count(*) from documents where id_cat > 0"))
            userCnt = CInt(FirstRcOr(0, "select count(*) from documents where id_cat <= 0"))
            projCnt = CInt(FirstRcOr(0, "select count(*) from project"))
        End Sub

        Friend Shared Function getcategorycount() As Integer
            Return CInt(FirstRcOr(0, "select count(*) from categories"))
        End Function

        ''' <summary>
        ''' The file types (extensions) of the documents in the catalogue.
        ''' </summary>
        Friend Shared Function GetAvailableExtensions() As String()
            ' Returns an empty array when the query fails.
            Dim l As New List(Of String)
            fillReader("select distinct type from documents")
            If idr Is Nothing Then Return l.ToArray
            While idr.Read
                ' NULL types are skipped. GetString expects the column to hold strings.
                If Not idr.IsDBNull(0) Then l.Add(idr.GetString(0))
            End While
            _ClearIDR()
            Return l.ToArray
        End Function

#End Region

#Region "Priorities and paths"

        ''' <summary>
        ''' Returns an empty dsPrior when the query fails.
        ''' </summary>
        Friend Shared Function readpriority() As dsPrior
            Dim pr As New dsPrior
            fillReader("select id, id_lang, priority from priorities")
            If idr Is Nothing Then Return pr
            While idr.Read
                pr.Priority.AddPriorityRow(CInt(idr(0)), CInt(idr(1)), CStr(idr(2)))
            End While
            _ClearIDR()
            ' Marks the loaded rows as unchanged. After that, only rows the caller deletes carry
            ' the Deleted state that writepriority skips.
            pr.AcceptChanges()
            Return pr
        End Function

        Friend Shared Sub writepriority(ByVal pr As dsPrior)
            ' The whole table is rewritten: every row is deleted, then each row still present in
            ' the dataset is inserted again.
            ExecQuery("delete from priorities")
            For Each r As dsPrior.PriorityRow In pr.Priority
                ' The check comes before r.ID is read, because reading the fields of a Deleted row
                ' throws.
                If r.RowState <> DataRowState.Deleted Then addpriority(r.ID, r.ID_Lang, r.Priority)
            Next
        End Sub

        Friend Shared Sub addpriority(ByVal id As Integer, ByVal id_lang As Integer, ByVal str As String)
            ExecParams("insert into priorities (id, id_lang, priority) values ({0}, {1}, {2})", id, id_lang, str)
        End Sub

        Friend Shared Sub updateprioty(ByVal id_doc As Integer, ByVal id_prior As Integer)
            ' Sets the priority of one document.
            ExecParams("update documents set priority = {0} where id_doc = {1}", id_prior, id_doc)
        End Sub

        Friend Shared Sub setprioritycat(ByVal id_cat As Integer, ByVal id_prior As Integer)
            ' Sets the same priority on every document of the category.
            ExecParams("update documents set priority = {0} where id_cat = {1}", id_prior, id_cat)
        End Sub

        ''' <summary>
        ''' Registers a document folder (STD: a folder of standard parts); False when it is known.
        ''' </summary>
        Friend Shared Function add_path(ByVal path As String, ByVal std As Boolean, ByVal addIfMissing As Boolean) As Boolean
            ' A path already registered gives False even when addIfMissing is set. A failed count
            ' falls back to 0, so the path is then treated as unknown.
            If CInt(FirstRcOr(0, "select count(*) from doc_std_paths where path = {0}", path)) > 0 Then Return False
            ' True only when addIfMissing is set and the insert succeeded. A new path with
            ' addIfMissing False also gives False.
            Return addIfMissing AndAlso ExecParams("insert into doc_std_paths (path, std) values ({0}, {1})", path, If(std, 1, 0))
        End Function

        Friend Shared Function delete_path(ByVal path As String) As Boolean
            ' Matches the exact path string only, not the folders beneath it.
            Return ExecParams("delete from doc_std_paths where path = {0}", path)
        End Function

        ''' <summary>
        ''' The documents whose file lies under oldPath.
        ''' </summary>
        Friend Shared Function admin_changepathloader(ByVal oldPath As String) As DataSet
            Dim ds As New DataSet
            ' LikePrefix turns oldPath into a pattern matching every filepath that starts with it.
            RunSQLcmd("select id_doc, filepath, sourcefilepath from documents where filepath like {0}", ds, LikePrefix(oldPath))
            Return ds
        End Function

        Friend Shared Sub admin_updatepath(ByVal oldP As String, ByVal newP As String)
            ' Rewrites only filepath. UpdateDocumentPaths also rewrites sourcefilepath.
            ReplacePathPrefix("filepath", oldP, newP)
        End Sub

        Friend Shared Sub UpdateDocumentPaths(ByVal oldP As String, ByVal newP As String)
            ReplacePathPrefix("filepath", oldP, newP)
            ReplacePathPrefix("sourcefilepath", oldP, newP)
        End Sub

        Friend Shared Sub updatefilepath(ByVal id As Integer, ByVal newpath As String, ByVal source As String)
            ExecParams("update documents set filepath = {0} where id_doc = {1}", newpath, id)
            ' A Nothing source leaves sourcefilepath unchanged, while "" sets it to empty.
            If source IsNot Nothing Then ExecParams("update documents set sourcefilepath = {0} where id_doc = {1}", source, id)
        End Sub

        Private Shared Function LikePrefix(ByVal path As String) As String
            ' "[" is escaped first so that the brackets added for % and _ are not escaped again.
            ' Example on SQL Server: C:\a_b becomes C:\a[_]b%.
            Dim p As String = path.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
            ' For other databases the pattern is built again from path, using backslash escapes
            ' instead of brackets. Example: C:\a_b becomes C:\\a\_b%.
            If Administrative.DBInfo.Typ <> DBType.MSSQL Then p = path.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_")
            Return p & "%"
        End Function

        ''' <summary>
        ''' col is concatenated into the statements, so it must be a column name of documents.
        ''' </summary>
        Private Shared Sub ReplacePathPrefix(ByVal col As String, ByVal oldP As String, ByVal newP As String)
            Dim ds As New DataSet
            ' The matching rows are loaded into a DataSet before any update. Each ExecParams goes
            ' through Prepare, which would close a reader still being read.
            RunSQLcmd("select id_doc, " & col & " from documents where " & col & " like {0}", ds, LikePrefix(oldP))
            If ds.Tables.Count = 0 Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                ' The new value is newP plus whatever follows the first oldP.Length characters.
                ' Example: with oldP "C:\old" and newP "D:\new", "C:\old\x.prt" becomes
                ' "D:\new\x.prt".
                ExecParams("update documents set " & col & " = {0} where id_doc = {1}", newP & CStr(r(1)).Substring(oldP.Length), r(0))
            Next
        End Sub

#End Region

#Region "Documents"

        ''' <summary>
        ''' Adds a document to da for every row of cmd; the columns are named after DOCATTRIB.
        ''' </summary>
        Friend Shared Function ftlfilldocs(ByVal cmd As String, ByVal da As I_DocArray) As Boolean
            ' filldoc fills each new document from the current record. The documents are held in a
            ' list until the reader is closed, so nothing is handed to da while the reader is
            ' open.
            Dim docs As New List(Of I_Document)
            fillReader(cmd)
            ' False only when the query failed. A query returning no rows still gives True.
            If idr Is Nothing Then Return False
            While idr.Read
                Dim d As I_Document = da.getNew
                filldoc(idr, d)
                docs.Add(d)
            End While
            _ClearIDR()
            For Each d As I_Document In docs
                ' A document whose FilePath da already holds is skipped. Duplicate rows for one
                ' path therefore yield a single document, and one already in da is kept.
                If Not da.Contains(d.FilePath) Then da.Add(d)
            Next
            Return True
        End Function

        ''' <summary>
        ''' The documents whose id_doc is in table tbl, sorted by the DOCATTRIB order (-1: none).
        ''' </summary>
        Friend Shared Sub getDocsFromTbl(ByVal tbl As String, ByVal da As I_DocArray, ByVal order As Integer)
            Dim sel As SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            ' DISTINCT makes a document listed several times in tbl come back only once.
            sel.sel = "distinct " & sel.sel
            sel.header.Add("tmp", tbl)
            sel.AddTerm("tmp.id_doc = " & General.GetTblPrefixStr(TBLNames.documents) & ".id_doc")
            ' The name of the DOCATTRIB member becomes the order column. -1, or any value outside
            ' 0 to Doc_nothing - 1, leaves the order unset.
            If order >= 0 AndAlso order < DOCATTRIB.Doc_nothing Then sel.order = CType(order, DOCATTRIB).ToString
            ftlfilldocs(sel.ToString, da)
        End Sub

        Friend Shared Sub pg_filldoc(ByVal tbl As String, ByVal da As I_DocArray)
            getDocsFromTbl(tbl, da, -1)
        End Sub

        ''' <summary>
        ''' The property values of the documents of table tbl, given to the documents in da.
        ''' </summary>
        Friend Shared Sub getDocPropsFromTbl(ByVal tbl As String, ByVal da As I_DocArray)
            ' tbl is concatenated and joined on its id_doc column. Values and intervals each take
            ' their own query.
            fillvals("select pv.id_doc, pv.id_prop, pv.numval, pv.strval, pv.prop_format from prop_vals pv, " & tbl & " tmp where tmp.id_doc = pv.id_doc", "select i.id_doc, i.id_prop, i.minval, i.maxval, i.strval from int_vals i, " & tbl & " tmp where tmp.id_doc = i.id_doc", da)
        End Sub

        Friend Shared Sub pg_loadprops(ByVal tbl As String, ByVal da As I_DocArray)
            getDocPropsFromTbl(tbl, da)
        End Sub

        ''' <summary>
        ''' Reads values (id_doc, id_prop, numval, strval, format) from sqlVals and intervals
        ''' (id_doc, id_prop, minval, maxval, strval) from sqlInts into the documents of da.
        ''' </summary>
        Private Shared Sub fillvals(ByVal sqlVals As String, ByVal sqlInts As String, ByVal da As I_DocArray, ByVal ParamArray values() As Object)
            ' Both queries receive the same values, so they must use the same placeholders.
            Dim ds As New DataSet
            RunSQLcmd(sqlVals, ds, values)
            For Each r As DataRow In ds.Tables(0).Rows
                ' Documents are looked up in da by id_doc. Rows for documents not in da are
                ' skipped.
                Dim d As I_Document = da(CInt(r(0)))
                ' A NULL numval is read as 0, a NULL strval as "" and a NULL format as 0.
                If d IsNot Nothing Then d.Properties.Add(CInt(r(0)), CInt(r(1)), CDbl(If(IsDBNull(r(2)), 0, r(2))), If(IsDBNull(r(3)), "", CStr(r(3))), CType(If(IsDBNull(r(4)), 0, r(4)), VAL_FORMAT))
            Next
            ' Nothing means there is no interval table to read, as for project values.
            If sqlInts Is Nothing Then Return
            ds = New DataSet
            RunSQLcmd(sqlInts, ds, values)
            For Each r As DataRow In ds.Tables(0).Rows
                Dim d As I_Document = da(CInt(r(0)))
                ' Interval rows add a minimum and a maximum instead of a number and a format.
                If d IsNot Nothing Then d.Properties.Add(CInt(r(0)), CInt(r(1)), CDbl(r(2)), CDbl(r(3)), If(IsDBNull(r(4)), "", CStr(r(4))))
            Next
        End Sub

        ''' <summary>
        ''' Deletes a document with its names; links=True also drops its links, and while
        ''' DBProj.__RemoveProj_Doc is set it leaves its projects too.
        ''' </summary>
        Friend Shared Sub removedoc(ByVal id As Integer, ByVal links As Boolean)
            ' Names go first, then the document row. Each delete runs on its own, so a failed step
            ' does not stop the next.
            ExecParams("delete from lngdoc where id_doc = {0}", id)
            ExecParams("delete from documents where id_doc = {0}", id)
            ' Removes links in both directions, where the document is master and where it is
            ' slave.
            If links Then ExecParams("delete from doc_links where id_master = {0} or id_slave = {0}", id)
            ' The shared flag is read at call time, so its setting at the moment of the call
            ' decides whether project rows and project values are removed too.
            If DBProj.__RemoveProj_Doc Then
                ExecParams("delete from proj_doc where id_doc = {0}", id)
                ExecParams("delete from pc_prop_val where id_doc = {0}", id)
            End If
        End Sub

        Friend Shared Sub RemoveDocProperties(ByVal id As Integer)
            ' The removal is recorded with category 0 and property 0, for the whole document,
            ' before anything is deleted. Both value tables are cleared afterwards.
            Administrative.setCatChange1(0, id, 0, "", Administrative.CatChangeEnum.RemovePropVal)
            ExecParams("delete from prop_vals where id_doc = {0}", id)
            ExecParams("delete from int_vals where id_doc = {0}", id)
        End Sub

        ''' <summary>
        ''' Deletes the values of the document's custom (non-SMAP) properties.
        ''' </summary>
        Friend Shared Sub RemoveDocPropertiesNONSMAP(ByVal id As Integer, ByVal idcat As Integer)
            Dim smap As New List(Of String)
            ' Collects the properties whose smap_type is not CUSTOM, that is, the values that are
            ' kept. If the query fails, the reader check leaves the list empty.
            fillReader("select pv.id_prop from prop_vals pv, properties p where p.id_prop = pv.id_prop and p.smap_type <> {0} and pv.id_doc = {1}", CInt(PROP_CLASS.CUSTOM), id)
            While idr IsNot Nothing AndAlso idr.Read
                smap.Add(CStr(idr(0)))
            End While
            _ClearIDR()
            ' The kept property IDs go into the change record joined by commas, e.g. "3,7,12".
            Administrative.setCatChange1(idcat, id, 0, String.Join(",", smap), Administrative.CatChangeEnum.RemovePropValNonSmap)
            ' Deletes only the custom values in prop_vals; int_vals is left as it is.
            ExecParams("delete from prop_vals where id_doc = {0} and id_prop in (select id_prop from properties where smap_type = {1})", id, CInt(PROP_CLASS.CUSTOM))
        End Sub

        Friend Shared Function GetDocFilepathByFilename(ByVal filename As String) As String
            ' Gives "#" when no document has that file name or when the query fails. If several
            ' match, the first row the database returns is used.
            Return CStr(FirstRcOr("#", "select filepath from documents where filename = {0}", filename))
        End Function

        Friend Shared Function get_catid_by_filepath(ByVal fp As String) As Integer
            ' -1 when no document has that path or the query fails.
            Return CInt(FirstRcOr(-1, "select id_cat from documents where filepath = {0}", fp))
        End Function

        Friend Shared Sub setLUDbyID(ByVal id As Integer, ByVal lastModified As Long)
            ExecParams("update documents set lastmodified = {0} where id_doc = {1}", lastModified, id)
        End Sub

        Friend Shared Function gener_isfilenameunique(ByVal fn As String) As Boolean
            ' A failed count falls back to 0, so the name is then reported as unique.
            Return CInt(FirstRcOr(0, "select count(*) from documents where filename = {0}", fn)) = 0
        End Function

        ''' <summary>
        ''' The greatest value of property id_prop that fits template (? for one character);
        ''' "#" when none does.
        ''' </summary>
        Friend Shared Function gener_get_maxname_byprop(ByVal template As String, ByVal id_prop As Integer) As String
            ' Doubled quotes are turned back into single ones, since the pattern goes in as a
            ' parameter and not inside a literal. "?" becomes the LIKE wildcard "_". Example:
            ' "AB-???" becomes "AB-___", which matches "AB-001". MAX compares strings, so "AB-010"
            ' is greater than "AB-009". A NULL maximum gives "#".
            Return CStr(FirstRcOr("#", "select max(strval) from prop_vals where id_prop = {0} and strval like {1}", id_prop, template.Replace("''", "'").Replace("?", "_")))
        End Function

        Friend Shared Sub addDocProj(ByVal id_doc As Integer, ByVal id_prj As Integer)
            ' Checks membership first, so the same pair is never inserted twice by this call.
            If Not IsDocInProject(id_doc, id_prj) Then ExecParams("insert into proj_doc (id_proj, id_doc) values ({0}, {1})", id_prj, id_doc)
        End Sub

        ''' <summary>
        ''' The GUIDs of the user documents (user) or the standard parts, with their origin.
        ''' </summary>
        Friend Shared Sub gd_FillDoc(ByVal t As DataSet, ByVal user As Boolean)
            ' user selects id_cat <= 0, otherwise id_cat > 0.
            RunSQLcmd("select id_doc, filepath, origdoc, aguid from documents where id_cat " & If(user, "<= 0", "> 0"), t)
        End Sub

        Friend Shared Function gd_GetGUIDbyOrigDoc(ByVal origdoc As String) As String
            ' Gives General.EMPTY_GUID when no document has that origin or the query fails.
            Return CStr(FirstRcOr(General.EMPTY_GUID, "select aguid from documents where origdoc = {0}", origdoc))
        End Function

        Friend Shared Sub gd_UpdateDocGUID(ByVal id_doc As Integer, ByVal aguid As String)
            ExecParams("update documents set aguid = {0} where id_doc = {1}", aguid, id_doc)
        End Sub

        Friend Shared Function u_getstddocs(ByVal st As STATUS) As DBColumnCollection
            Return DocColumn("id_cat > 0 and status = {0}", CInt(st))
        End Function

        Friend Shared Function u_getstddocs(ByVal cids As CatListID, ByVal st As STATUS) As DBColumnCollection
            Dim ids As String = String.Join(",", cids.GetIDs().Cast(Of Integer))
            ' An empty list becomes "-1" so the IN list is never empty. Example: IDs 3 and 5 give
            ' "id_cat in (3,5) and status = {0}".
            Return DocColumn("id_cat in (" & If(ids = "", "-1", ids) & ") and status = {0}", CInt(st))
        End Function

        Friend Shared Function u_getuserdocs() As DBColumnCollection
            Return DocColumn("id_cat <= 0")
        End Function

        ''' <summary>
        ''' The file paths of the documents meeting cond, read on a connection of their own.
        ''' </summary>
        Private Shared Function DocColumn(ByVal cond As String, ByVal ParamArray values() As Object) As DBColumnCollection
            ' Two commands are built, one selecting filepath and one selecting count(*), both from
            ' the provider's own getcommand instead of the shared mycmd. Later calls to Prepare
            ' therefore do not affect them.
            Dim cmds(1) As IDbCommand
            For i As Integer = 0 To 1
                ' Case Else covers Oracle and any type not listed.
                Select Case Administrative.DBInfo.Typ
                    Case DBType.ACCESS : cmds(i) = Access.Getcommand()
                    Case DBType.MySQL : cmds(i) = mysql.getcommand()
                    Case DBType.MSSQL : cmds(i) = mssql.getcommand()
                    Case Else : cmds(i) = oracle.getcommand()
                End Select
                ' Example: "id_cat > 0 and status = {0}" on Oracle gives "select filepath from
                ' documents where id_cat > 0 and status = :p0" and the same text with count(*).
                Dim sql As String = "select " & If(i = 0, "filepath", "count(*)") & " from documents where " & cond
                For j As Integer = 0 To values.Length - 1
                    Dim p As IDbDataParameter = cmds(i).CreateParameter()
                    p.ParameterName = If(Administrative.DBInfo.Typ = DBType.Oracle, "p", "@p") & j
                    p.Value = values(j)
                    cmds(i).Parameters.Add(p)
                    ' Placeholders are rewritten the same way as in Prepare, but values go in as
                    ' given, with no Nothing-to-DBNull step.
                    sql = sql.Replace("{" & j & "}", If(Administrative.DBInfo.Typ = DBType.ACCESS, "?", If(Administrative.DBInfo.Typ = DBType.Oracle, ":", "@") & "p" & j))
                Next
                cmds(i).CommandText = sql
            Next
            Return New DBColumnCollection(cmds(0), cmds(1))
        End Function

#End Region

#Region "Links"

        ''' <summary>
        ''' Adds to da the documents that document id_master refers to by one of the link types.
        ''' </summary>
        Private Shared Sub filllinked(ByVal filepath As String, ByVal da As I_DocArray, ByVal ParamArray types() As LinkType)
            Dim sel As SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim doc As String = General.GetTblPrefixStr(TBLNames.documents)
            sel.header.Add("lnk", "doc_links")
            sel.AddTerm("lnk.id_slave = " & doc & ".id_doc")
            ' The master document's ID is looked up from its path and concatenated into the
            ' condition.
            sel.AddTerm("lnk.id_master = " & get_docid_by_filepath(filepath))
            ' The link types are joined as their integer values, e.g. two types give "lnk.linktype
            ' in (a,b)".
            sel.AddTerm("lnk.linktype in (" & String.Join(",", types.Select(Function(t) CInt(t))) & ")")
            ftlfilldocs(sel.ToString, da)
        End Sub

        Friend Shared Sub GetReferencedFiles(ByVal RH As I_ReferenceHolder, ByVal DA As I_SMAPDocArray)
            ' RH is cast to I_Document to get its path, so a holder that is not a document throws.
            ' Only STDLINK links are followed.
            filllinked(CType(RH, I_Document).FilePath, DA, LinkType.STDLINK)
        End Sub

        Friend Shared Sub GetLinkedFiles(ByVal LH As I_LinkHolder, ByVal DA As I_DocArray, Optional ByVal bUseDisplayP As Boolean = False)
            ' Follows both STDLINK and INTERPLINK links.
            filllinked(LH.FilePath, DA, LinkType.STDLINK, LinkType.INTERPLINK)
        End Sub

        Friend Shared Sub GetConnectedFiles(ByVal CH As I_ConnectionHolder, ByVal DA As I_SMAPDocArray)
            ' Follows CONNECTION links only.
            filllinked(CType(CH, I_Document).FilePath, DA, LinkType.CONNECTION)
        End Sub

#End Region

#Region "Categories"

        ''' <summary>
        ''' Fills ca with the categories (names in the current language) of sql's id_cat list.
        ''' </summary>
        Private Shared Sub fillcats(ByVal idsql As String, ByVal ca As I_CatArray, Optional ByVal verFilter As String = "")
            Dim cats As New List(Of I_Category)
            ' idsql is embedded as a subquery of IN, so a category with many matching documents
            ' still comes back once. The join with lngcat leaves out categories with no name in
            ' the current language. verFilter is added with " and " only when it is not empty.
            fillReader(String.Format("select c.id_cat, l.branch, l.specification, c.scatalog, c.id_norm, c.aguid, c.version, c.navigation, c.lastver, c.dxfcode from categories c, lngcat l where c.id_cat = l.id_cat and l.id_lang = {0} and c.id_cat in ({1}){2}", CInt(LocalLRS.Lang), idsql, If(verFilter > "", " and " & verFilter, "")))
            ' Returns with ca unchanged when the query fails.
            If idr Is Nothing Then Return
            While idr.Read
                Dim c As I_Category = ca.getNew
                fillcat(idr, c)
                cats.Add(c)
            End While
            _ClearIDR()
            ' The categories are added only after the reader is closed. Any duplicate handling is
            ' left to ca.Add.
            For Each c As I_Category In cats
                ca.Add(c)
            Next
        End Sub

        Friend Shared Sub getCatsFromTbl(ByVal tmp As String, ByVal ca As I_CatArray)
            ' An empty table name means no temporary table exists, so ca stays unchanged.
            If tmp <> "" Then fillcats("select d.id_cat from documents d, " & tmp & " tmp where tmp.id_doc = d.id_doc", ca)
        End Sub

        Friend Shared Sub guid_loadcats(ByVal tmp As String, ByVal ca As I_CatArray)
            ' Joins the temporary table on aguid rather than on id_doc.
            fillcats("select d.id_cat from documents d, " & tmp & " tmp where tmp.aguid = d.aguid", ca)
        End Sub

        ''' <summary>
        ''' The categories of the documents the filter finds.
        ''' </summary>
        Friend Shared Sub guid_cat_getcats(ByVal F As DBFilter, ByVal ca As I_CatArray, ByVal verFilter As String)
            ' ProcessFilter gives the name of a table of id_doc values, or "" when the filter
            ' yields none. That table is dropped once the categories are read.
            Dim tmp As String = New Filter.SQLFactory().ProcessFilter(F)
            If tmp = "" Then Return
            fillcats("select d.id_cat from documents d, " & tmp & " tmp where tmp.id_doc = d.id_doc", ca, verFilter)
            Administrative.DropTempTable(tmp)
        End Sub

        Friend Shared Sub guid_loadcatdocs(ByVal tmp As String, ByVal id_cat As Integer, ByVal da As I_SMAPDocArray)
            Dim sel As SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim doc As String = General.GetTblPrefixStr(TBLNames.documents)
            sel.header.Add("tmp", tmp)
            ' Selects documents whose aguid is listed in tmp and that belong to category id_cat.
            ' id_cat is concatenated as a number.
            sel.AddTerm("tmp.aguid = " & doc & ".aguid")
            sel.AddTerm(doc & ".id_cat = " & id_cat)
            ftlfilldocs(sel.ToString, da)
        End Sub

        Friend Shared Sub guid_loadcatdocsprops(ByVal tmp As String, ByVal id_cat As Integer, ByVal da As I_SMAPDocArray)
            ' Both queries take id_cat as {0} and join through documents on aguid, like
            ' guid_loadcatdocs.
            fillvals("select pv.id_doc, pv.id_prop, pv.numval, pv.strval, pv.prop_format from prop_vals pv, documents d, " & tmp & " tmp where tmp.aguid = d.aguid and d.id_doc = pv.id_doc and d.id_cat = {0}", "select i.id_doc, i.id_prop, i.minval, i.maxval, i.strval from int_vals i, documents d, " & tmp & " tmp where tmp.aguid = d.aguid and d.id_doc = i.id_doc and d.id_cat = {0}", da, id_cat)
        End Sub

        Friend Shared Function loadcatdocprops(ByVal id_cat As Integer, ByVal da As I_SMAPDocArray) As Boolean
            ' "{0}" is appended to each command text, so the category ID fills the end of both
            ' statements. The result is always True.
            fillvals(Commands.SelectCatDocProps & "{0}", Commands.SelectCatDocPropsINT & "{0}", da, id_cat)
            Return True
        End Function

        Friend Shared Sub removecategory(ByVal id As Integer)
            ' Dependent tables are cleared first and the category row last. Documents of the
            ' category are not touched here.
            For Each t As String In {"catdefault", "cats_prop", "lngcat", "categories"}
                ExecParams("delete from " & t & " where id_cat = {0}", id)
            Next
        End Sub

        ''' <summary>
        ''' The categories of c with all their subcategories; -1 in c gives every category.
        ''' </summary>
        Friend Shared Function getAllCats(ByVal c As CatListID) As CatListID
            Dim res As New CatListID
            Dim ds As New DataSet
            ' All categories are read once. The branches of the requested IDs are collected first,
            ' then every category is tested against them.
            RunSQLcmd("select id_cat, branch from categories", ds)
            Dim branches As New List(Of String)
            For Each r As DataRow In ds.Tables(0).Rows
                If c.Contains(CInt(r(0))) Then branches.Add(CStr(r(1)))
            Next
            For Each r As DataRow In ds.Tables(0).Rows
                Dim b As String = CStr(r(1))
                ' A branch is taken when it equals a requested branch or continues it after
                ' General.CATEGORY_SEPARATOR. For example, branch "A" selects "A" and "A" +
                ' separator + "B", but not "AB". -1 in c selects every row.
                If c.Contains(-1) OrElse branches.Any(Function(p) b = p OrElse b.StartsWith(p & General.CATEGORY_SEPARATOR)) Then res.Add(CInt(r(0)))
            Next
            Return res
        End Function

        Friend Shared Function cat_GetLastVersion(ByVal aguid As String) As Long
            ' -1 when no category has that GUID, because MAX over no rows gives NULL.
            Return CLng(FirstRcOr(-1, "select max(version) from categories where aguid = {0}", aguid))
        End Function

        Friend Shared Sub cat_UpdateLastVer(ByVal aguid As String)
            ' Sets lastver to 0 on every category row with that GUID, whatever its version.
            ExecParams("update categories set lastver = 0 where aguid = {0}", aguid)
        End Sub

#End Region

#Region "Property values"

        Friend Shared Function IsProcessProp(ByVal id_prop As Integer) As Boolean
            ' A missing property gives -1, so the result is False.
            Return CInt(FirstRcOr(-1, "select smap_type from properties where id_prop = {0}", id_prop)) = PROP_CLASS.PROCESS
        End Function

        Friend Shared Sub getIDSmtypbyGuid(ByVal aGUID As String, ByRef ID As Integer, ByRef SM As PROP_CLASS)
            ' ID is -1 when no property has that GUID; SM is then left as passed in.
            ID = -1
            fillReader("select id_prop, smap_type from properties where aguid = {0}", aGUID)
            If idr IsNot Nothing AndAlso idr.Read Then
                ID = CInt(idr(0))
                SM = CType(CInt(idr(1)), PROP_CLASS)
            End If
            _ClearIDR()
        End Sub

        Friend Shared Function getfirstvalue(ByVal cmd As String) As Double
            ' Throws on no row, through GetFirstRc, and on a NULL value, through CDbl.
            Return CDbl(GetFirstRc(cmd))
        End Function

        ''' <summary>
        ''' Reads the values of document idDoc into PA; a value PA holds already stays unless
        ''' overrideExisting.
        ''' </summary>
        Friend Shared Function getdocvals(ByVal idDoc As Long, ByVal PA As I_ValArray, ByVal overrideExisting As Boolean) As Boolean
            ' Reads values and intervals of the document. values(0), the document ID, is also
            ' stored as each value's ID_Doc.
            Return readvals(PA, overrideExisting, "select id_prop, numval, strval, prop_format from prop_vals where id_doc = {0}", "select id_prop, minval, maxval, strval from int_vals where id_doc = {0}", idDoc)
        End Function

        Friend Shared Function readdocprojprops(ByVal idDoc As Long, ByVal idProj As Long, ByVal PA As I_ValArray, ByVal overrideExisting As Boolean) As Boolean
            ' pc_prop_val has no format column, so a constant 0 fills the fourth column and
            ' readvals can treat both tables alike. There is no interval query.
            Return readvals(PA, overrideExisting, "select id_prop, numval, strval, 0 from pc_prop_val where id_doc = {0} and id_proj = {1}", Nothing, idDoc, idProj)
        End Function

        Private Shared Function readvals(ByVal PA As I_ValArray, ByVal overrideExisting As Boolean, ByVal sqlVals As String, ByVal sqlInts As String, ByVal ParamArray values() As Object) As Boolean
            ' The two queries are told apart by reference, with "sql Is sqlVals". A Nothing query
            ' is skipped.
            For Each sql As String In {sqlVals, sqlInts}
                If sql Is Nothing Then Continue For
                Dim ds As New DataSet
                ' A failed query returns False at once. Values already added from an earlier query
                ' stay in PA.
                If Not RunSQLcmd(sql, ds, values) Then Return False
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim id As Integer = CInt(r(0))
                    ' Example: PA already holds property 5. A row for 5 is skipped when
                    ' overrideExisting is False; otherwise the old entry is removed and replaced.
                    If PA.Contains(id) Then
                        If Not overrideExisting Then Continue For
                        PA.Remove(id)
                    End If
                    Dim v As I_Value = PA.getNew
                    v.ID_Prop = id
                    v.ID_Doc = CInt(values(0))
                    ' A NULL number becomes 0. For intervals, slot 0 takes minval and slot 1 takes
                    ' maxval.
                    v.SetNumVal(0, CDbl(If(IsDBNull(r(1)), 0, r(1))))
                    If sql Is sqlVals Then
                        v.StrVal = If(IsDBNull(r(2)), "", CStr(r(2)))
                        v.ValFormat = CType(CInt(r(3)), VAL_FORMAT)
                    Else
                        v.SetNumVal(1, CDbl(r(2)))
                        v.StrVal = If(IsDBNull(r(3)), "", CStr(r(3)))
                    End If
                    PA.Add(v)
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Writes a value of document id_doc: intervals go to int_vals, the others to prop_vals.
        ''' </summary>
        Friend Shared Sub AddValue(ByVal id_doc As Long, ByVal PV As PropValTwin, ByVal id_cat As Integer)
            ' The table is chosen by property kind: intervals store minimum and maximum, all other
            ' kinds store number, text and format.
            If PV.SmapTyp = PROP_CLASS.PROP_INTEGERVAL Then
                ExecParams("insert into int_vals (id_doc, id_prop, minval, maxval, strval) values ({0}, {1}, {2}, {3}, {4})", id_doc, PV.Id_prop, PV.numVal(0), PV.numVal(1), PV.strVal)
            Else
                ExecParams("insert into prop_vals (id_doc, id_prop, numval, strval, prop_format) values ({0}, {1}, {2}, {3}, {4})", id_doc, PV.Id_prop, PV.numVal(0), PV.strVal, CInt(PV.ValFormat))
            End If
            ' The change is recorded after the insert, with the category, document and property.
            Administrative.setCatChange1(id_cat, CInt(id_doc), PV.Id_prop, "", Administrative.CatChangeEnum.AddPropVal)
        End Sub

        Friend Shared Sub updateval(ByVal id_doc As Integer, ByVal PV As PropValTwin)
            ' Updates the existing row only. If the document has no row for this property, nothing
            ' changes, and no change record is written.
            If PV.SmapTyp = PROP_CLASS.PROP_INTEGERVAL Then
                ExecParams("update int_vals set minval = {0}, maxval = {1}, strval = {2} where id_doc = {3} and id_prop = {4}", PV.numVal(0), PV.numVal(1), PV.strVal, id_doc, PV.Id_prop)
            Else
                ExecParams("update prop_vals set numval = {0}, strval = {1}, prop_format = {2} where id_doc = {3} and id_prop = {4}", PV.numVal(0), PV.strVal, CInt(PV.ValFormat), id_doc, PV.Id_prop)
            End If
        End Sub

        Friend Shared Sub remove_doc_value(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal smaptyp As PROP_CLASS, ByVal id_cat As Integer)
            ' The change is recorded as UpdatePropVal before the row is deleted from the table
            ' matching the property kind.
            Administrative.setCatChange1(id_cat, id_doc, id_prop, "", Administrative.CatChangeEnum.UpdatePropVal)
            ExecParams("delete from " & If(smaptyp = PROP_CLASS.PROP_INTEGERVAL, "int_vals", "prop_vals") & " where id_doc = {0} and id_prop = {1}", id_doc, id_prop)
        End Sub

#End Region

#Region "Projects"

        ''' <summary>
        ''' The column order matches the indexes fillproj reads, 0 to 3. Callers append " where ..."
        ''' to this text.
        ''' </summary>
        Private Const ProjCols As String = "select id_proj, aguid, name, state from project"

        Private Shared Sub fillproj(ByVal r As IDataRecord, ByVal p As I_Project)
            p.Id_prj = CInt(r(0))
            p.GUID = CStr(r(1))
            p.Name = CStr(r(2))
            p.State = CType(CInt(r(3)), PROJECT_STATE)
        End Sub

        ''' <summary>
        ''' Same pattern as ftlfilldocs: rows are filled while reading, then added to pa after the
        ''' reader is closed. A failed query leaves pa unchanged.
        ''' </summary>
        Private Shared Sub readprojs(ByVal pa As I_PrjArray, ByVal sql As String, ByVal ParamArray values() As Object)
            Dim projs As New List(Of I_Project)
            fillReader(sql, values)
            If idr Is Nothing Then Return
            While idr.Read
                Dim p As I_Project = pa.getNew
                fillproj(idr, p)
                projs.Add(p)
            End While
            _ClearIDR()
            For Each p As I_Project In projs
                pa.Add(p)
            Next
        End Sub

        Friend Shared Sub AddProject(ByVal p As I_Project)
            ExecParams("insert into project (aguid, name, state) values ({0}, {1}, {2})", p.GUID, p.Name, CInt(p.State))
            ' The key is assigned by the database, so it is read back as the largest id_proj with
            ' this GUID. If several projects share the GUID, the newest one wins.
            p.Id_prj = CInt(FirstRcParams("select max(id_proj) from project where aguid = {0}", p.GUID))
        End Sub

        Friend Shared Function ReadProject(ByVal id_prj As Integer, ByVal p As I_Project) As Boolean
            Return readproj(p, ProjCols & " where id_proj = {0}", id_prj)
        End Function

        Friend Shared Function ReadProject(ByVal aGUID As String, ByVal p As I_Project) As Boolean
            Return readproj(p, ProjCols & " where aguid = {0}", aGUID)
        End Function

        Private Shared Function readproj(ByVal p As I_Project, ByVal sql As String, ByVal value As Object) As Boolean
            fillReader(sql, value)
            ' True only when a row was found. Only the first row fills p.
            Dim res As Boolean = idr IsNot Nothing AndAlso idr.Read
            If res Then fillproj(idr, p)
            _ClearIDR()
            Return res
        End Function

        Friend Shared Sub GetAllProjects(ByVal pa As I_PrjArray)
            readprojs(pa, ProjCols)
        End Sub

        Friend Shared Sub ReadDocProjs(ByVal id_doc As Integer, ByVal pa As I_PrjArray)
            ' Selects the projects the document is assigned to through proj_doc.
            readprojs(pa, ProjCols & " where id_proj in (select id_proj from proj_doc where id_doc = {0})", id_doc)
        End Sub

        ''' <summary>
        ''' The projects in state (any for ALL); unless showEmpty, only those holding a document of
        ''' table tmp.
        ''' </summary>
        Friend Shared Sub getProjWithState(ByVal tmp As String, ByVal pa As I_PrjArray, ByVal state As PROJECT_STATE, ByVal showEmpty As Boolean)
            ' {0} appears twice. When state is ALL, the second comparison holds for every row, so
            ' every project matches.
            Dim sql As String = ProjCols & " where (state = {0} or {0} = " & CInt(PROJECT_STATE.ALL) & ")"
            ' When tmp is "" or showEmpty is set, the projects are not limited to documents of
            ' tmp.
            If Not showEmpty AndAlso tmp <> "" Then sql &= " and id_proj in (select pd.id_proj from proj_doc pd, " & tmp & " tmp where tmp.id_doc = pd.id_doc)"
            readprojs(pa, sql, CInt(state))
        End Sub

        Friend Shared Function GetProjID(ByVal aguid As String) As Integer
            ' -1 when no project has that GUID.
            Return CInt(FirstRcOr(-1, "select id_proj from project where aguid = {0}", aguid))
        End Function

        Friend Shared Function IsDocInProject(ByVal id_doc As Integer, ByVal id_proj As Integer) As Boolean
            ' A failed count gives 0, so the document is then reported as not in the project.
            Return CInt(FirstRcOr(0, "select count(*) from proj_doc where id_doc = {0} and id_proj = {1}", id_doc, id_proj)) > 0
        End Function

        Friend Shared Sub ReadProjdocs(ByVal id_prj As Integer, ByVal da As I_SMAPDocArray)
            Dim sel As SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            sel.header.Add(TBLNames.ProjectsDoc)
            ' id_prj is concatenated as a number into the condition on the proj_doc table.
            sel.AddTerm(General.GetTblPrefixStr(TBLNames.ProjectsDoc) & ".id_proj = " & id_prj)
            ftlfilldocs(sel.ToString, da)
        End Sub

        Friend Shared Sub RemoveDocFromProject(ByVal id_doc As Integer, ByVal id_prj As Integer)
            ExecParams("delete from proj_doc where id_doc = {0} and id_proj = {1}", id_doc, id_prj)
            ' Also removes the document's values that belong to this project.
            ExecParams("delete from pc_prop_val where id_doc = {0} and id_proj = {1}", id_doc, id_prj)
        End Sub

        Friend Shared Sub RemoveProject(ByVal id_prj As Integer)
            ' Values and assignments are removed first, then the project row itself.
            For Each t As String In {"pc_prop_val", "pj_prop_val", "proj_doc", "project"}
                ExecParams("delete from " & t & " where id_proj = {0}", id_prj)
            Next
        End Sub

        ''' <summary>
        ''' The definitions of the properties project id_prj has values of.
        ''' </summary>
        Friend Shared Sub GetProjectProps(ByVal id_prj As Integer, ByVal pa As I_PrjPropArray)
            ' id_prj is concatenated as a number. Only properties that have a value in this
            ' project are read.
            readprojprops(pa, " and id_prop in (select id_prop from pj_prop_val where id_proj = " & id_prj & ")")
        End Sub

        Friend Shared Sub getAllprojprops(ByVal pa As I_PrjPropArray)
            readprojprops(pa, "")
        End Sub

        Private Shared Sub readprojprops(ByVal pa As I_PrjPropArray, ByVal cond As String)
            Dim props As New List(Of I_Property)
            ' Only visible properties of kind PROJECT or PROCESS are read; cond is appended as
            ' extra conditions.
            fillReader("select id_prop, aguid, smap_type, unitclass from properties where visible = 1 and smap_type in ({0}, {1})" & cond, CInt(PROP_CLASS.PROJECT), CInt(PROP_CLASS.PROCESS))
            If idr Is Nothing Then Return
            While idr.Read
                Dim p As I_Property = pa.getNew
                p.ID = CInt(idr(0))
                p.GUIDProp = CStr(idr(1))
                p.SmapType = CType(CInt(idr(2)), PROP_CLASS)
                p.UnitClass = CType(CInt(idr(3)), UNIT_CLASS)
                props.Add(p)
            End While
            _ClearIDR()
            ' Language names are filled only after the reader is closed, so propfilllangnames runs
            ' with no reader open on the shared command.
            For Each p As I_Property In props
                propfilllangnames(p)
                pa.Add(p)
            Next
        End Sub

        Friend Shared Function SynchronizePropProj(ByVal P As I_PrjProperty) As SYNCHRONIZE_CMD
            ' Project properties are synchronized the same way as custom properties.
            Return synchronizestdcustproperty(P)
        End Function

        ''' <summary>
        ''' The property values of project id_prj, as custom properties of P.
        ''' </summary>
        Friend Shared Sub ReadProjPropVals(ByVal id_prj As Integer, ByVal P As I_PropMan)
            Dim ds As New DataSet
            ' The property name in the current language serves as the key. The join skips
            ' properties with no name in that language, and a NULL value becomes "".
            RunSQLcmd("select l.name, v.strval from pj_prop_val v, lngprop l where l.id_prop = v.id_prop and l.id_lang = {0} and v.id_proj = {1}", ds, CInt(LocalLRS.Lang), id_prj)
            For Each r As DataRow In ds.Tables(0).Rows
                P.NewCustom(CStr(r(0)), If(IsDBNull(r(1)), "", CStr(r(1))))
            Next
        End Sub

        Friend Shared Sub ReadAllProjectPropVals(ByVal pa As I_PrjArray)
            ' Runs one query per project in pa.
            For Each p As I_Project In pa
                ReadProjPropVals(p.Id_prj, p.Properties)
            Next
        End Sub

        Friend Shared Sub getDocProjPropFromTbl(ByVal tmp As String, ByVal da As I_SMAPDocArray, ByVal id_prj As Integer)
            ' The format is a constant 0, and no interval query is given, because project values
            ' have no interval table.
            fillvals("select v.id_doc, v.id_prop, v.numval, v.strval, 0 from pc_prop_val v, " & tmp & " tmp where tmp.id_doc = v.id_doc and v.id_proj = {0}", Nothing, da, id_prj)
        End Sub

        Friend Shared Function IsPropValUniquePROJ(ByVal id As Integer, ByVal id_prj As Integer, ByVal value As String) As Boolean
            ' The project's own row is excluded, so saving a project's current value again still
            ' counts as unique. A failed count also gives True.
            Return CInt(FirstRcOr(0, "select count(*) from pj_prop_val where id_prop = {0} and strval = {1} and id_proj <> {2}", id, value, id_prj)) = 0
        End Function

        Friend Shared Function IsPropValUniquePROC(ByVal id_doc As Integer, ByVal id As Integer, ByVal id_prj As Integer, ByVal value As String) As Boolean
            ' Checks within one project, excluding the document itself. A failed count gives True.
            Return CInt(FirstRcOr(0, "select count(*) from pc_prop_val where id_prop = {0} and strval = {1} and id_proj = {2} and id_doc <> {3}", id, value, id_prj, id_doc)) = 0
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A query that was to give a row gave none.
    ''' </summary>
    Public Class DBNoRowException
        Inherits Exception

        ''' <summary>
        ''' The message is the SQL text, so a log shows which statement gave no row.
        ''' </summary>
        Public Sub New(ByVal sql As String)
            MyBase.New(sql)
        End Sub
    End Class

End Namespace
