Namespace DB.Executive
''' <summary>
''' Shared-only helper for the Oracle path. The flag b_isok records whether init last completed. The
''' event handlers attached in isok clear that flag whenever the database info or context changes,
''' which tells callers to run init again.
''' </summary>
Friend Class oracle

    ''' <summary>
    ''' The private constructor prevents instances, so every member is reached through the class
    ''' name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Set to True only at the end of a successful init. newdbinfo and ondbcontextchange(True)
    ''' reset it to False.
    ''' </summary>
    Private Shared b_isok As Boolean = False
    ''' <summary>
    ''' Guards the AddHandler calls in isok so that each of the three events is subscribed once, not
    ''' on every read.
    ''' </summary>
    Private Shared b_handler As Boolean = False
    Private Shared firstConnect As Integer = 0

    ''' <summary>
    ''' Subscription happens lazily, on the first read of isok. Events raised before that read reach
    ''' no handler here, which is harmless because b_isok starts as False.
    ''' </summary>
    Public Shared ReadOnly Property isok() As Boolean
        Get
            If Not b_handler Then
                AddHandler AlleVia.SMAP.Base.DB.Administrative.DBContextChanged, AddressOf ondbcontextchange
                AddHandler AlleVia.SMAP.Base.DB.Administrative.NewDBInfo, AddressOf newdbinfo
                ' NewEmptyDB is routed to the same handler as NewDBInfo, so both invalidate the
                ' connection state in the same way.
                AddHandler AlleVia.SMAP.Base.DB.Administrative.NewEmptyDB, AddressOf newdbinfo
                b_handler = True
            End If
            Return b_isok
        End Get
    End Property

    ''' <summary>
    ''' Only a context change that requests recreation invalidates the state. With recreate False,
    ''' b_isok keeps its value.
    ''' </summary>
    Public Shared Sub ondbcontextchange(recreate As Boolean)
        If recreate = True Then
            b_isok = False
        End If
    End Sub

    Public Shared Sub newdbinfo()
        b_isok = False
    End Sub

    ''' <summary>
    ''' Tears down the previous connection, command and adapter, then builds new ones and checks the
    ''' schema version. b_isok becomes True only if every step succeeds. A wrong version surfaces as
    ''' DBWrongVersionException, and any other failure as DBCannotConnectException.
    ''' </summary>
    Public Shared Sub init()
        Try
            ' Each teardown step has its own empty Catch. On the first call these objects may be
            ' Nothing, and a failure in one step must not skip the others.
            myconn.Close()
        Catch
        End Try
        Try
            myconn.Dispose()
        Catch
        End Try
        Try
            mycmd.Dispose()
        Catch
        End Try
        myadapt = Nothing
        ' Forces a collection and waits for finalizers, so the released objects are finalized
        ' before new ones are created.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Try
            mycmd = New ORASmapCommand()
            myadapt = New ORASmapDataAdapter()
            ' getconn as written always throws. Control therefore goes to the generic Catch, init
            ' raises DBCannotConnectException carrying that message, and b_isok stays False.
            myconn = getconn()
            mycmd.Connection = myconn
            ' -1 means the version is unknown. If the dbconfig query fails, the error is swallowed
            ' and the version check below is skipped.
            Dim oldver As Integer = -1
            Try
                oldver = GetFirstRc("select version from dbconfig")
            Catch ex As Exception

            End Try
            ' Only the versions 10000 and 9500 are accepted. For example, a stored version of 9000
            ' raises DBWrongVersionException("9000"), while -1 passes.
            If oldver <> -1 AndAlso (Not (oldver = 10000) And Not (oldver = 9500)) Then
                Throw New DBWrongVersionException(oldver.ToString())
            End If
            b_isok = True
        Catch ex As DBWrongVersionException
            Throw
        Catch ex As Exception
            Throw New DBCannotConnectException(ex.Message)
        End Try
        ' Reached only when the Try block completed, because both Catch blocks rethrow.
        Administrative.TestLRSLangSupport()

    End Sub

    Private Shared Function getconn() As OracleClient.OracleConnection
        Throw New Exception("Oracle no longer supported")
    End Function

    ''' <summary>
    ''' Returns the greatest filename, by string comparison, among documents with id_cat &lt;= 0
    ''' whose name matches the pattern built from template and init. Any error yields "#".
    ''' </summary>
    Public Shared Function gener_get_maxname(ByVal template As String, ByVal init As String) As String
        Dim mySQL As String
        mySQL = "select max(filename) from documents where id_cat<=0 and  "
        ' Single quotes in the pattern are doubled so that it can sit inside the SQL string
        ' literal.
        mySQL = mySQL + " REGEXP_LIKE(filename, '" + makeregexp(init, template).Replace("'", "''") + "')"

        Try
            gener_get_maxname = GetFirstRc(mySQL)

        Catch
            gener_get_maxname = "#"
        End Try
    End Function

    ''' <summary>
    ''' Builds an anchored POSIX-class pattern. Each "?" in origtempl takes the kind of character
    ''' found at the same position in initv. Consecutive letters, or consecutive digits, merge into
    ''' one class with a count, and every other template character is copied literally. Example:
    ''' template "AB??-??" with initv "ABx1-23" gives
    ''' "^AB[[:alpha:]]{1}[[:digit:]]{1}-[[:digit:]]{2}$". origtempl must be at least as long as
    ''' initv, and template characters beyond initv's length are ignored.
    ''' </summary>
    Protected Shared Function makeregexp(ByVal initv As String, ByVal origtempl As String) As String
        Dim i As Integer
        Dim retstr As String = "^"
        Dim letlast As Boolean?
        Dim numlast As Boolean?

        For i = 0 To initv.Length - 1
            ' At a "?" position, a character in initv that is neither a letter nor a digit adds
            ' nothing and leaves the current run open.
            If origtempl(i) = "?" Then
                If Char.IsLower(initv(i)) Then
                    If Not letlast.HasValue Then
                        ' The first letter of a run opens a new class with a count of 1.
                        retstr &= "[[:alpha:]]{1}"
                    Else
                        ' A later letter in the same run raises the count of the last {n} in
                        ' retstr, which is the one this run added.
                        IncrementOraRegexValue(retstr)
                    End If
                    letlast = True
                    numlast = Nothing
                End If
                If Char.IsUpper(initv(i)) Then
                    If Not letlast.HasValue Then
                        retstr &= "[[:alpha:]]{1}"
                    Else
                        IncrementOraRegexValue(retstr)
                    End If
                    letlast = True
                    numlast = Nothing
                End If
                If Char.IsNumber(initv(i)) Then
                    If Not numlast.HasValue Then
                        retstr &= "[[:digit:]]{1}"
                    Else
                        IncrementOraRegexValue(retstr)
                    End If

                    ' A digit ends any letter run, so a following letter starts a fresh alpha
                    ' class.
                    letlast = Nothing
                    numlast = True
                End If
            Else
                ' A literal template character ends both kinds of run.
                retstr &= origtempl(i)
                letlast = Nothing
                numlast = Nothing
            End If
        Next
        retstr &= "$"
        Return retstr
    End Function

    ''' <summary>
    ''' RightToLeft makes Match return the rightmost "{digits}" group, which is the count most
    ''' recently appended by makeregexp.
    ''' </summary>
    Private Shared g_oraGeneratorRegex As New System.Text.RegularExpressions.Regex("(?<FoundValue>((\{)\d+(\})))", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Compiled Or Text.RegularExpressions.RegexOptions.RightToLeft)

    ''' <summary>
    ''' Rewrites the last "{n}" in s as "{n+1}". For example, "^[[:alpha:]]{2}" becomes
    ''' "^[[:alpha:]]{3}". If s contains no such group, it is left unchanged.
    ''' </summary>
    Private Shared Sub IncrementOraRegexValue(ByRef s As String)
        Dim m As System.Text.RegularExpressions.Match = g_oraGeneratorRegex.Match(s)
        If m.Success Then
            Dim pos_m_value As Integer = 0, n_tmp As Integer = 0
            Dim m_value As String = ""

            n_tmp = 0
            m_value = m.Groups("FoundValue").Value

            ' LastIndexOf finds the same occurrence as the rightmost match, because any later copy
            ' of this text would itself have been a match further right.
            pos_m_value = s.LastIndexOf(m_value)
            m_value = m_value.Remove(0, 1)
            m_value = m_value.Remove(m_value.Length - 1, 1)
            n_tmp = Integer.Parse(m_value, Globalization.NumberStyles.Integer) + 1

            ' The braces were stripped from m_value, so length + 2 removes the whole "{n}" group.
            s = s.Remove(pos_m_value, m_value.Length + 2)

            s = s.Insert(pos_m_value, "{" + n_tmp.ToString + "}")
        End If
    End Sub

    Public Shared Function createdatabaseuser(ByVal newUserName As String, ByVal scriptPath As String, Optional ByVal smapPassword As String = "smapPassword") As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Drops the Oracle user named sname together with every object it owns. The statement runs on
    ''' the shared mycmd, so it depends on init having set that command up. On failure, errstr gets
    ''' the inner exception's message when there is one, otherwise the outer message, and the
    ''' function returns False.
    ''' </summary>
    Public Shared Function dropdatabase(ByVal sname As String, ByRef errstr As String) As Boolean
        Dim mySQL As String
        mySQL = "drop user " & sname & " cascade"
        mycmd.CommandText = mySQL
        Try
            mycmd.ExecuteNonQuery()
            dropdatabase = True
        Catch ex As Exception
            Try
                ' When InnerException is Nothing, this line throws, and the nested Catch falls
                ' back to the outer message.
                errstr = ex.InnerException.Message
            Catch
                errstr = ex.Message
            End Try
            dropdatabase = False
        End Try

    End Function

    ''' <summary>
    ''' Runs each statement from the script in file order. There is no Catch, so the first failing
    ''' statement's exception propagates and the statements before it stay applied. True is returned
    ''' only after all of them have run.
    ''' </summary>
    Public Shared Function createtables(ByVal path As String) As Boolean
        Administrative.TestConn()
        Dim sql As String
        For Each sql In generatecreatedbsrcipt(path)
            ExecQuery(sql)
        Next
        Return True
    End Function

    Public Shared Function generatecreatedbsrcipt(ByVal path As String) As String()
        ' Reads ORA.script under path and splits it on "|". A pipe inside a statement would
        ' therefore cut that statement in two, and a trailing "|" produces an empty final element.
        Dim file As String = FileServer.BuildPath(path, "ORA.script")
        Dim sr As New IO.StreamReader(file)
        Dim script As String = sr.ReadToEnd()
        sr.Close()
        Return script.Split("|"c)
    End Function

    ''' <summary>
    ''' Copies tbl's id_doc values into a new temp table whose id column numbers the rows 1, 2, 3…
    ''' in insert order. There is no ORDER BY, so the numbering follows the order in which rows come
    ''' from tbl. pg_loaddatabylimit later pages over that id.
    ''' </summary>
    Public Shared Function pg_loadsorttablenosort(ByVal tbl As String) As String
        Dim tmptable As String = Administrative.CreateNewTempTable("id integer , id_doc integer,  CONSTRAINT " & SetUniquePK() & " PRIMARY KEY ( id ) ENABLE ")
        Dim mysql As String
        ' The sequence is named after the table with an "S" suffix, and the trigger with "ST".
        ' SearchAndDropTableInOtherUsers relies on the same "S" suffix.
        Dim idx As String = tmptable & "S"
        mysql = "create sequence " & idx & " start with 1 increment by 1 nomaxvalue"
        ExecQuery(mysql)
        ' The trigger fills id from the sequence on every insert, which gives the temp table
        ' auto-numbering.
        mysql = "create trigger " & idx & "T before insert on " & tmptable & " for each row begin select " & idx & ".nextval into :new.id from dual; End;"
        ExecQuery(mysql)
        mysql = String.Format("insert into {0}(id_doc) select id_doc from {1}", tmptable, tbl)
        ExecQuery(mysql)
        Return tmptable
    End Function

    ''' <summary>
    ''' Copies one page of ids from a numbered table (one with an id column, as built by the
    ''' pg_loadsort functions) into a new table. It hands that table to pg_filldoc and returns the
    ''' table's name.
    ''' </summary>
    Public Shared Function pg_loaddatabylimit(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim ntbl As String = pg_preparetmptable(tbl, lfrom, lcnt)
        pg_filldoc(ntbl, da)
        Return ntbl
    End Function

    Private Shared Function pg_preparetmptable(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim ntbl As String = Administrative.CreateNewTempTable("id_doc integer")
        Dim SQL As New SQLSelect()
        ' DISTINCT keeps an id_doc once even if it occurs several times in the range.
        SQL.sel = "DISTINCT tmp.id_doc"
        SQL.header.Add("tmp", tbl)
        ' BETWEEN includes both ends. For example, lfrom = 1 with lcnt = 10 selects ids 1 through
        ' 11, which is up to lcnt + 1 rows.
        SQL.AddTerm(String.Format("tmp.id between {0} and {1}", lfrom, lfrom + lcnt))
        ExecQuery("insert into " & ntbl & "  " & SQL.ToString)
        Return ntbl
    End Function

    ''' <summary>
    ''' Produces a numbered table whose id order follows the chosen document attribute. Distinct ids
    ''' go first into an intermediate table, which is joined to the attribute's table, sorted, and
    ''' inserted so that the trigger assigns ids in sorted order.
    ''' </summary>
    Public Shared Function pg_loadsorttabledoc(ByVal tbl As String, ByVal fltdocatt As DOCATTRIB) As String
        Dim tmptable As String = Administrative.CreateNewTempTable("id integer, id_doc integer, CONSTRAINT " & SetUniquePK() & " PRIMARY KEY ( id ) ENABLE")
        Dim tmptable2 As String = Administrative.CreateNewTempTable("id_doc integer")
        Dim idx As String = tmptable & "S"
        Dim mysql As String = "create sequence " & idx & " start with 1 increment by 1 nomaxvalue"
        ExecQuery(mysql)
        mysql = "create trigger " & idx & "T before insert on " & tmptable & " for each row begin select " & idx & ".nextval into :new.id from dual; End;"
        ExecQuery(mysql)
        mysql = String.Format("INSERT INTO {0} SELECT DISTINCT id_doc FROM {1}", tmptable2, tbl)
        ExecQuery(mysql)
        'get all documents sorted by value
        Dim SQL As SQLSelect = DocSQLSelect.CreateSelect(New DOCATTRIB() {fltdocatt})
        SQL.sel = "tmp.id_doc"
        SQL.header.Add("tmp", tmptable2)
        ' The filename attribute lives in the DOCUMENTS table. Every other attribute is ordered
        ' through the LNGDOC table.
        If fltdocatt = DOCATTRIB.filename Then
            SQL.order = General.GetTblPrefixStr(TBLNames.DOCUMENTS) & "." & fltdocatt.ToString
        Else
            SQL.order = General.GetTblPrefixStr(TBLNames.LNGDOC) & "." & fltdocatt.ToString
        End If
        ' Ties the intermediate ids to the documents rows in the select built by DocSQLSelect.
        SQL.AddTerm("tmp.id_doc=" & General.GetTblPrefixStr(TBLNames.DOCUMENTS) & ".id_doc")
        mysql = String.Format("insert into {0}(id_doc)", tmptable) & SQL.ToString
        ExecQuery(mysql)
        'drop the intermediate table
        Administrative.DropTempTable(tmptable2)
        Return tmptable
    End Function

    Public Shared Function pg_loaddatabylimitdoc(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim ntbl As String = pg_preparetmptable(tbl, lfrom, lcnt)
        pg_filldoc(ntbl, da)
        Return ntbl
    End Function

    Public Shared Function pg_loadsorttableproponly(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String

    End Function

    Public Shared Function pg_loaddatabylimitproponly(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String

    End Function

    ''' <summary>
    ''' Two stages. First a table of distinct ids gets a sort column filled from the property's
    ''' value table: int_vals.minval for intervals, otherwise PROP_VALS.numval or strval depending
    ''' on bnum. Those rows are then copied, ordered by sort, into a numbered table. bnum also
    ''' decides whether sort is a float or a varchar(255).
    ''' </summary>
    Public Shared Function pg_loadsorttablepropall(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String
        Dim tmptable As String = Administrative.CreateNewTempTable("id_doc integer , sort " & IIf(bnum, "float", "varchar(255)") & ", CONSTRAINT " & SetUniquePK() & " PRIMARY KEY ( id_doc ) ENABLE")
        Dim idx_case As String = "create index isort on " & tmptable & " (sort)"
        ExecQuery(idx_case)
        Dim mysql As String = String.Format("insert into {0} (id_doc) select DISTINCT id_doc from {1} ", tmptable, tbl)
        ExecQuery(mysql)
        ' A correlated subquery: a document with no value for id_prop gets NULL. Oracle raises an
        ' error if one document has more than one matching row.
        mysql = String.Format("update {0} tmp set sort= (SELECT val.{2} from {1} val where tmp.id_doc=val.id_doc and val.id_prop={3})", tmptable, IIf(binterval, TBLNames.int_vals.ToString, TBLNames.PROP_VALS.ToString), IIf(binterval, "minval", IIf(bnum, "numval", "strval")), id_prop)
        ExecQuery(mysql)
        Dim tmptable2 As String = Administrative.CreateNewTempTable("id integer ,id_doc integer , sort " & IIf(bnum, "float", "varchar(255)") & ", CONSTRAINT " & SetUniquePK() & " PRIMARY KEY ( id ) ENABLE")
        Dim idx As String = tmptable2 & "S"
        mysql = "create sequence " & idx & " start with 1 increment by 1 nomaxvalue"
        ExecQuery(mysql)
        mysql = "create trigger " & idx & "T before insert on " & tmptable2 & " for each row begin select " & idx & ".nextval into :new.id from dual; End;"
        ExecQuery(mysql)
        ' NULLS FIRST gives documents without the property the lowest ids. For example, rows with
        ' sort NULL, "b" and "a" receive ids 1, 2 and 3 in the order NULL, "a", "b".
        mysql = String.Format("insert into {0}(id_doc,sort) select id_doc,sort from {1} order by sort NULLS FIRST", tmptable2, tmptable)
        ExecQuery(mysql)
        Administrative.DropTempTable(tmptable)
        Return tmptable2
    End Function

    ''' <summary>
    ''' The numbered table has an id column, so the generic pager applies unchanged.
    ''' </summary>
    Public Shared Function pg_loaddatabylimitpropall(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Return pg_loaddatabylimit(tbl, da, lfrom, lcnt)
    End Function

    ''' <summary>
    ''' Binds a new OracleCommand to getconn's connection. Because getconn throws, this call throws
    ''' as well.
    ''' </summary>
    Friend Shared Function getcommand() As IDbCommand
        Dim c As New OracleClient.OracleCommand()
        c.Connection = getconn()
        Return c
    End Function

    ''' <summary>
    ''' Loads the GUIDs into a temp table and joins them with categories, documents and lngdoc for
    ''' the current language. When the current language differs from the default, branch comes from
    ''' lngcat. Each result row becomes a row of strings. The select lists 9 columns, matching the
    ''' 0-row by 9-column array returned for an empty result.
    ''' </summary>
    Friend Shared Function edsgetdocs(ByVal ga() As String, ByVal cats() As String, ByVal orderby As String) As String(,)
        Dim tmptable As String = Administrative.CreateNewTempTable("aguid char(32), CONSTRAINT " & SetUniquePK() & " PRIMARY KEY ( aguid ) ENABLE")
        For Each guid As String In ga
            ' One insert per GUID, with quotes doubled. A duplicate GUID violates the primary key,
            ' and a value longer than 32 characters does not fit the column; either way the insert
            ' throws.
            ExecQuery("insert into " & tmptable & " values( '" & guid.Replace("'", "''") & "' )")
        Next
        Dim mysql As String
        mysql = "select doc.id_doc, doc.aguid, doc.filepath, doc.sourcefilepath, l.partname as partname, doc.priority, doc.status, " & _
            String.Format("{0}.branch,cat.id_norm ", IIf(LocalLRS.Lang = Settings.DefaultLanguage, "cat", "lc"))
        mysql += "from categories cat ,documents doc , lngdoc l, " & tmptable & " tmp "
        If LocalLRS.Lang <> Settings.DefaultLanguage Then mysql += " ,lngcat lc "
        mysql += " WHERE cat.id_cat = doc.id_cat and l.id_doc=doc.id_doc and l.id_lang=" & LocalLRS.Lang
        If LocalLRS.Lang <> Settings.DefaultLanguage Then mysql += " AND lc.id_cat = doc.id_cat AND lc.id_lang=" & LocalLRS.Lang
        mysql += " AND tmp.aguid=doc.aguid "
        ' The category filter ORs substring LIKE tests on branch. An empty or Nothing array
        ' applies no category filter at all.
        If Not cats Is Nothing AndAlso cats.Length > 0 Then
            mysql += " and ("
            For i As Integer = 0 To cats.Length - 1
                ' A Nothing entry is formatted as an empty string, giving '%%', which matches
                ' every non-null branch.
                mysql &= String.Format(" (cat.branch like N'%{0}%' )", If(cats(i) Is Nothing, cats(i), cats(i).Replace("'", "''")))
                If i <> cats.Length - 1 Then mysql &= " or "
            Next
            mysql &= " ) "
        End If
        ' orderby is appended as raw SQL, so it must use the aliases defined above, such as doc or
        ' cat.
        If orderby <> "" Then mysql &= " order by " & orderby
        Dim ds As New DataSet
        RunSQLcmd(mysql, ds)
        Administrative.DropTempTable(tmptable)
        If ds.Tables.Count = 0 Then Return New String(-1, 8) {}
        If ds.Tables(0).Rows.Count = 0 Then Return New String(-1, 8) {}
        Dim dt As DataTable = ds.Tables(0)
        ' The column count is taken from the first row. Every row of a DataTable shares the same
        ' columns.
        Dim Res(dt.Rows.Count - 1, dt.Rows(0).ItemArray.Length - 1) As String
        For r As Integer = 0 To dt.Rows.Count - 1
            For c As Integer = 0 To dt.Rows(0).ItemArray.Length - 1
                ' DBNull.ToString yields an empty string, so null columns come back as "".
                Res(r, c) = dt.Rows(r)(c).ToString
            Next
        Next
        dt = Nothing
        Return Res
    End Function

    ''' <summary>
    ''' For each property, inserts the ids of documents within the global and category filters that
    ''' have no value for that property. Properties for which IsProcessProp is True are checked in
    ''' pc_prop_val rather than prop_vals. Without AND the table is the union, and a document
    ''' missing several properties appears several times.
    ''' </summary>
    Friend Shared Function flt_GetEmtyDoc(ByVal id_props As IDSet, ByVal bAND As Boolean, ByVal glFiltr As SQLSelect, ByVal catf As SQLSelect) As String
        Dim tmptable As String = Administrative.CreateNewTempTable("id_doc integer")
        'create all doc ids
        Dim SQL As New SQLSelect()
        For Each id_prop As Integer In id_props
            SQL.header.AddFrom(glFiltr)
            SQL.header.AddFrom(catf)
            SQL.AddTermFrom(glFiltr)
            SQL.AddTermFrom(catf)
            SQL.header.Add(TBLNames.DOCUMENTS)
            SQL.sel = "DISTINCT " & General.GetTblPrefixStr(TBLNames.DOCUMENTS) & ".id_doc"
            If Not IsProcessProp(id_prop) Then
                SQL.AddTerm(String.Format("{0}.id_doc NOT IN (SELECT id_doc FROM prop_vals {0} where {0}.id_prop={1})", General.GetTblPrefixStr(TBLNames.DOCUMENTS), id_prop))
            Else
                SQL.AddTerm(String.Format("{0}.id_doc NOT IN (SELECT id_doc FROM pc_prop_val {0} where {0}.id_prop={1})", General.GetTblPrefixStr(TBLNames.DOCUMENTS), id_prop))
            End If
            ExecQuery("INSERT INTO " & tmptable & " " & SQL.ToString)
            ' Clearing lets the next property build its query from scratch, which is why the
            ' header and terms are added again on every pass.
            SQL.Clear()
        Next
        ' Each per-property insert is DISTINCT, so a document appears at most once per property. A
        ' count equal to id_props.Count therefore means it lacks every property. Example: with 3
        ' properties, a document missing only 1 and 3 appears twice and is excluded. With a single
        ' property, AND and OR give the same set, so the grouping is skipped.
        If bAND And id_props.Count > 1 Then
            Dim tmptable2 As String = Administrative.CreateNewTempTable("id_doc integer")
            ExecQuery("INSERT INTO " & tmptable2 & " select id_doc from " & tmptable & " group by id_doc having count(id_doc)=" & id_props.Count)
            Administrative.DropTempTable(tmptable)
            Return tmptable2
        Else
            Return tmptable
        End If
    End Function

    ''' <summary>
    ''' Lists users whose names start with the fixed prefix, excluding userToExcludeInUpper. It then
    ''' connects as each of them in turn and checks whether that user owns tableInUpper. At the
    ''' first hit it drops the table and any sequence with the same name plus "S", then stops. It
    ''' returns False on any exception and True otherwise, including when nothing was found.
    ''' </summary>
    Friend Shared Function SearchAndDropTableInOtherUsers(ByVal tableInUpper As String, ByVal userToExcludeInUpper As String) As Boolean
        Dim collectionOracleUsers As New List(Of String)
        Dim conn As OracleClient.OracleConnection = Nothing
        Dim cmd As OracleClient.OracleCommand = Nothing
        Dim dataReader As OracleClient.OracleDataReader = Nothing
        Try
            Dim connStr As String = "Data Source=(DESCRIPTION=" & _
                                    "(ADDRESS_LIST=" & _
                                    "(ADDRESS=(PROTOCOL=TCP)(HOST=" & Administrative.DBInfo.Server & ")(PORT=" & Administrative.DBInfo.Port & ")))" & _
                                    "(CONNECT_DATA=" & _
                                    "(SERVER=DEDICATED)" & _
                                    "(SERVICE_NAME=" & Administrative.DBInfo.SID & ")));" & _
                                    "User Id=YOUR_SYS_USER;" & _
                                    "Password=YOUR_SYS_PASSWORD;" & _
                                    "Unicode=True;Pooling=true;"
            conn = New OracleClient.OracleConnection(connStr)
            conn.Open()
            cmd = conn.CreateCommand
            cmd.CommandType = CommandType.Text
            ' The prefix is uppercased to match the UPPER(username) comparison.
            cmd.CommandText = "select username from all_users where UPPER(username) like '" & "xsmp95_".ToUpper() & "%'"
            dataReader = cmd.ExecuteReader()
            While dataReader.Read
                ' The comparison is case-sensitive on the uppercased name, so the caller must pass
                ' the excluded user in uppercase.
                If dataReader(0).ToString().ToUpper() <> userToExcludeInUpper Then
                    collectionOracleUsers.Add(dataReader(0).ToString())
                End If
            End While
            ' The first connection is closed before the variables are reused for the per-user
            ' connections.
            OraCleanConnection(conn, cmd, dataReader)
            If collectionOracleUsers.Count > 0 Then
                For index As Integer = 0 To collectionOracleUsers.Count - 1
                    Dim oraUser As String = collectionOracleUsers(index).ToString()
                    connStr = "Data Source=(DESCRIPTION=" & _
                          "(ADDRESS_LIST=" & _
                          "(ADDRESS=(PROTOCOL=TCP)(HOST=" & Administrative.DBInfo.Server & ")(PORT=" & Administrative.DBInfo.Port & ")))" & _
                          "(CONNECT_DATA=" & _
                          "(SERVER=DEDICATED)" & _
                          "(SERVICE_NAME=" & Administrative.DBInfo.SID & ")));" & _
                          "User Id=" & oraUser & ";" & _
                          "Password=YOUR_USER_PASSWORD;" & _
                          "Unicode=True;Pooling=true;"
                    conn = New OracleClient.OracleConnection(connStr)
                    conn.Open()
                    cmd = conn.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "SELECT table_name " & _
                                      " FROM all_tables" & _
                                      " where UPPER(owner) = '" & oraUser.ToUpper().Replace("'", "''") & "' and UPPER(table_name) = '" & tableInUpper.Replace("'", "''") & "'"
                    ' ExecuteOracleScalar returns Nothing when no row matches, so a non-Nothing
                    ' result means the table exists.
                    Dim scalarResult As Object = cmd.ExecuteOracleScalar()
                    If Not scalarResult Is Nothing Then
                        ' The unqualified name refers to the connected user's schema, which is
                        ' oraUser.
                        cmd.CommandText = "drop table " & tableInUpper & " cascade constraints PURGE"
                        cmd.ExecuteNonQuery()
                        ' user_sequences covers only the connected user, so this finds the
                        ' companion sequence in the same schema.
                        cmd.CommandText = "select sequence_name from user_sequences where  UPPER(sequence_name) = '" & tableInUpper.Replace("'", "''") & "S'"
                        Dim isExistSquenceSameName As Object = cmd.ExecuteOracleScalar()
                        If Not isExistSquenceSameName Is Nothing Then
                            cmd.CommandText = "DROP SEQUENCE " & tableInUpper & "S"
                            cmd.ExecuteNonQuery()
                        End If
                        ' Stops at the first user found. That user's connection is closed by the
                        ' Finally block.
                        Exit For
                    Else
                        ' Releases this user's connection before the loop opens the next one.
                        OraCleanConnection(conn, cmd)
                    End If
                Next
            End If
        Catch ex As Exception
            Return False
        Finally
            OraCleanConnection(conn, cmd, dataReader)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Closes and disposes whichever objects are not Nothing. The parameters are ByVal, so setting
    ''' them to Nothing clears only the local copies, and the caller's variables still reference the
    ''' disposed objects.
    ''' </summary>
    Private Shared Sub OraCleanConnection(ByVal conn As OracleClient.OracleConnection, ByVal cmd As OracleClient.OracleCommand, Optional dataReader As OracleClient.OracleDataReader = Nothing)
        If Not conn Is Nothing Then
            conn.Close()
            conn.Dispose()
            conn = Nothing
        End If
        If Not cmd Is Nothing Then
            cmd.Dispose()
            cmd = Nothing
        End If
        If Not dataReader Is Nothing Then
            dataReader.Close()
            dataReader.Dispose()
            dataReader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Counts distinct ids, so duplicates such as those left by flt_GetEmtyDoc's OR case are
    ''' counted once. Returns -1 on any error, for example when the table does not exist.
    ''' </summary>
    Friend Shared Function tmpcount(ByVal tmp As String) As Integer
        Try
            tmpcount = GetFirstRc("SELECT count(distinct id_doc) FROM " & tmp)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' A GUID string is 36 characters, so removing the first 28 leaves 8 hex characters, giving a
    ''' 10-character name such as "PKa1b2c3d4". Constraint names must be unique within a schema,
    ''' hence the random part.
    ''' </summary>
    Friend Shared Function SetUniquePK() As String
        Return "PK" & Guid.NewGuid.ToString.Remove(0, 28)
    End Function

    ''' <summary>
    ''' reader must actually be an OracleDataReader, or the cast throws InvalidCastException. The
    ''' OracleNumber is converted to Double, so digits beyond Double precision are rounded.
    ''' </summary>
    Public Shared Function OraNumberToDouble(ByRef reader As IDataReader, index As Integer) As Double
        Return CType(reader, OracleClient.OracleDataReader).GetOracleNumber(index)
    End Function

    ''' <summary>
    ''' Always throws; no statistics are gathered.
    ''' </summary>
    Public Shared Function OraUpdateStatistics() As Boolean
        Throw New Exception("Oracle no longer supported")
    End Function
End Class

Partial Public Class ORASmapDataAdapter
    Inherits System.Data.Common.DbDataAdapter
    Implements System.Data.IDbDataAdapter

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The explicit interface property and the typed SelectCommand share the m_selectCommand field,
    ''' so a value set through either is seen by the other. A command that is not an ORASmapCommand
    ''' makes CType throw InvalidCastException.
    ''' </summary>
    Private Property myIDbDataAdapter_SelectCommand() As System.Data.IDbCommand Implements System.Data.IDbDataAdapter.SelectCommand
        Get
            Return m_selectCommand
        End Get
        Set(ByVal Value As System.Data.IDbCommand)
            m_selectCommand = CType(Value, ORASmapCommand)
        End Set
    End Property

    ''' <summary>
    ''' Shadows replaces the base property's type with ORASmapCommand for code that holds this class
    ''' directly.
    ''' </summary>
    Public Shadows Property SelectCommand() As ORASmapCommand
        Get
            Return m_selectCommand
        End Get
        Set(ByVal Value As ORASmapCommand)
            m_selectCommand = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as SelectCommand: the interface property and the typed one share
    ''' m_insertCommand.
    ''' </summary>
    Private Property myIDbDataAdapter_InsertCommand() As System.Data.IDbCommand Implements System.Data.IDbDataAdapter.InsertCommand
        Get
            Return m_insertCommand
        End Get
        Set(ByVal Value As System.Data.IDbCommand)
            m_insertCommand = CType(Value, ORASmapCommand)
        End Set
    End Property

    Public Shadows Property InsertCommand() As ORASmapCommand
        Get
            Return m_insertCommand
        End Get
        Set(ByVal Value As ORASmapCommand)
            m_insertCommand = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern, sharing m_updateCommand.
    ''' </summary>
    Private Property myIDbDataAdapter_UpdateCommand() As System.Data.IDbCommand Implements System.Data.IDbDataAdapter.UpdateCommand
        Get
            Return m_updateCommand
        End Get
        Set(ByVal Value As System.Data.IDbCommand)
            m_updateCommand = CType(Value, ORASmapCommand)
        End Set
    End Property

    Public Shadows Property UpdateCommand() As ORASmapCommand
        Get
            Return m_updateCommand
        End Get
        Set(ByVal Value As ORASmapCommand)
            m_updateCommand = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern, sharing m_deleteCommand.
    ''' </summary>
    Private Property myIDbDataAdapter_DeleteCommand() As System.Data.IDbCommand Implements System.Data.IDbDataAdapter.DeleteCommand
        Get
            Return m_deleteCommand
        End Get
        Set(ByVal Value As System.Data.IDbCommand)
            m_deleteCommand = CType(Value, ORASmapCommand)
        End Set
    End Property

    Public Shadows Property DeleteCommand() As ORASmapCommand
        Get
            Return m_deleteCommand
        End Get
        Set(ByVal Value As ORASmapCommand)
            m_deleteCommand = Value
        End Set
    End Property

    Public Overrides Function Fill(ByVal dataSet As DataSet) As Integer
        Return MyBase.Fill(dataSet)
    End Function

    Public Overloads Function Fill(ByVal dataSet As DataSet, ByVal tablename As String) As Integer
        Return MyBase.Fill(dataSet, tablename)
    End Function

    ''' <summary>
    ''' Returning the ORASmap-specific argument type lets the TypeOf check in OnRowUpdated pass for
    ''' updates raised by the base Update.
    ''' </summary>
    Protected Overrides Function CreateRowUpdatedEvent(ByVal dataRow As DataRow, ByVal command As System.Data.IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As System.Data.Common.DataTableMapping) As System.Data.Common.RowUpdatedEventArgs
        Return New ORASmapRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
    End Function

    ''' <summary>
    ''' Likewise, this lets the check in OnRowUpdating pass.
    ''' </summary>
    Protected Overrides Function CreateRowUpdatingEvent(ByVal dataRow As DataRow, ByVal command As System.Data.IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As System.Data.Common.DataTableMapping) As System.Data.Common.RowUpdatingEventArgs
        Return New ORASmapRowUpdatingEventArgs(dataRow, command, statementType, tableMapping)
    End Function

    Protected Overrides Sub OnRowUpdating(ByVal value As System.Data.Common.RowUpdatingEventArgs)
        ' RowUpdatingEvent is the backing delegate field that VB generates for RowUpdating.
        ' Copying it to a local keeps the null check and the call working on the same delegate.
        Dim handler As ORASmapRowUpdatingEventHandler = RowUpdatingEvent
        ' The event is raised only when handlers are attached and the arguments are of the ORASmap
        ' type. Otherwise nothing happens, and the base method is not called.
        If ((Not handler Is Nothing) _
                    AndAlso (TypeOf value Is ORASmapRowUpdatingEventArgs)) Then
            handler(Me, CType(value, ORASmapRowUpdatingEventArgs))
        End If
    End Sub

    Protected Overrides Sub OnRowUpdated(ByVal value As System.Data.Common.RowUpdatedEventArgs)
        ' Same as OnRowUpdating, but for the RowUpdated event.
        Dim handler As ORASmapRowUpdatedEventHandler = RowUpdatedEvent
        If ((Not handler Is Nothing) _
                    AndAlso (TypeOf value Is ORASmapRowUpdatedEventArgs)) Then
            handler(Me, CType(value, ORASmapRowUpdatedEventArgs))
        End If
    End Sub

    Private Shared ReadOnly EventRowUpdated As Object = New Object
    Private Shared ReadOnly EventRowUpdating As Object = New Object
    Public Event RowUpdating As ORASmapRowUpdatingEventHandler
    Public Event RowUpdated As ORASmapRowUpdatedEventHandler

End Class

End Namespace
