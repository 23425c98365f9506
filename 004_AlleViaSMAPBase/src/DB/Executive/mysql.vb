Imports System.ComponentModel
Imports MySql.Data.MySqlClient
Imports AlleVia.SMAP.Base.DB
Imports MySql.Data

Namespace DB.Executive
''' <summary>
''' Shared-only helper around one MySQL connection, command and adapter that init builds. The
''' private constructor means no instance is ever created, and every member is called through the
''' class.
''' </summary>
Friend Class mysql
#Region "Public Variables & Proeprties"
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Set to True only at the end of a successful init. Any of the handlers wired in isok sets it
    ''' back to False.
    ''' </summary>
    Private Shared b_isok As Boolean = False
    ''' <summary>
    ''' Makes sure the three Administrative handlers are attached only once per process.
    ''' </summary>
    Private Shared b_handler As Boolean = False
    ''' <summary>
    ''' The first read subscribes to the Administrative events, so no invalidation can happen before
    ''' isok has been read at least once. After that, a context change with recreate, new DB info or
    ''' a new empty DB makes this return False until init runs again.
    ''' </summary>
    Public Shared ReadOnly Property isok() As Boolean
        Get
            If Not b_handler Then
                AddHandler Administrative.DBContextChanged, AddressOf ondbcontextchange
                AddHandler Administrative.NewDBInfo, AddressOf newdbinfo
                AddHandler Administrative.NewEmptyDB, AddressOf newdbinfo
                b_handler = True
            End If
            Return b_isok
        End Get
    End Property
    ''' <summary>
    ''' With recreate False the current connection stays valid and the flag is left untouched.
    ''' </summary>
    Public Shared Sub ondbcontextchange(recreate As Boolean)
        If recreate Then
            b_isok = False
        End If
    End Sub
    ''' <summary>
    ''' Handles both NewDBInfo and NewEmptyDB, because both point the layer at a database the open
    ''' connection was not made for.
    ''' </summary>
    Public Shared Sub newdbinfo()
        b_isok = False
    End Sub
#End Region
#Region "Init"
    Public Shared Sub init()
        ' Each teardown step has its own Try, so a failing Close still lets Dispose run on the
        ' connection and on the command.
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

        Try
            mycmd = New MySqlCommand()
            myadapt = New MySqlDataAdapter()
            ' getconn returns an already opened connection, so an unreachable server fails here
            ' and is rethrown below as DBCannotConnectException.
            myconn = getconn()
            mycmd.Connection = myconn
            ' -1 means the version row could not be read. The swallowed exception leaves it at -1,
            ' and that value is accepted, so a database without dbconfig still connects.
            Dim ver As Integer = -1
            Try
                ver = CInt(GetFirstRc("select version from dbconfig"))
            Catch ex As Exception
            End Try
            ' Only -1, 10000 and 9500 pass. For example, a stored 9000 throws
            ' DBWrongVersionException carrying "9000".
            If ver <> -1 AndAlso ver <> 10000 And ver <> 9500 Then
                Throw New DBWrongVersionException(ver.ToString())
            End If
            b_isok = True
        Catch ex As DBWrongVersionException
            Throw
        Catch ex As Exception
            Throw New DBCannotConnectException(ex.Message)
        End Try
        ' Runs outside the Try after b_isok is already True, so anything it throws reaches the
        ' caller unwrapped.
        Administrative.TestLRSLangSupport()
    End Sub
    ''' <summary>
    ''' Builds the string from the current Administrative.DBInfo and the Settings credentials. The
    ''' caller owns the returned open connection.
    ''' </summary>
    Private Shared Function getconn() As MySqlConnection

        Dim conn As New MySqlConnection(String.Format("database={0};data source={1};user id={2};password={3};SslMode=None", Administrative.DBInfo.DBName, Administrative.DBInfo.Server, Settings.DBServerUser, Settings.DBServerPwd))
        conn.Open()
        Return conn

    End Function
