' Connects the program to a Microsoft Access database through ACE OLE DB and keeps the shared
' connection, command and adapter in BaseDB. Isok reports whether Init has run since the last
' database change; Administrative events clear that flag, so callers re-run Init, which
' reconnects, checks the schema version, cleans up temporary tables and creates the GUID work
' table. The Pg_loadsort* functions copy document ids into a temp table whose counter column
' numbers them in sort order, and the Pg_loaddatabylimit* functions cut a numbered range out of it
' and fill a document array. Temp table names passed to _addtemptable are recorded with the owning
' process id in an XML file, so a later Cleanalltemptables can drop tables left behind by
' processes that have exited.
Imports System.Data.OleDb
Imports System.IO

Namespace DB.Executive
Friend Class Access

    ''' <summary>
    ''' Name of the file in the temp directory where table-name/process-id pairs are stored;
    ''' Cleanalltemptables and _addtemptable both read or rewrite it.
    ''' </summary>
    Public Const tempidfilename = "_dbtmp.dat"
    ''' <summary>
    ''' Set true only at the end of a successful Init, and cleared by Disconnect and the event
    ''' handlers below.
    ''' </summary>
    Private Shared b_isok As Boolean = False
    ''' <summary>
    ''' Ensures the Administrative event handlers are attached only once.
    ''' </summary>
    Private Shared b_handler As Boolean = False
    ''' <summary>
    ''' In-memory copy of the temp table registry file, shared by every process that uses the same
    ''' temp directory.
    ''' </summary>
    Private Shared m_dstempid As New dsTablesID
    ''' <summary>
    ''' Temp tables registered by this process since the last cleanup; Cleanalltemptables drops all
    ''' of them.
    ''' </summary>
    Private Shared actualtemptables As New Specialized.StringCollection
    ''' <summary>
    ''' Only shared members are used, so no instances are created.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' The event handlers are attached on the first read of Isok, so database changes made before
    ''' anyone reads Isok do not clear the flag.
    ''' </summary>
    Public Shared ReadOnly Property Isok() As Boolean
        Get
            If Not b_handler Then
                AddHandler Administrative.DBContextChanged, AddressOf Ondbcontextchange
                AddHandler Administrative.NewDBInfo, AddressOf Newdbinfo
                AddHandler Administrative.NewEmptyDB, AddressOf Newdbinfo
                b_handler = True
            End If



            Return b_isok
        End Get
    End Property

    ''' <summary>
    ''' Only a context change that asks for recreation marks the connection as stale; other context
    ''' changes keep the current connection.
    ''' </summary>
    Public Shared Sub Ondbcontextchange(ByVal recreate As Boolean)

        If recreate Then
            b_isok = False
        End If
    End Sub
    ''' <summary>
    ''' Handles both NewDBInfo and NewEmptyDB; either one forces the next caller to run Init again.
    ''' </summary>
    Public Shared Sub Newdbinfo()
        b_isok = False
    End Sub
    ''' <summary>
    ''' Teardown steps each have their own Try, so a failure in one step does not skip the others.
    ''' Examples are a Nothing object on the first call or an already-closed connection.
    ''' </summary>
    Public Shared Sub Init()

        Dim strSQL As String

        Try
            BaseDB.myconn.Close()
        Catch
        End Try

        Try
            BaseDB.myconn.Dispose()
        Catch
        End Try

        Try
            BaseDB.mycmd.Dispose()
        Catch

        End Try
        BaseDB.myadapt = Nothing

        Try
            BaseDB.mycmd = New OleDbCommand
            BaseDB.myadapt = New OleDbDataAdapter
            BaseDB.myconn = Getconn()
            BaseDB.mycmd.Connection = BaseDB.myconn
            ' -1 stays when the version query fails, so databases without a readable version are
            ' accepted. Otherwise only 10000 and 9500 pass; for example, version 9000 raises
            ' DBWrongVersionException("9000").
            Dim l_dbver As Integer = -1
            Try
                l_dbver = CInt(BaseDB.GetFirstRc("select version from dbconfig"))
            Catch ex As Exception
            End Try
            If l_dbver <> -1 AndAlso l_dbver <> 10000 And l_dbver <> 9500 Then
                Throw New DBWrongVersionException(l_dbver.ToString)
            End If
            b_isok = True
        Catch ex As DBWrongVersionException
            Throw
        Catch ex As Exception
            Throw New DBCannotConnectException(ex.Message)
        End Try

        ' Runs after the new connection is open, because dropping stale tables needs a working
        ' database.
        Cleanalltemptables()
        Administrative.TestLRSLangSupport()

        ' create temporary tables
        strSQL = "    id_doc  INTEGER primary key, " & _
                "   aGUID   CHAR(32), " & _
                "  filepath    VARCHAR(255),"
        strSQL &= " sourcefilepath  VARCHAR(255), " & _
                  "    partname    VARCHAR(128),   priority    INTEGER,"
        strSQL &= "status  INTEGER, " & _
                    "    branch  VARCHAR(255),  " & _
                    "  id_norm INTEGER, id_cat integer "


        ' The column list built above defines tmp_GUIDTable. Its columns match the insert in
        ' Edsgetdocs and the column whitelist in Edsorderclause.
        Administrative.CreateTempTable(Administrative.DBInfo.tmp_GUIDTable, strSQL)
    End Sub

    ''' <summary>
    ''' Opens a new connection on every call; Init stores it in BaseDB and Getcommand hands it to a
    ''' separate command.
    ''' </summary>
    Private Shared Function Getconn() As OleDbConnection
        Dim connstr As String
        Dim conn As OleDbConnection

        connstr = Getaccessconnstr(Administrative.DBInfo.DBName)
        conn = New OleDbConnection(connstr)
        conn.Open()
        Return conn
    End Function
    ''' <summary>
    ''' The data source is wrapped in double quotes, so paths containing spaces or semicolons stay
    ''' one value.
    ''' </summary>
    Public Shared Function Getaccessconnstr(ByVal dbname As String) As String

        Return "Provider=Microsoft.ACE.OLEDB.12.0;jet oledb:engine type=5;user id=admin;" & _
                "data source=""" & dbname & """"

    End Function
    ''' <summary>
    ''' The flag is cleared first, so Isok reports false even if one of the following disposals
    ''' throws.
    ''' </summary>
    Public Shared Sub Disconnect()
        b_isok = False
        BaseDB.myconn.Close()
        BaseDB.myconn.Dispose()
        BaseDB.mycmd.Dispose()
        BaseDB.myadapt = Nothing
    End Sub

    ''' <summary>
    ''' Removes visible properties of smap_type 10, 20, 400 or 30 that have no row in prop_vals or
    ''' int_vals. On success it returns i, which after the loop equals the row count (3 rows give 3,
    ''' none give 0). Any exception returns 0, even if some properties were already removed.
    ''' </summary>
    Friend Shared Function Cleanproperties() As Integer
        Dim i As Integer
        Dim ds As New DataSet
        Dim id_prop As Integer
        BaseDB.RunSQLcmd("select id_prop,smap_type from " & _
        " properties where not (  id_prop in ( select distinct id_prop from prop_vals) " & _
        "or id_prop in (select distinct id_prop from int_vals) )" & _
        String.Format(" and smap_type in ({0},{1},{2},{3}) and visible=1", 10, 20, 400, 30), ds)
        Try
            For i = 0 To ds.Tables(0).Rows.Count - 1
                id_prop = CInt(ds.Tables(0).Rows(i)("id_prop"))

                BaseDB.remove_property(id_prop)
            Next
            Return i
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' The template uses "?" as a one-character wildcard, which becomes "_" for LIKE. The length
    ''' check keeps only names of exactly the template's length. For example, "DOC???" queries like
    ''' 'DOC___' with len=6, so max(filename) yields the highest matching name. "#" is returned when
    ''' the query or the string conversion throws.
    ''' </summary>
    Public Shared Function Gener_get_maxname(ByVal template As String) As String

        Dim str_select As String
        Dim l_lenght As Integer = template.Length
        template = template.Replace("?", "_")
        str_select = "select max(filename) from documents where id_cat<=0 and "
        str_select = str_select & " filename like '" + Replace(template, "'", "''") + "' "
        str_select = str_select & " and len(filename)=" & l_lenght
        Try
            Return CStr(BaseDB.GetFirstRc(str_select))
        Catch
            Return "#"
        End Try
    End Function
    ''' <summary>
    ''' Copies template.db from the folder of the running assembly over sname and clears its
    ''' read-only flag. It returns True whenever it finishes; copy failures surface as exceptions.
    ''' </summary>
    Public Shared Function Createdatabase(ByVal sname As String) As Boolean

        FileServer.Copy(FileServer.BuildPath(Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly.Location).FullName, "template.db"), sname, True)
        FileServer.ClearReadOnly(sname)
        Return True
    End Function
    ''' <summary>
    ''' Reports failure through the return value and errstr instead of throwing; errstr is empty on
    ''' success.
    ''' </summary>
    Public Shared Function Dropdatabase(ByVal sname As String, ByRef errstr As String) As Boolean
        Try
            FileServer.DeleteFile(sname, True)
            errstr = ""
            Return True
        Catch ex As Exception
            errstr = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Numbers each distinct id_doc through the counter column in whatever order the database
    ''' returns them, without sorting; the id column is the range that Pg_preparetmptable later
    ''' filters on.
    ''' </summary>
    Public Shared Function Pg_loadsorttablenosort(ByVal tbl As String) As String

        Dim tab As String = Administrative.CreateNewTempTable("id counter primary key, id_doc integer")
        Dim strSQL As String = String.Format("insert into {0}(id_doc) select distinct id_doc from {1}", tab, tbl)
        Dim ex As Exception = Nothing
        BaseDB.ExecQuery(strSQL, ex)
        Return tab
    End Function
    ''' <summary>
    ''' Returns the name of the slice table created by Pg_preparetmptable after filling da from it.
    ''' </summary>
    Public Shared Function Pg_loaddatabylimit(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmp As String = Pg_preparetmptable(tbl, lfrom, lcnt)
        BaseDB.pg_filldoc(tmp, da)
        Return tmp
    End Function

    ''' <summary>
    ''' BETWEEN is inclusive at both ends, so lfrom=1 and lcnt=20 selects ids 1 through 21, which
    ''' can be up to lcnt+1 rows.
    ''' </summary>
    Private Shared Function Pg_preparetmptable(ByVal tbl As String, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmp As String = Administrative.CreateNewTempTable("id_doc integer")
        Dim localsql As New SQLSelect
        With localsql
            .sel = "DISTINCT tmp.id_doc"
            .header.Add("tmp", tbl)
            .AddTerm(String.Format("tmp.id between {0} and {1}", lfrom, lfrom + lcnt))
        End With
        Dim strSQL As String = "insert into " & tmp & "  " & localsql.ToString
        Dim ex As Exception = Nothing
        BaseDB.ExecQuery(strSQL, ex)
        Return tmp
    End Function
    ''' <summary>
    ''' Joins tbl to documents using the filter from DocSQLSelect for the attribute and orders by
    ''' that documents column. The insert therefore assigns counter ids in attribute order. Both
    ''' branches set the same order clause.
    ''' </summary>
    Public Shared Function Pg_loadsorttabledoc(ByVal tbl As String, ByVal fltdocatt As DOCATTRIB) As String


        Dim l_notempty As String = Administrative.CreateNewTempTable("id counter primary key, id_doc integer")
        Dim strSQL As String
        Dim myselect As SQLSelect = DocSQLSelect.CreateSelect(New DOCATTRIB() {fltdocatt})
        myselect.sel = "tmp.id_doc"
        myselect.header.Add("tmp", tbl)
        If fltdocatt = DOCATTRIB.version Then
            myselect.order = General.GetTblPrefixStr(TBLNames.documents) & "." & fltdocatt.ToString
        Else
            myselect.order = General.GetTblPrefixStr(TBLNames.documents) & "." & fltdocatt.ToString
        End If
        myselect.AddTerm("tmp.id_doc=" & General.GetTblPrefixStr(TBLNames.documents) & ".id_doc")
        strSQL = "insert into " + l_notempty + "(id_doc)" + myselect.ToString
        Dim ex As Exception = Nothing
        BaseDB.ExecQuery(strSQL, ex)
        Return l_notempty
    End Function
    Public Shared Function Pg_loaddatabylimitdoc(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Dim tmp As String = Pg_preparetmptable(tbl, lfrom, lcnt)
        BaseDB.pg_filldoc(tmp, da)
        Return tmp
    End Function

    ''' <summary>
    ''' Only documents that have a value for id_prop appear, because the select joins tbl to the
    ''' value table on id_doc and id_prop. The sort column is double when bnum is set and
    ''' varchar(255) otherwise.
    ''' </summary>
    Public Shared Function Pg_loadsorttableproponly(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String

        ' Смотреть только в таблице id_documents и пересортировывать только ее.

        Dim l_notempty As String
        Dim strSQL As String
        l_notempty = Administrative.CreateNewTempTable("id counter primary key, id_doc integer " & _
                                       ", sort " & CType(IIf(bnum, "double", "varchar(255)"), String))
        strSQL = "create index isort on " & l_notempty & " (sort)"
        Dim ex As Exception = Nothing
        BaseDB.ExecQuery(strSQL, ex)

        Dim myselect As New SQLSelect
        ' Interval properties read int_vals and sort by minval; other properties read prop_vals
        ' and sort by numval or strval, depending on bnum.
        Dim tbloftype As String = CType(IIf(binterval, General.GetTblPrefixStr(TBLNames.int_vals), General.GetTblPrefixStr(TBLNames.prop_vals)), String)
        myselect.header.Add("tmp", tbl)
        If Not binterval Then
            myselect.header.Add(TBLNames.prop_vals)
            myselect.sel = "distinct tmp.id_doc, " & tbloftype & "." & CType(IIf(bnum, "numval", "strval"), String)
            myselect.AddTerm("tmp.id_doc=" & tbloftype & ".id_doc")
            myselect.AddTerm(tbloftype & ".id_prop=" & id_prop)
            myselect.order = tbloftype & "." & CType(IIf(bnum, "numval", "strval"), String)
        Else
            myselect.header.Add(TBLNames.int_vals)
            myselect.sel = "distinct tmp.id_doc, " & tbloftype & ".minval"
            myselect.AddTerm("tmp.id_doc=" & tbloftype & ".id_doc")
            myselect.AddTerm(tbloftype & ".id_prop=" & id_prop)
            myselect.order = tbloftype & ".minval"
        End If
        ' The ordered insert gives counter ids that follow the property value, ready for range
        ' slicing.
        strSQL = " insert into " & l_notempty & " (id_doc,sort) " & myselect.ToString
        ex = Nothing
        BaseDB.ExecQuery(strSQL, ex)
        Return l_notempty
    End Function

    ''' <summary>
    ''' Slicing is the same as for the unsorted table, since the order is already fixed in the
    ''' counter ids.
    ''' </summary>
    Public Shared Function Pg_loaddatabylimitproponly(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Return Pg_loaddatabylimit(tbl, da, lfrom, lcnt)
    End Function

    ''' <summary>
    ''' Unlike Pg_loadsorttableproponly, keeps every document of tbl. Documents without a value for
    ''' id_prop keep a Null sort.
    ''' </summary>
    Public Shared Function Pg_loadsorttablepropall(ByVal tbl As String, ByVal id_prop As Integer, ByVal bnum As Boolean, ByVal binterval As Boolean) As String


        ' Делаем пересортировку всей таблицы


        Dim l_all As String = Administrative.CreateNewTempTable("id_doc integer primary key, sort " & _
                                                               CType(IIf(bnum, "double", "varchar(255)"), String))

        ' l_all is keyed by id_doc, so each document appears once no matter how many value rows
        ' the update below matches.
        Dim strSQL As String = "create index isort on " & l_all & " (sort)"
        Dim ex As Exception = Nothing
        BaseDB.ExecQuery(strSQL, ex)

        strSQL = String.Format("insert into {0} (id_doc) select distinct id_doc from {1} ", l_all, tbl)
        ex = Nothing
        BaseDB.ExecQuery(strSQL, ex)

        ' Uses the plain table names int_vals or prop_vals, with minval for interval properties
        ' and otherwise numval or strval.
        strSQL = String.Format("update {0} tmp,{1} val set tmp.sort=val.{2} where tmp.id_doc=val.id_doc and val.id_prop={3}", _
                               l_all, CType(IIf(binterval, TBLNames.int_vals.ToString, TBLNames.prop_vals.ToString), String), _
                               CType(IIf(binterval, "minval", CType(IIf(bnum, "numval", "strval"), String)), String), id_prop)
        ex = Nothing
        BaseDB.ExecQuery(strSQL, ex)

        ' затем фиксированной таблицей с автоинт. полем
        Dim tab As String = Administrative.CreateNewTempTable("id counter primary key,id_doc integer " & _
                                               ", sort " & CType(IIf(bnum, "double", "varchar(255)"), String))
        ' ORDER BY on the insert is what makes the counter ids follow the sort value.
        strSQL = String.Format("insert into {0}(id_doc,sort) select id_doc,sort from {1} order by sort", tab, l_all)
        ex = Nothing
        BaseDB.ExecQuery(strSQL, ex)
        ' The unnumbered intermediate table is dropped; only the numbered table goes back to the
        ' caller.
        Administrative.DropTempTable(l_all)
        Return tab

    End Function

    Public Shared Function Pg_loaddatabylimitpropall(ByVal tbl As String, ByRef da As I_SMAPDocArray, ByVal lfrom As Integer, ByVal lcnt As Integer) As String
        Return Pg_loaddatabylimit(tbl, da, lfrom, lcnt)
    End Function

    ''' <summary>
    ''' A missing or unreadable registry file leaves the set empty. Rows are walked backwards so
    ''' removing one does not shift those still to visit. GetProcessById throws ArgumentException
    ''' when no such process runs, so only tables of exited processes are dropped; other errors
    ''' leave the row in place.
    ''' </summary>
    Friend Shared Sub Cleanalltemptables()

        m_dstempid.Clear()
        Try

            m_dstempid.ReadXml(FileServer.BuildPath(FileServer.GetTempDirectory, tempidfilename))
        Catch
        End Try
        For i As Integer = m_dstempid.TblID.Count - 1 To 0 Step -1
            Dim row As dsTablesID.TblIDRow = m_dstempid.TblID(i)
            Try
                Process.GetProcessById(row.ProcessID)

            Catch ex As ArgumentException
                Administrative.DropTable(row.TableName)
                m_dstempid.TblID.RemoveTblIDRow(row)
            Catch
            End Try
        Next

        ' The pruned registry is saved before this process drops its own session tables.
        m_dstempid.WriteXml(FileServer.BuildPath(FileServer.GetTempDirectory, tempidfilename))

        Dim strE As Specialized.StringEnumerator = actualtemptables.GetEnumerator
        While strE.MoveNext
            Administrative.DropTable(strE.Current)
        End While
        actualtemptables.Clear()
    End Sub
    ''' <summary>
    ''' Records the table both in the session list and, with the current process id, in the registry
    ''' file. The file is rewritten at once so another process can clean up if this one ends. An
    ''' exception from adding the row, such as a constraint violation, is ignored, but the name is
    ''' still kept in the session list.
    ''' </summary>
    Friend Shared Sub _addtemptable(ByVal name As String)    ' завести таблицу в списке временных
        actualtemptables.Add(name)
        Dim pid As Integer = Process.GetCurrentProcess.Id
        Try
            m_dstempid.TblID.AddTblIDRow(name, pid)
        Catch ex As Exception
        End Try
        m_dstempid.WriteXml(FileServer.BuildPath(FileServer.GetTempDirectory, tempidfilename))
    End Sub


    ''' <summary>
    ''' The command gets its own newly opened connection, separate from BaseDB.myconn.
    ''' </summary>
    Friend Shared Function Getcommand() As System.Data.IDbCommand
        Dim com As New OleDbCommand
        com.Connection = Getconn()
        Return com
    End Function

    ''' <summary>
    ''' Refills tmp_GUIDTable with the documents whose aGUID is in ga, in the current language,
    ''' optionally limited to categories. It then sets branch from lngcat and returns every row as a
    ''' string matrix, ordered if orderby is given.
    ''' </summary>
    Friend Shared Function Edsgetdocs(ByVal ga() As String, ByVal cats() As String, ByVal orderby As String) As String(,)
        Dim tmp As String = Administrative.DBInfo.tmp_GUIDTable
        BaseDB.Truncate(tmp)
        Dim Strselect As String
        Dim jstart As Integer
        Dim j As Integer
        Dim total As Integer
        Dim i As Integer

        Strselect = " insert into " & tmp
        Strselect = Strselect & " (id_doc, aGUID,filepath,sourcefilepath,partname, priority, status,  id_norm, id_cat) "
        Strselect = Strselect & " select d.id_doc, d.aGUID,d.filepath,d.sourcefilepath,l.partname,d.priority, d.status, "
        Strselect = Strselect & " c.id_norm, d.id_cat "
        Strselect = Strselect & " from (categories c inner join documents d on d.id_cat= c.id_cat) inner join lngdoc l on d.id_doc=l.id_doc"
        Strselect = Strselect & " where l.id_lang = " & LocalLRS.Lang

        Dim l_aguid As String
        ' Each category adds an OR-ed substring match on branch, with quotes doubled. For example,
        ' {"A","B"} gives and ( (c.branch like '%A%' ) or (c.branch like '%B%' ) ).
        If Not cats Is Nothing AndAlso cats.Length > 0 Then
            Strselect = Strselect & " and ("
            For j = 0 To cats.Length - 1
                Strselect = Strselect & String.Format(" (c.branch like '%{0}%' )", Replace(cats(j), "'", "''"))
                If j < cats.Length - 1 Then
                    Strselect = Strselect & " or "
                End If
            Next
            Strselect = Strselect & " ) "

        End If

        ' GUIDs are inserted in batches of at most 50, each restarting from Strselect. "/" is
        ' floating-point division and CInt rounds, so 120 GUIDs give CInt(3.4)=3 batches, and 130
        ' give CInt(3.6)=4, with the last batch empty.
        total = CInt(ga.Length / 50 + 1)
        Strselect = Strselect & " and d.aguid in ("
        i = 0
        For jstart = 0 To total - 1
            l_aguid = Strselect
            For j = 0 To 49
                If i >= ga.Length Then Exit For
                l_aguid = l_aguid + "'" & Replace(ga(i), "'", "''") & "',"
                i = i + 1
            Next
            ' j stays 0 only when the batch got no GUID, because Exit For fires on the first pass;
            ' empty batches are skipped.
            If j > 0 Then
                l_aguid = l_aguid.TrimEnd(","c)
                l_aguid += " )"
                Dim ex As Exception = Nothing
                BaseDB.ExecQuery(l_aguid, ex)
            End If
        Next
        Dim ex2 As Exception = Nothing
        ' branch is not part of the insert and is filled afterwards from the language-specific
        ' lngcat rows.
        BaseDB.ExecQuery("update " & tmp & " tmp, lngcat l SET tmp.branch = l.branch where l.id_cat = tmp.id_cat and l.id_lang=" & LocalLRS.Lang _
            , ex2)

        Dim ds As New DataSet()

        Strselect = "select * from " & tmp
        If orderby <> "" Then
            Strselect = Strselect & " order by " & Edsorderclause(orderby)
        End If

        BaseDB.RunSQLcmd(Strselect, ds)

        ' An empty result returns a zero-row array with nine columns instead of a Nothing.
        If ds.Tables.Count = 0 Then
            Return CType(Array.CreateInstance(GetType(String), 0, 9), String(,))
        End If
        If ds.Tables(0).Rows.Count = 0 Then
            Return CType(Array.CreateInstance(GetType(String), 0, 9), String(,))
        End If
        With ds.Tables(0)
            Dim res(,) As String
            ' The matrix takes its size from the row count and the column count of select *, and
            ' every value is converted with ToString.
            res = CType(Array.CreateInstance(GetType(String), .Rows.Count, .Rows(0).ItemArray.Length), String(,))
            Dim k As Integer
            For k = 0 To .Rows.Count - 1
                For j = 0 To .Rows(0).ItemArray.Length - 1
                    res(k, j) = .Rows(k)(j).ToString
                Next
            Next
            Return res
        End With


    End Function

    ''' <summary>
    ''' Accepts only comma-separated terms of a known column, optionally in brackets, plus an
    ''' optional ASC or DESC; anything else throws ArgumentException. Output columns are always
    ''' bracketed, and the caller's casing is kept. For example, "Priority desc, [id_doc]" becomes
    ''' "[Priority] DESC, [id_doc]".
    ''' </summary>
    Private Shared Function Edsorderclause(ByVal orderby As String) As String
        Dim cols() As String = {"id_doc", "aGUID", "filepath", "sourcefilepath", "partname", "priority", "status", "branch", "id_norm", "id_cat"}
        Dim terms As New System.Collections.Generic.List(Of String)
        For Each term As String In orderby.Split(","c)
            Dim parts() As String = term.Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 0 OrElse parts.Length > 2 Then
                Throw New ArgumentException("Invalid order by term: " & term, "orderby")
            End If
            Dim col As String = parts(0)
            If col.StartsWith("[") AndAlso col.EndsWith("]") AndAlso col.Length > 2 Then
                col = col.Substring(1, col.Length - 2)
            End If
            If Not Array.Exists(cols, Function(c As String) String.Equals(c, col, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("Invalid order by column: " & parts(0), "orderby")
            End If
            Dim dir As String = ""
            If parts.Length = 2 Then
                dir = parts(1).ToUpperInvariant()
                If dir <> "ASC" AndAlso dir <> "DESC" Then
                    Throw New ArgumentException("Invalid order by direction: " & parts(1), "orderby")
                End If
                dir = " " & dir
            End If
            terms.Add("[" & col & "]" & dir)
        Next
        Return String.Join(", ", terms.ToArray())
    End Function

    ''' <summary>
    ''' For each property, inserts the documents allowed by glFiltr and catf that have no prop_vals
    ''' row for it. Ids are taken from prop_vals, so a document needs at least one property value to
    ''' be listed. Without bAND the table can list a document once per missing property.
    ''' </summary>
    Friend Shared Function Flt_GetEmtyDoc(ByVal id_props As IDSet, ByVal bAND As Boolean, ByVal glFiltr As SQLSelect, ByVal catf As SQLSelect) As String
        ' вернем таблицу документов, у которых нет значений по id_prop
        Dim notempty As String = Administrative.CreateNewTempTable("id_doc integer")
        Dim strSQL As String
        Dim localsql As New SQLSelect
        Dim id_prop As Integer
        For Each id_prop In id_props
            ' В таблицу нет ни одной строки со значением этого СП
            With localsql
                .header.AddFrom(glFiltr)
                .header.AddFrom(catf)
                .AddTermFrom(glFiltr)
                .AddTermFrom(catf)
                .header.Add(TBLNames.prop_vals)
                .sel = "DISTINCT " & General.GetTblPrefixStr(TBLNames.prop_vals) & ".id_doc"
                .AddTerm(String.Format("{0}.id_doc NOT IN (SELECT id_doc FROM prop_vals {0} where {0}.id_prop={1})", General.GetTblPrefixStr(TBLNames.prop_vals), id_prop))
            End With
            strSQL = "INSERT INTO " & notempty & " " & localsql.ToString
            Dim ex As Exception = Nothing
            BaseDB.ExecQuery(strSQL, ex)
            ' Clearing localsql makes the next property's query start from a fresh select instead
            ' of adding to the previous terms.
            localsql.Clear()
        Next
        If bAND Then
            ' у которых пустые все св-ва
            Dim l_tmp As String = Administrative.CreateNewTempTable("id_doc integer")

            ' Each property's insert used DISTINCT, so a count equal to id_props.Count means every
            ' property is missing. For example, with 3 properties, a document missing 2 has count
            ' 2 and is left out.
            strSQL = "INSERT INTO " & l_tmp & " select id_doc from " & notempty & " group by id_doc having count(id_doc)=" & id_props.Count
            Dim ex As Exception = Nothing
            BaseDB.ExecQuery(strSQL, ex)
            Administrative.DropTempTable(notempty)
            Return l_tmp
        Else
            Return notempty
        End If
    End Function

    ''' <summary>
    ''' Counts distinct ids, so duplicates such as those from Flt_GetEmtyDoc without bAND count
    ''' once. -1 signals a failed query, apart from a true 0.
    ''' </summary>
    Friend Shared Function Tmpcount(ByVal tmp As String) As Integer
        Try
            Return CInt(BaseDB.GetFirstRc("SELECT count(id_doc) FROM (select distinct id_doc from " + tmp + ")"))
        Catch ex As Exception
            Return -1
        End Try
    End Function

End Class
End Namespace
