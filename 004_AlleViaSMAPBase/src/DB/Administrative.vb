' Static administration facade over whichever database backend DBInfo.Typ names (Access, MySQL,
' MSSQL or Oracle). Most methods first call TestConn, which initializes that backend if it is not
' ready, and then hand the work to BaseDB or the backend's own module. The class also finds local
' SQL Server instances through the registry and test-opens them, creates temp tables whose names
' and creation differ per backend, and raises shared events around database switches and fills. It
' keeps doc_prop_vals, a table of reference counts per category and property, in step with
' document edits. The shared state is the lazily created m_db and the bGroupImport flag; while
' that flag is set, both the per-edit updates and the full rebuild methods do nothing, so it must
' be cleared before a rebuild.
Imports System.Collections.Generic
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.Common
Imports System.Data.OleDb
Imports AlleVia
Imports System
Imports Microsoft.Win32
Imports System.Data.SqlClient

Namespace DB
#Region "Admin"
Public Class Administrative

    'Public
    Public Const SQLPrefix = "xsmp95_"
    Friend Const maxGUIDS As Integer = 40

    Public Shared QS_useFastCatLoading As Boolean = True

    ''' <summary>
    ''' Raised by ChangeContext with the caller's flag, before the backend switches databases, and
    ''' by OnNewSACLoaded with True.
    ''' </summary>
    Public Shared Event DBContextChanged(ByVal recreate As Boolean)
    Public Shared Event NewDatabase()
    Public Shared Event NewDBInfo()
    ''' <summary>
    ''' Raised only by UseNewEMPTYDBInfo, between its two connection checks.
    ''' </summary>
    Friend Shared Event NewEmptyDB()
    ''' <summary>
    ''' BeforeDBChange is raised only by OnNewDBFill; AfterDBChange is raised by UseNewDBInfo and by
    ''' OnNewDBFill.
    ''' </summary>
    Public Shared Event BeforeDBChange()
    Public Shared Event AfterDBChange()

    ''' <summary>
    ''' Chooses which branch of setCatChange1 adjusts the doc_prop_vals counts.
    ''' </summary>
    Public Enum CatChangeEnum
        AddPropVal
        UpdatePropVal
        RemovePropVal
        RemovePropValNonSmap
    End Enum

    Public Enum eDBtestResult
        Noerror
        WrongVersion
        WrongLangs
        NotInitialized
        NotSmapDB
        WrongCaching
    End Enum

    ''' <summary>
    ''' Created on first access through DBInfo; nothing in this class replaces or clears it.
    ''' </summary>
    Private Shared m_db As BaseDBInfo

    ''' <summary>
    ''' While True, setCatChange1, deleteDataInDocPropVals and insertDataIntoDocPropVals return
    ''' without touching doc_prop_vals.
    ''' </summary>
    Public Shared bGroupImport As Boolean = False
    ''' <summary>
    ''' Succeeds only if the first column of some alanguage row equals LocalLRS.Lang. It throws
    ''' DBLanguageNotSupported when the query yields no table, no rows or no match, and it disposes
    ''' the DataSet before each return or throw.
    ''' </summary>
    Public Shared Sub TestLRSLangSupport()
        Dim dstst As New DataSet
        TestConn()
        RunSQLcmd("select id_lang from alanguage", dstst)
        If dstst.Tables.Count = 0 OrElse dstst.Tables(0).Rows.Count = 0 Then
            dstst.Dispose()
            Throw New DBLanguageNotSupported
        End If
        For Each dr As DataRow In dstst.Tables(0).Rows
            If CInt(dr.Item(0)) = LocalLRS.Lang Then
                dstst.Dispose()
                Return
            End If
        Next
        dstst.Dispose()
        Throw New DBLanguageNotSupported
    End Sub

    ''' <summary>
    ''' Case-insensitive. It is true only for exactly "localhost" or for "MACHINE\instance"; for a
    ''' machine named WS01, "ws01\SQLEXPRESS" gives True, while a bare "WS01" gives False.
    ''' </summary>
    Public Shared Function IsLocalServer(host As String) As Boolean
        If host.ToLower() = "localhost".ToLower() OrElse host.ToLower().StartsWith(Environment.MachineName.ToLower() + "\") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns tuples of (MACHINE\instance, CurrentVersion, "1" if Edition contains EXPRESS else
    ''' "0"). The registry view follows the OS bitness, so a 32-bit process on a 64-bit OS still
    ''' reads the 64-bit SQL Server keys.
    ''' </summary>
    Public Shared Function GetLocalServerInstances() As List(Of Tuple(Of String, String, String))

        Dim result As New List(Of Tuple(Of String, String, String))
        Dim registry_view As RegistryView = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)
        Dim root_registry_key As RegistryKey = Nothing
        Dim instance_names_registry_key As RegistryKey = Nothing
        Dim version_registry_key As RegistryKey = Nothing
        Dim setup_registry_key As RegistryKey = Nothing
        Try
            root_registry_key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registry_view)
            If root_registry_key IsNot Nothing Then
                ' Each value name under this key is an instance name, and its data is the instance
                ' id that locates that instance's CurrentVersion and Setup keys below.
                instance_names_registry_key = root_registry_key.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL", False)
                If instance_names_registry_key IsNot Nothing Then
                    For Each instance_name As String In instance_names_registry_key.GetValueNames()
                        Dim instance_id As String = If(instance_names_registry_key.GetValue(instance_name) IsNot Nothing, CStr(instance_names_registry_key.GetValue(instance_name)), Nothing)
                        If Not String.IsNullOrWhiteSpace(instance_id) Then
                            version_registry_key = root_registry_key.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" + instance_id + "\MSSQLSERVER\CurrentVersion", False)
                            setup_registry_key = root_registry_key.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\" + instance_id + "\Setup", False)
                            If version_registry_key IsNot Nothing AndAlso setup_registry_key IsNot Nothing Then
                                Dim version As String = If(version_registry_key.GetValue("CurrentVersion") IsNot Nothing, CStr(version_registry_key.GetValue("CurrentVersion")), Nothing)
                                Dim edition As String = If(setup_registry_key.GetValue("Edition") IsNot Nothing, CStr(setup_registry_key.GetValue("Edition")), Nothing)
                                edition = If(edition.ToUpper().Contains("EXPRESS"), "1", "0")
                                instance_name = Environment.MachineName & "\" & instance_name
                                result.Add(New Tuple(Of String, String, String)(instance_name, version, edition))
                            End If
                            ' The version and setup key variables are reused for the next
                            ' instance, so they are closed here on every iteration; the Finally
                            ' block covers an exception thrown partway through.
                            If version_registry_key IsNot Nothing Then version_registry_key.Close() : version_registry_key.Dispose()
                            If setup_registry_key IsNot Nothing Then setup_registry_key.Close() : setup_registry_key.Dispose()
                        End If
                    Next
                End If
            End If
            If result.Count > 0 Then
                ' Sorts Express instances ("1") first, then by version string in descending order.
                ' For example, ("X\A","14.0","0") and ("X\B","13.0","1") sort with B first,
                ' because the edition is compared before the version.
                result.Sort(
                    Function(x, y)
                        Dim express_compare As Integer = y.Item3.CompareTo(x.Item3)
                        If express_compare <> 0 Then Return express_compare
                        Return y.Item2.CompareTo(x.Item2)
                    End Function)
            Else
                ' When no instance is registered, a single "localhost" entry with version "000",
                ' marked Express, is returned, so callers still have a candidate.
                result.Add(New Tuple(Of String, String, String)("localhost", "000", "1"))
            End If
        Catch ex As Exception
            ' Any exception while reading the registry discards the partial results, so the caller
            ' gets an empty list instead of the localhost fallback.
            result.Clear()
        Finally
            If setup_registry_key IsNot Nothing Then setup_registry_key.Close() : setup_registry_key.Dispose()
            If version_registry_key IsNot Nothing Then version_registry_key.Close() : version_registry_key.Dispose()
            If instance_names_registry_key IsNot Nothing Then instance_names_registry_key.Close() : instance_names_registry_key.Dispose()
            If root_registry_key IsNot Nothing Then root_registry_key.Close() : root_registry_key.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Maps the default instance MACHINE\MSSQLSERVER to "localhost" and returns any other name
    ''' unchanged; the ByRef argument is not modified.
    ''' </summary>
    Public Shared Function GetNormalizedLocalInstanceString(ByRef name As String) As String
        Return IIf(name.Equals(Environment.MachineName & "\MSSQLSERVER", StringComparison.OrdinalIgnoreCase), "localhost", name).ToString()
    End Function

    ''' <summary>
    ''' Display form: the default instance keeps its full name with " (localhost)" appended, and
    ''' other names come back unchanged.
    ''' </summary>
    Public Shared Function GetDecoratedLocalInstanceString(ByRef name As String) As String
        Return IIf(name.Equals(Environment.MachineName & "\MSSQLSERVER", StringComparison.OrdinalIgnoreCase), name & " (localhost)", name).ToString()
    End Function

    ''' <summary>
    ''' Tries the instances in the sorted order of GetLocalServerInstances, opening master with
    ''' Windows authentication, and returns the raw name of the first one that opens. Open failures
    ''' are swallowed. If none opens, including when the list is empty, LocalDBNotFoundException is
    ''' thrown.
    ''' </summary>
    Public Shared Function GetPrefferedLocalSqlInstance() As String
        Dim result As String = Nothing
        Dim local_server_instances As List(Of Tuple(Of String, String, String)) = GetLocalServerInstances()
        For i As Integer = 0 To local_server_instances.Count - 1
            Dim connection As SqlConnection = Nothing
            Dim connection_string As String = "Data Source=" & GetNormalizedLocalInstanceString(local_server_instances(i).Item1) & ";Initial Catalog=master;Trusted_Connection=True"
            Try
                connection = New SqlConnection(connection_string)
                connection.Open()
                result = local_server_instances(i).Item1
                ' Exit Try still runs the Finally block, which closes the probe connection; the
                ' check after the Try then stops the loop.
                Exit Try
            Catch connection_open_exception As Exception
            Finally
                If connection IsNot Nothing Then
                    connection.Close()
                    connection = Nothing
                End If
            End Try
            If Not String.IsNullOrWhiteSpace(result) Then Exit For
        Next
        If String.IsNullOrWhiteSpace(result) Then Throw New LocalDBNotFoundException
        Return result
    End Function

    Public Shared Function Add_Path(ByVal path As String, ByVal STD As Boolean) As Boolean
        TestConn()
        Return BaseDB.add_path(path, STD, True)
    End Function

    Public Shared Function Delete_Path(ByVal path As String) As Boolean
        TestConn()
        Return BaseDB.delete_path(path)
    End Function

    ''' <summary>
    ''' prop_units, languages, doc_std_paths and doc_prop_values are silently skipped. The enum
    ''' member's name is passed on as the table name.
    ''' </summary>
    Public Shared Sub Truncate(ByVal table As TBLNames)
        TestConn()
        If table <> TBLNames.prop_units AndAlso table <> TBLNames.languages AndAlso table <> TBLNames.doc_std_paths AndAlso table <> TBLNames.doc_prop_values Then
            BaseDB.Truncate(table.ToString)
        End If
    End Sub

    Public Shared Sub AddPriority(ByVal id As Integer, ByVal id_lang As Integer, ByVal str As String)
        TestConn()
        BaseDB.addpriority(id, id_lang, str)
    End Sub

    ''' <summary>
    ''' MSSQL treats names starting with "#" as session-local temporary tables; the other backends
    ''' get no prefix.
    ''' </summary>
    Public Shared ReadOnly Property TempTablePrefix() As String
        Get
            If DBInfo.Typ = DBType.MSSQL Then
                Return "#"
            Else
                Return ""
            End If
        End Get
    End Property

    Public Shared ReadOnly Property DBInfo() As BaseDBInfo
        Get
            If m_db Is Nothing Then m_db = New BaseDBInfo
            Return m_db
        End Get
    End Property

    ''' <summary>
    ''' Dispatches on the backend type; for a type not listed, the function ends without a Return
    ''' and yields False.
    ''' </summary>
    Public Shared Function DropDatabase(ByVal DBname As String, ByRef err As String) As Boolean
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : Return Access.Dropdatabase(DBname, err)
            Case DBType.MySQL : Return Executive.mysql.dropdatabase(DBname, err)
            Case DBType.MSSQL : Return mssql.dropdatabase(DBname, err)
            Case DBType.Oracle : Return oracle.dropdatabase(DBname, err)
        End Select
    End Function

    ''' <summary>
    ''' Only Oracle does any work here; every other backend type returns False.
    ''' </summary>
    Public Shared Function UpdateDBStatistics() As Boolean
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.Oracle : Return oracle.OraUpdateStatistics()
        End Select
    End Function

    Public Shared Function CreateDatabase(ByVal DBName As String, ByVal path As String) As Boolean
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : Return Access.Createdatabase(DBName)
            Case DBType.MySQL : Return Executive.mysql.createdatabase(DBName, path)
            Case DBType.MSSQL : Return mssql.createdatabase(DBName, path)
            ' The Oracle branch creates a database user with the given name and path instead of a
            ' database.
            Case DBType.Oracle : Return oracle.createdatabaseuser(DBName, path, "smapPassword")
        End Select

    End Function

    ''' <summary>
    ''' Handlers run before the switch. Server backends then select DBInfo.DBName with usedb and
    ''' return its result, while Access returns True without switching.
    ''' </summary>
    Public Shared Function ChangeContext(ByVal recreate As Boolean) As Boolean
        TestConn()
        RaiseEvent DBContextChanged(recreate)
        Select Case (DBInfo.Typ)
            Case DBType.MySQL, DBType.MSSQL, DBType.Oracle
                Return usedb(DBInfo.DBName)
        End Select
        Return True
    End Function
    ''' <summary>
    ''' The event is raised first, and a connection failure afterwards is swallowed so that loading
    ''' is not interrupted.
    ''' </summary>
    Public Shared Sub OnNewSACLoaded()
        RaiseEvent DBContextChanged(True)
        Try
            TestConn()
        Catch
        End Try

    End Sub

    Public Shared Sub UseNewDBInfo()
        TestConn()
        RaiseEvent NewDBInfo()
        RaiseEvent AfterDBChange()

    End Sub

    Public Shared Sub UseNewEMPTYDBInfo()
        TestConn()
        RaiseEvent NewEmptyDB()
        ' Checks the connection again after the NewEmptyDB handlers have run, initializing
        ' whichever backend DBInfo names at that point.
        TestConn()

    End Sub

    ''' <summary>
    ''' Order: BeforeDBChange, then fillnewdb, then NewDatabase and AfterDBChange. If fillnewdb
    ''' throws, neither of the last two events is raised.
    ''' </summary>
    Public Shared Sub OnNewDBFill(ByVal PA As I_PropArray, ByVal langs As ArrSupportedLanguages, ByVal defl As [Language], ByVal ugsdb As String)
        RaiseEvent BeforeDBChange()
        TestConn()
        fillnewdb(PA, langs, defl, ugsdb, False)
        RaiseEvent NewDatabase()
        RaiseEvent AfterDBChange()
    End Sub

    Public Shared Function ReadPriority() As dsPrior
        TestConn()
        Return BaseDB.readpriority()
    End Function
    Public Shared Sub WritePriority(ByVal pr As dsPrior)
        TestConn()
        BaseDB.writepriority(pr)
    End Sub

    Public Shared Function Get_table(ByVal name As String) As DataSet
        TestConn()
        Return BaseDB.get_table(name)
    End Function

    ''' <summary>
    ''' The four counts come back through the ByRef arguments.
    ''' </summary>
    Public Shared Sub LoadDBInfo(ByRef CatCNT As Integer, ByRef stdCnt As Integer, ByRef userCnt As Integer, ByRef projCnt As Integer)
        TestConn()
        get_all_info(CatCNT, stdCnt, userCnt, projCnt)
    End Sub

    ''' <summary>
    ''' Unlike most members, this method and GetCategoryCount do not call TestConn first.
    ''' </summary>
    Public Shared Function GetAvailableExtensions() As String()
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.GetAvailableExtensions()
    End Function

    Public Shared Function GetCategoryCount() As Integer
        Return BaseDB.getcategorycount()
    End Function

    ''' <summary>
    ''' The name is "T" plus the 32 hex digits of a new GUID (33 characters), with "#" prepended on
    ''' MSSQL so the table is session-local. The caller must keep the returned name to drop the
    ''' table later with DropTempTable.
    ''' </summary>
    Public Shared Function CreateNewTempTable(ByVal params As String) As String
        Dim tname As String = "T" & System.Guid.NewGuid().ToString("N")
        If DBInfo.Typ = DBType.MSSQL Then
            tname = "#" & tname
        ElseIf DBInfo.Typ = DBType.ACCESS Then
            'nothing
        End If
        CreateTempTable(tname, params)
        Return tname
    End Function

    Public Shared Sub CreateTable(ByVal Table As String, ByVal params As String)
        TestConn()
        AlleVia.SMAP.Base.DB.Executive.BaseDB.createtable(Table, params)
    End Sub

    Public Shared Sub DropTable(ByVal Table As String)
        TestConn()
        AlleVia.SMAP.Base.DB.Executive.BaseDB.droptable(Table, DBInfo.Typ)
    End Sub

    ''' <summary>
    ''' Only MySQL has its own temp-table statement; the other backends create an ordinary table,
    ''' and on MSSQL it is the "#" name that makes it temporary. Registering the name afterwards has
    ''' an effect only on Access.
    ''' </summary>
    Friend Shared Sub CreateTempTable(ByVal Table As String, ByVal params As String)
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.MySQL : Executive.mysql.createtemptable(Table, params)
            Case DBType.MSSQL : CreateTable(Table, params)
            Case DBType.ACCESS : CreateTable(Table, params)
            Case DBType.Oracle : CreateTable(Table, params)
        End Select
        _addTempTable(Table)
    End Sub

    ''' <summary>
    ''' Mirrors CreateTempTable: MySQL uses its own temp-table drop, and the other backends drop an
    ''' ordinary table.
    ''' </summary>
    Public Shared Sub DropTempTable(ByVal Table As String)
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.MySQL : Executive.mysql.droptemptable(Table)
            Case DBType.MSSQL : DropTable(Table)
            Case DBType.ACCESS : DropTable(Table)
            Case DBType.Oracle : DropTable(Table)
        End Select
    End Sub

    ''' <summary>
    ''' params is inserted verbatim as the column definition; for example, table "t" with "qty
    ''' integer" runs "ALTER TABLE t ADD qty integer".
    ''' </summary>
    Public Shared Sub AddColumn(ByVal table As String, ByVal params As String)
        TestConn()
        Dim strSQL As String = String.Format("ALTER TABLE {0} ADD {1}", table, params)
        BaseDB.ExecQuery(strSQL)
    End Sub

    Friend Shared Sub _addTempTable(ByVal name As String)
        TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : Access._addtemptable(name)
        End Select
    End Sub

    ''' <summary>
    ''' Initializes the backend only when it reports that it is not ready; an unrecognized type does
    ''' nothing. ResetConn forces initialization whatever the state.
    ''' </summary>
    Public Shared Sub TestConn()
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : If Not Access.Isok Then Access.Init()
            Case DBType.MySQL : If Not Executive.mysql.isok Then Executive.mysql.init()
            Case DBType.MSSQL : If Not mssql.isok Then mssql.init()
            Case DBType.Oracle : If Not oracle.isok Then oracle.init()
        End Select
    End Sub

    Public Shared Sub ResetConn()
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : Access.Init()
            Case DBType.MySQL : Executive.mysql.init()
            Case DBType.MSSQL : mssql.init()
            Case DBType.Oracle : oracle.init()
        End Select
    End Sub

    ''' <summary>
    ''' Returns the shared connection object after making sure the backend is initialized.
    ''' </summary>
    Public Shared Function Get_Connection() As IDbConnection
        TestConn()
        Return myconn
    End Function

    ''' <summary>
    ''' Returns 0 for a backend type that is not listed.
    ''' </summary>
    Public Shared Function tmpcount(ByVal tmp As String) As Integer
        Select Case (DBInfo.Typ)
            Case DBType.ACCESS : Return Access.Tmpcount(tmp)
            Case DBType.MySQL : Return Executive.mysql.tmpcount(tmp)
            Case DBType.MSSQL : Return mssql.tmpcount(tmp)
            Case DBType.Oracle : Return oracle.tmpcount(tmp)
        End Select
    End Function

    Public Shared Sub getDocumentsFilepath(ByRef ds As DataSet)
        BaseDB.getDocumentsFilepath(ds)
    End Sub

    Public Shared Sub setGroupImport(ByVal groupImport As Boolean)
        bGroupImport = groupImport
    End Sub

    Public Shared Sub SetCatChange(ByVal catId As Integer)
    End Sub

    ''' <summary>
    ''' ref_count holds the number of prop_vals rows per (category, property). AddPropVal increments
    ''' an existing pair or inserts it with 1; for example, category 5 and property 12 with no row
    ''' gives (5,12,1), and a second add makes it 2.
    ''' </summary>
    Public Shared Sub setCatChange1(ByVal catId As Integer, ByVal idDoc As Integer, ByVal idProp As Integer, ByVal nonSmapOut As String, ByVal changeEnum As CatChangeEnum)
        If bGroupImport Then
            Return
        End If

        If changeEnum = CatChangeEnum.AddPropVal Then

            Dim vcnt As Integer = BaseDB.GetFirstRc("select count(*) from doc_prop_vals where id_cat = " + catId.ToString + " and id_prop = " + idProp.ToString)

            If vcnt > 0 Then
                ' MySQL safe-update mode rejects UPDATE and DELETE statements whose WHERE clause
                ' does not use a key, so it is switched off before each statement of this kind.
                If DBInfo.Typ = DBType.MySQL Then
                    BaseDB.ExecQuery("SET SQL_SAFE_UPDATES=0")
                End If
                BaseDB.ExecQuery("update doc_prop_vals set ref_count = ref_count + 1 where id_cat = " + catId.ToString + " and id_prop = " + idProp.ToString)
            Else
                BaseDB.ExecQuery("insert into doc_prop_vals (id_cat, id_prop, ref_count) values(" + catId.ToString + "," + idProp.ToString + ", 1 )")
            End If
        ElseIf changeEnum = CatChangeEnum.UpdatePropVal Then
            If DBInfo.Typ = DBType.MySQL Then
                BaseDB.ExecQuery("SET SQL_SAFE_UPDATES=0")
            End If
            ' Decrements only if prop_vals still has a row for this document and property; rows
            ' that reach zero are then deleted for every category.
            BaseDB.ExecQuery("update doc_prop_vals set ref_count = ref_count - 1 where id_cat = " + catId.ToString + " and id_prop IN (select id_prop from prop_vals where id_prop = " + idProp.ToString + " and id_doc = " + idDoc.ToString + ")")
            BaseDB.ExecQuery("delete from doc_prop_vals where ref_count = 0")
        ElseIf changeEnum = CatChangeEnum.RemovePropVal Then

            If DBInfo.Typ = DBType.MySQL Then
                BaseDB.ExecQuery("SET SQL_SAFE_UPDATES=0")
            End If
            ' catId is ignored here; the category comes from the documents row. Because both
            ' subqueries read documents and prop_vals, this must run before the document's rows
            ' are deleted, or nothing is decremented.
            BaseDB.ExecQuery("update doc_prop_vals set ref_count = ref_count - 1 where id_cat = (SELECT documents.id_cat FROM documents where documents.id_doc = " + idDoc.ToString + ") and id_prop IN (select id_prop from prop_vals where id_doc = " + idDoc.ToString + ")")
            BaseDB.ExecQuery("delete from doc_prop_vals where ref_count = 0")
        ElseIf changeEnum = CatChangeEnum.RemovePropValNonSmap Then
            If DBInfo.Typ = DBType.MySQL Then
                BaseDB.ExecQuery("SET SQL_SAFE_UPDATES=0")
            End If
            ' The comma list is normalized by ToIdList. If it ends up empty, the unfiltered update
            ' runs, so no empty "NOT IN ( )" clause is built.
            Dim excludedIds As String = If(String.IsNullOrEmpty(nonSmapOut), String.Empty, ToIdList(nonSmapOut))
            If String.IsNullOrEmpty(excludedIds) Then
                BaseDB.ExecQuery("update doc_prop_vals set ref_count = ref_count - 1 where id_cat = " + catId.ToString + " and id_prop IN (select id_prop from prop_vals where id_doc = " + idDoc.ToString + ")")
            Else
                BaseDB.ExecQuery("update doc_prop_vals set ref_count = ref_count - 1 where id_cat = " + catId.ToString + " and id_prop IN (select id_prop from prop_vals where id_doc = " + idDoc.ToString + ") and id_prop NOT IN (" + excludedIds + " )")
            End If

            BaseDB.ExecQuery("delete from doc_prop_vals where ref_count = 0")
        End If
    End Sub

    ''' <summary>
    ''' Splits on commas, skips blank parts and re-emits each part as an invariant integer; " 3,
    ''' ,07,12" becomes "3,7,12". A part that is not numeric makes Integer.Parse throw, so only
    ''' digits reach the SQL.
    ''' </summary>
    Private Shared Function ToIdList(ByVal ids As String) As String
        Dim parts As New List(Of String)
        For Each part As String In ids.Split(","c)
            Dim trimmed As String = part.Trim()
            If trimmed.Length = 0 Then Continue For
            Dim id As Integer = Integer.Parse(trimmed, Global.System.Globalization.NumberStyles.Integer, Global.System.Globalization.CultureInfo.InvariantCulture)
            parts.Add(id.ToString(Global.System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Together with insertCatIntoDocPropVals, this rebuilds the counts of a single category.
    ''' </summary>
    Public Shared Sub deleteCatInDocPropVals(ByVal idCat As Integer)
        BaseDB.ExecQuery("DELETE FROM doc_prop_vals WHERE id_cat = " & idCat)
    End Sub
    ''' <summary>
    ''' Copies the category's document ids into a temp table, then counts prop_vals rows per
    ''' property for those documents and inserts them with the category id as a literal column. For
    ''' example, category 5 with documents 1 and 2, each having property 12, gives (5,12,2). The
    ''' temp table is dropped even if an insert fails.
    ''' </summary>
    Public Shared Sub insertCatIntoDocPropVals(ByVal idCat As Integer)
        Dim tmpDocId As String = CreateNewTempTable("id_doc integer primary key")
        Try

            Dim str As String = "SELECT id_doc FROM documents WHERE id_cat = " & idCat
            BaseDB.ExecQuery("insert into " & tmpDocId & "  " & str.ToString)

            Dim strSQL As String
            strSQL = "SELECT " & idCat & ", prop_vals.id_prop, Count(prop_vals.id_prop) AS CountOfid_prop "
            strSQL += "FROM prop_vals INNER JOIN " & tmpDocId & " ON prop_vals.id_doc = " & tmpDocId & ".id_doc "
            strSQL &= "GROUP BY prop_vals.id_prop"

            BaseDB.ExecQuery("INSERT INTO doc_prop_vals (id_cat, id_prop, ref_count) " & strSQL)
        Finally
            DropTempTable(tmpDocId)
        End Try
    End Sub


    ''' <summary>
    ''' Clears every count; insertDataIntoDocPropVals rebuilds them. Both do nothing during a group
    ''' import.
    ''' </summary>
    Public Shared Sub deleteDataInDocPropVals()
        If Not bGroupImport Then
            BaseDB.ExecQuery("DELETE FROM doc_prop_vals  ")
        End If

    End Sub

    ''' <summary>
    ''' Full rebuild: one row per (category, property) with the number of prop_vals rows, the same
    ''' quantity that setCatChange1 maintains edit by edit.
    ''' </summary>
    Public Shared Sub insertDataIntoDocPropVals()
        If Not bGroupImport Then
            BaseDB.ExecQuery("INSERT INTO doc_prop_vals (id_cat, id_prop, ref_count) " & _
               "SELECT documents.id_cat, prop_vals.id_prop, Count(prop_vals.id_prop) AS CountOfid_prop " & _
               "FROM documents INNER JOIN prop_vals ON documents.id_doc = prop_vals.id_doc " & _
                "GROUP BY documents.id_cat, prop_vals.id_prop")
        End If
    End Sub

    Public Shared Function admin_ChangePathLoader(ByVal sOldPath As String) As DataSet
        TestConn()
        Return BaseDB.admin_changepathloader(sOldPath)
    End Function

    Public Shared Sub admin_updatePath(ByVal oldP As String, ByVal newP As String)
        TestConn()
        BaseDB.admin_updatepath(oldP, newP)
    End Sub

    ''' <summary>
    ''' When source is omitted, Nothing is passed on to BaseDB.updatefilepath.
    ''' </summary>
    Public Shared Sub UpdateFilePath(ByVal ID As Integer, ByVal newpath As String, Optional ByVal source As String = Nothing)
        TestConn()
        BaseDB.updatefilepath(ID, newpath, source)
    End Sub

    Public Shared Sub UpdateDocumentPaths(ByVal oldpath As String, ByVal newpath As String)
        TestConn()
        BaseDB.UpdateDocumentPaths(oldpath, newpath)
    End Sub

End Class
#End Region
End Namespace