#End Region
#Region "Maintenance"
    ''' <summary>
    ''' Gathers every id_prop that has a value in prop_vals or int_vals, then removes each visible
    ''' property of smap_type 10, 20, 400 or 30 that has no value in either table. Returns how many
    ''' were removed.
    ''' </summary>
    Friend Shared Function cleanproperties() As Integer
        Dim ds As New DataSet
        Dim asql As String
        ' "limit 0" copies only the column shape. "if not exists" lets a second call in the same
        ' session reuse the table, which is why it is truncated next.
        asql = "create temporary table  if not exists a " &
                " select distinct id_prop from prop_vals limit 0"
        ExecQuery(asql)

        asql = "truncate table a"
        ExecQuery(asql)

        asql = "insert into a select distinct id_prop from prop_vals"
        ExecQuery(asql)

        ' Ids present in both value tables are inserted twice. That is harmless, because the left
        ' join only tests whether a match exists.
        asql = "insert into a select distinct id_prop from int_vals"
        ExecQuery(asql)

        RunSQLcmd(" select  pr.id_prop from properties pr" &
                  " left join a on a.id_prop=pr.id_prop " &
                  " where a.id_prop is null and pr.visible=1" &
                  String.Format(" and pr.smap_type in ({0},{1},{2},{3}) ", 10, 20, 400, 30), ds)
        Try
            Dim i As Integer
            With ds.Tables(0)
                For i = 0 To .Rows.Count - 1
                    remove_property(CInt(.Rows(i)("id_prop")))
                Next
            End With
            ' After the loop i equals Rows.Count: 3 rows give 3, and no rows give 0. Any
            ' exception, including one from remove_property partway through, returns 0, while the
            ' removals already done stay done.
            cleanproperties = i
        Catch
            cleanproperties = 0
        End Try
    End Function
#End Region
#Region "Filter"
    ''' <summary>
    ''' Copies one page of ids from tbl into a new temp table, fills da from it, and returns the
    ''' temp table name.
    ''' </summary>
    Public Shared Function pg_loaddatabylimit(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmptbl As String
        tmptbl = pg_preparetmptable(tbl, lfrom, lcnt)
        BaseDB.pg_filldoc(tmptbl, da)
        Return tmptbl
    End Function
    ''' <summary>
    ''' "limit lfrom, lcnt" is MySQL offset then count: lfrom=20 and lcnt=10 select rows 21 to 30.
    ''' No order is set in this select.
    ''' </summary>
    Private Shared Function pg_preparetmptable(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmptbl As String
        Dim Sql As String
        Dim ss As SQLSelect
        tmptbl = Administrative.CreateNewTempTable("id_doc integer")
        ss = New SQLSelect
        ss.sel = "DISTINCT tmp.id_doc"
        ss.header.Add("tmp", tbl)
        ss.postselect = "limit " & lfrom & ", " & lcnt
        Sql = "insert into " & tmptbl & "  " & ss.ToString
        ExecQuery(Sql)
        Return tmptbl
    End Function
    ''' <summary>
    ''' Same paging as pg_loaddatabylimit, but the page is ordered by a document attribute first.
    ''' </summary>
    Public Shared Function pg_loaddatabylimitdoc(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer, ByVal fltdocatt As DOCATTRIB) As String
        Dim tmptbl As String
        tmptbl = pg_preparetmptabledoc(tbl, lfrom, lcnt, fltdocatt)
        BaseDB.pg_filldoc(tmptbl, da)
        Return tmptbl
    End Function
    Private Shared Function pg_preparetmptabledoc(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer, ByVal fltdocatt As DOCATTRIB) As String
        Dim tmptbl As String
        Dim Sql As String
        Dim ss As SQLSelect
        tmptbl = Administrative.CreateNewTempTable("id_doc integer")
        ss = DocSQLSelect.CreateSelect(fltdocatt)
        ss.sel = "DISTINCT tmp.id_doc"
        ss.header.Add("tmp", tbl)
        ' filename lives in the language table lngdoc, while every other attribute is ordered
        ' through the documents table.
        If (fltdocatt = DOCATTRIB.filename) Then
            ss.order = General.GetTblPrefixStr(TBLNames.lngdoc) & "." & fltdocatt.ToString
        Else
            ss.order = General.GetTblPrefixStr(TBLNames.documents) & "." & fltdocatt.ToString
        End If
        ' Joins the paged ids to documents so the order column selected by
        ' DocSQLSelect.CreateSelect applies to them.
        ss.AddTerm("tmp.id_doc=" & General.GetTblPrefixStr(TBLNames.documents) & ".id_doc")
        ss.postselect = "limit " & lfrom & ", " & lcnt
        Sql = "insert into " & tmptbl & "  " & ss.ToString
        ExecQuery(Sql)
        Return tmptbl
    End Function
    ''' <summary>
    ''' Builds a sort table keyed by id_doc with a sort column that is double when bnum is set and
    ''' varchar(255) otherwise. Only documents in tbl that have a value for id_prop get a row,
    ''' because of the inner join.
    ''' </summary>
    Public Shared Function pg_loadsorttableproponly(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String
        Dim tmptbl, Sql As String
        Dim ss As SQLSelect
        Dim stbl As String
        ' The insert below has no column list, so the select must yield id_doc first and the sort
        ' value second.
        tmptbl = Administrative.CreateNewTempTable("id_doc integer primary key, " & _
                            "sort " & CStr(IIf(bnum, "double", "varchar(255)")))
        ' The index on sort serves the later "order by sort" paging.
        Sql = "create index isort on " & tmptbl & " (sort)"
        ExecQuery(Sql)
        ss = New SQLSelect
        stbl = IIf(binterval, General.GetTblPrefixStr(TBLNames.int_vals), General.GetTblPrefixStr(TBLNames.prop_vals))
        ss.header.Add("tmp", tbl)
        If Not binterval Then
            ss.header.Add(TBLNames.prop_vals)
            ss.sel = "DISTINCT tmp.id_doc, " & stbl & "." & IIf(bnum, "numval", "strval")
            ss.AddTerm("tmp.id_doc=" & stbl & ".id_doc")
            ss.AddTerm(stbl & ".id_prop=" & id_prop)
            ss.order = stbl & "." & IIf(bnum, "numval", "strval")
        Else
            ss.header.Add(TBLNames.int_vals)
            ss.sel = "DISTINCT tmp.id_doc, " & stbl & ".minval"
            ss.AddTerm("tmp.id_doc=" & stbl & ".id_doc")
            ss.AddTerm(stbl & ".id_prop=" & id_prop)
            ss.order = stbl & ".minval"
        End If
        Sql = " insert into " & tmptbl & " " & ss.ToString
        ExecQuery(Sql)
        Return tmptbl
    End Function
    ''' <summary>
    ''' Property-only sort tables are paged exactly like plain id tables.
    ''' </summary>
    Public Shared Function pg_loaddatabylimitproponly(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Return pg_loaddatabylimit(tbl, da, lfrom, lcnt)
    End Function
    ''' <summary>
    ''' Unlike pg_loadsorttableproponly, every document in tbl gets a row. Those without a value for
    ''' id_prop keep a NULL sort.
    ''' </summary>
    Public Shared Function pg_loadsorttablepropall(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String
        Dim tmptbl, Sql, sqlup As String
        tmptbl = Administrative.CreateNewTempTable("id_doc integer primary key, " & _
                            "sort " & CStr(IIf(bnum, "double", "varchar(255)")))
        Sql = "create index isort on " & tmptbl & " (sort)"
        ExecQuery(Sql)
        Sql = String.Format("insert into {0} (id_doc) select DISTINCT id_doc from {1} ", tmptbl, tbl)
        ExecQuery(Sql)
        ' Multi-table UPDATE join. For example, id_prop=7 with bnum and no interval copies
        ' prop_vals.numval into sort for each matching id_doc.
        sqlup = String.Format("update {0} tmp,{1} val set tmp.sort=val.{2} where tmp.id_doc=val.id_doc and val.id_prop={3}",
                                          tmptbl,
                                          IIf(binterval, TBLNames.int_vals.ToString, TBLNames.prop_vals.ToString),
                                          IIf(binterval, "minval", IIf(bnum, "numval", "strval")),
                                          id_prop)
        ExecQuery(sqlup)
        Return tmptbl
    End Function
    Public Shared Function pg_loaddatabylimitpropall(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmptbl As String
        tmptbl = pg_preparetmptablepropall(tbl, lfrom, lcnt)
        BaseDB.pg_filldoc(tmptbl, da)
        Return tmptbl
    End Function
    ''' <summary>
    ''' Pages a sort table built by pg_loadsorttablepropall. In MySQL ascending order, rows whose
    ''' sort is NULL come first.
    ''' </summary>
    Private Shared Function pg_preparetmptablepropall(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmptbl As String
        Dim Sql As String
        Dim ss As SQLSelect
        tmptbl = Administrative.CreateNewTempTable("id_doc integer")
        ss = New SQLSelect
        ss.sel = "tmp.id_doc"
        ss.header.Add("tmp", tbl)
        ss.order = "sort"
        ss.postselect = "limit " & lfrom & ", " & lcnt
        Sql = "insert into " & tmptbl & "  " & ss.ToString
        ExecQuery(Sql)
        Return tmptbl
    End Function
#End Region
#Region "Utility"
    ''' <summary>
    ''' Doubles backslashes and single quotes for use inside a single-quoted MySQL literal, so it's
    ''' becomes it''s. Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function sqlstr(ByVal s As String) As String
        If s Is Nothing Then Return s
        Return s.Replace("\", "\\").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Walks initv position by position. Where origtempl has '?', it emits [0-9]{1} for a digit and
    ''' [a-z]{1} for a lower- or upper-case letter; elsewhere it copies the template character.
    ''' Template "AB??" with init "AB1x" gives "AB[0-9]{1}[a-z]{1}". origtempl must be at least as
    ''' long as initv, and other characters under '?' add nothing.
    ''' </summary>
    Private Shared Function makeregexp(ByVal initv As String, ByVal origtempl As String) As String
        Dim i As Integer
        Dim rgx As String
        rgx = Nothing
        For i = 0 To initv.Length - 1
            If origtempl(i) = "?" Then
                If Char.IsLower(initv(i)) Then
                    rgx = rgx & "[a-z]{1}"
                End If
                If Char.IsUpper(initv(i)) Then
                    rgx = rgx & "[a-z]{1}"
                End If
                If Char.IsNumber(initv(i)) Then
                    rgx = rgx & "[0-9]{1}"
                End If
            Else
                rgx = rgx & origtempl(i)
            End If
        Next
        Return rgx
    End Function
    ''' <summary>
    ''' Returns the greatest filename among documents with id_cat&lt;=0 that match the anchored
    ''' pattern, or "#" if the lookup throws.
    ''' </summary>
    Public Shared Function gener_get_maxname(ByVal template As String, ByVal init As String) As String
        Dim gmx, lmx As String
        lmx = "select max(filename) from documents where id_cat<=0 and "
        lmx = lmx & " filename regexp '^" & sqlstr(makeregexp(init, template)) & "$' "
        Try
            gmx = CStr(BaseDB.GetFirstRc(lmx))
        Catch
            gmx = "#"
        End Try
        Return gmx
    End Function

#End Region
#Region "DB Maintenance"
    ''' <summary>
    ''' The name is always prefixed: "demo" becomes xsmp95_demo. After the script runs, the session
    ''' switches back to the configured database whether or not the tables were created.
    ''' </summary>
    Public Shared Function createdatabase(ByVal sname As String, ByVal path As String) As Boolean
        Dim Sql As String

        sname = "xsmp95_" & sname
        Sql = "create database  " & sname
        If Not ExecQuery(Sql) Then
            Return False
        Else
            Sql = "use " & sname
            ExecQuery(Sql)
            Dim ok As Boolean = createtables(path)
            Sql = "use " & Administrative.DBInfo.DBName
            ExecQuery(Sql)
            Return ok
        End If
    End Function
    ''' <summary>
    ''' Reads mysql.script from path, strips comments and splits on every ';', including any inside
    ''' literals. Empty pieces are dropped.
    ''' </summary>
    Public Shared Function generatecreatedbsrcipt(ByVal path As String) As String()
        Dim creator As String
        Dim pt As String
        Dim sr As System.IO.StreamReader

        pt = FileServer.BuildPath(path, "mysql.script")
        sr = New System.IO.StreamReader(pt)
        creator = sr.ReadToEnd
        sr.Close()
        Return removeComments(creator).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

    End Function
    ''' <summary>
    ''' Block comments are deleted. A line comment up to its line break becomes a single newline, so
    ''' statements on the following lines stay separated. Singleline lets a block comment span
    ''' several lines.
    ''' </summary>
    Private Shared Function removeComments(ByVal s As String) As String
        Dim pattern1 As String = "/\*(.*?)\*/"
        Dim pattern2 As String = "//(.*?)\r?\n"
        Return System.Text.RegularExpressions.Regex.Replace(s, (pattern1 + ("|" + pattern2)), Function(x)
                                                                                                     If (x.Value.StartsWith("/*") Or x.Value.StartsWith("//")) Then
                                                                                                         Return If(x.Value.StartsWith("//"), Environment.NewLine, "")
                                                                                                     Else
                                                                                                         Return x.Value
                                                                                                     End If
                                                                                                 End Function, System.Text.RegularExpressions.RegexOptions.Singleline)
    End Function
    ''' <summary>
    ''' Stops at the first failing statement and leaves the statements already run in place.
    ''' </summary>
    Public Shared Function createtables(ByVal path As String) As Boolean
        Dim Sql As String
        Dim q() As String

        Administrative.TestConn()

        q = generatecreatedbsrcipt(path)
        For Each Sql In q
            If Not ExecQuery(Sql) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Uses the shared mycmd directly so the error text can be handed back, which means init must
    ''' have run first. The inner exception's message is preferred, and the nested Catch falls back
    ''' when InnerException is Nothing.
    ''' </summary>
    Public Shared Function dropdatabase(ByVal sname As String, ByRef errstr As String) As Boolean
        Dim Sql As String
        Sql = "drop database " & sname
        mycmd.CommandText = Sql
        Try
            mycmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Try
                errstr = ex.InnerException.Message
            Catch
                errstr = ex.Message
            End Try
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Temporary tables belong to the connection that made them, so they are visible only through
    ''' myconn.
    ''' </summary>
    Public Shared Sub createtemptable(ByVal table As String, ByVal params As String)
        Dim Sql As String
        Sql = "create temporary table " & table & " ( " & params & " )"
        ExecQuery(Sql)
    End Sub
    Public Shared Sub droptemptable(ByVal table As String)
        Dim Sql As String
        Sql = "drop temporary table " & table
        ExecQuery(Sql)
    End Sub
    ''' <summary>
    ''' Each call opens a fresh connection separate from myconn, so temp tables made through this
    ''' class are not visible to it. The caller owns both the command and the connection.
    ''' </summary>
    Friend Shared Function getcommand() As IDbCommand
        Return New MySqlCommand With {.Connection = getconn()}
    End Function

#End Region
#Region "EDS"
    ''' <summary>
    ''' Loads the guids into a temp table and joins them to documents, categories and the
    ''' current-language lngdoc, with an optional branch filter. Returns a rows-by-columns string
    ''' array of the nine selected columns.
    ''' </summary>
    Friend Shared Function edsgetdocs(ga() As String, _
                               cats() As String, _
                               ByVal orderby As String) As String(,)
        Dim bu As String
        Dim sql As String
        Dim ds As DataSet
        Dim di As DataTable
        Dim ret As String(,)
        ' aguid is the primary key, so duplicate guids in ga collide on insert.
        bu = Administrative.CreateNewTempTable("aguid char(32) primary key")
        For Each s As String In ga
            sql = "insert into " & bu & " values( '" & sqlstr(s) & "' )"
            ExecQuery(sql)
        Next
        sql = "select doc.id_doc, doc.aguid, doc.filepath, doc.sourcefilepath, " & _
                            "l.partname as partname, " & _
                            "doc.priority, doc.status, {0}.branch,cat.id_norm "
        ' branch is read from categories in the default language and from lngcat otherwise. lngcat
        ' is joined and filtered only in that second case.
        sql = String.Format(sql, IIf(LocalLRS.Lang = Settings.DefaultLanguage, "cat", "lc"))
        sql = sql & _
                            "from categories cat ,documents doc , lngdoc l, " & bu & " tmp "
        If LocalLRS.Lang <> Settings.DefaultLanguage Then
            sql = sql & " ,lngcat lc "
        End If
        sql = sql & _
                            " WHERE cat.id_cat = doc.id_cat and l.id_doc=doc.id_doc and l.id_lang=" & CInt(LocalLRS.Lang)
        If LocalLRS.Lang <> Settings.DefaultLanguage Then
            sql = sql & " AND lc.id_cat = doc.id_cat AND lc.id_lang=" & CInt(LocalLRS.Lang)
        End If
        sql = sql & _
                            " AND tmp.aguid=doc.aguid "

        ' cats {"a","b"} add "AND ( (cat.branch like '%a%' ) or (cat.branch like '%b%' ) )".
        ' sqlstr leaves % and _ untouched, so they act as wildcards. Nothing or an empty array
        ' adds no filter.
        If Not (cats Is Nothing) Then
            If cats.Length > 0 Then
                sql = sql & " AND ("
                For index = 0 To cats.Length - 1
                    sql = sql & String.Format(" (cat.branch like '%{0}%' )", sqlstr(cats(index)))
                    If index < (cats.Length - 1) Then
                        sql = sql & " or "
                    End If
                Next
                sql = sql & " ) "
            End If
        End If
        ' orderby is appended as raw SQL. A Nothing value compares equal to "" in Visual Basic, so
        ' it also skips the clause.
        If orderby <> "" Then
            sql = sql & " order by " & orderby
        End If
        ds = New DataSet

        RunSQLcmd(sql, ds)

        ' The guid table is dropped before the results are read, since they are already in ds.
        Administrative.DropTempTable(bu)

        If ds.Tables.Count = 0 Then
            ' Empty results still give a 0 by 9 array, matching the nine selected columns.
            Return CType(Array.CreateInstance(GetType(String), 0, 9), String(,))
        Else
            If ds.Tables(0).Rows.Count = 0 Then
                Return CType(Array.CreateInstance(GetType(String), 0, 9), String(,))
            Else
                di = ds.Tables(0)
                ' The column count is taken from the first row. ToString turns DBNull values into
                ' "".
                ret = CType(Array.CreateInstance(GetType(String), di.Rows.Count, di.Rows(0).ItemArray.Length), String(,))
                For rw = 0 To di.Rows.Count - 1
                    For cl = 0 To di.Rows(0).ItemArray.Length - 1
                        ret(rw, cl) = di.Rows(rw).Item(cl).ToString
                    Next
                Next
                di = Nothing
                Return ret
            End If
        End If

    End Function
#End Region

#Region "Tmp"
    ''' <summary>
    ''' For each property id, inserts the documents that pass glFiltr and catf and have no value for
    ''' that property; process properties are checked in pc_prop_val instead. Only documents with at
    ''' least one prop_vals row can appear, since the outer select reads prop_vals.
    ''' </summary>
    Friend Shared Function flt_GetEmtyDoc(ByVal id_props As IDSet, _
                                               ByVal bAND As Boolean, _
                                               ByVal glFiltr As SQLSelect, _
                                               ByVal catf As SQLSelect) As String
        Dim filtr As SQLSelect
        Dim tmp, rettmp As String
        Dim i As Integer
        Dim s As String
        tmp = Administrative.CreateNewTempTable("id_doc integer")
        filtr = New SQLSelect
        For Each i In id_props
            filtr.header.AddFrom(glFiltr)
            filtr.header.AddFrom(catf)
            filtr.AddTermFrom(glFiltr)
            filtr.AddTermFrom(catf)
            filtr.header.Add(TBLNames.prop_vals)
            filtr.sel = "DISTINCT " & General.GetTblPrefixStr(TBLNames.prop_vals) & ".id_doc"
            If Not IsProcessProp(i) Then
                filtr.AddTerm(String.Format("{0}.id_doc NOT IN (SELECT id_doc FROM prop_vals {0} where {0}.id_prop={1})", _
                                                     General.GetTblPrefixStr(TBLNames.prop_vals), _
                                                     i))
            Else
                filtr.AddTerm(String.Format("{0}.id_doc NOT IN (SELECT id_doc FROM pc_prop_val {0} where {0}.id_prop={1})", General.GetTblPrefixStr(TBLNames.prop_vals), i))
            End If
            s = "INSERT INTO " & tmp & " " & filtr.ToString
            ExecQuery(s)
            ' Clear resets the select, which is why the headers and terms are added again at the
            ' top of every pass.
            filtr.Clear()
        Next
        ' DISTINCT puts a document in tmp at most once per property, so a count equal to
        ' id_props.Count means it lacks every one. With 3 properties, a document inserted in all 3
        ' passes is kept. One property, or bAND False, returns the union table as is.
        If bAND And id_props.Count > 1 Then
            rettmp = Administrative.CreateNewTempTable("id_doc integer")
            s = "INSERT INTO " & rettmp & " " & "select id_doc from " & tmp & " group by id_doc " & _
                "having count(id_doc)=" & id_props.Count
            ExecQuery(s)
            Administrative.DropTempTable(tmp)
            Return rettmp
        Else
            Return tmp
        End If
    End Function
    ''' <summary>
    ''' Counts distinct ids in a temp table. -1 on any failure keeps errors apart from a genuine 0.
    ''' </summary>
    Friend Shared Function tmpcount(tmp As String) As Integer
        Try
            Return CInt(GetFirstRc("SELECT count(distinct id_doc) FROM " & tmp))
        Catch ex As Exception
            Return -1
        End Try
    End Function

#End Region
End Class
End Namespace
