' Holds the current database connection settings and the helpers around them: event-argument types
' that expose a row-update command as an ORASmapCommand, a debug logger that appends the caller's
' name and a message to a temp file, and a shared holder for a database name and server given on
' the command line. BaseDBInfo fills its fields from Settings when it is constructed and again
' whenever Administrative.DBContextChanged is raised. It uses the command-line name and server
' instead when DbSettingsFromCmdInfo.dbSettingsFromCmd is set, and rebuilds the list of
' user/password pairs to try. SetNewDBInfo changes only the in-memory fields; Write pushes values
' into Settings and saves them. Shared helpers map GUID database names to two-digit version
' numbers and back.
Option Explicit On 
Option Strict On

Imports System.Windows.Forms
Imports System.ComponentModel

Namespace DB.Executive

    ''' <summary>
    ''' Row-updating arguments whose Command is retyped as ORASmapCommand, while the value itself
    ''' stays stored in the base class as an IDbCommand.
    ''' </summary>
    Public Class ORASmapRowUpdatingEventArgs
        Inherits System.Data.Common.RowUpdatingEventArgs

        ''' <param name="row">DataRow to be inserted.</param>
        Public Sub New(row As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As System.Data.Common.DataTableMapping)
            MyBase.New(row, command, statementType, tableMapping)
        End Sub

        ''' <summary>
        ''' The command to be executed.
        ''' </summary>
        Public Shadows Property Command() As ORASmapCommand
            Get
                ' Casting through Object defers the check to run time, so a base command that is
                ' not an ORASmapCommand raises InvalidCastException here.
                Return CType(CObj(MyBase.Command), ORASmapCommand)
            End Get
            Set(ByVal value As ORASmapCommand)
                ' The value is stored as IDbCommand, so the base class and this property always
                ' see the same command object.
                MyBase.Command = CType(CObj(value), IDbCommand)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Counterpart of ORASmapRowUpdatingEventArgs for the row-updated event, with a read-only typed
    ''' Command.
    ''' </summary>
    Public Class ORASmapRowUpdatedEventArgs
        Inherits System.Data.Common.RowUpdatedEventArgs

        ''' <summary>
        ''' Getter for the command executed.
        ''' </summary>
        Public Shadows ReadOnly Property Command() As ORASmapCommand
            Get
                Return CType(CObj(MyBase.Command), ORASmapCommand)
            End Get
        End Property

        ''' <param name="row">DataRow to be inserted.</param>
        Public Sub New(row As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As System.Data.Common.DataTableMapping)
            MyBase.New(row, command, statementType, tableMapping)
        End Sub

    End Class

    Public Class LogWorker
        ''' <summary>
        ''' Writes one line made of the calling method's name, two spaces and the message, then an
        ''' extra blank line, to the debug file in the temp directory. For example, a call from Load
        ''' with "start" appends "Load  start". Any failure is swallowed by the empty Catch, and the
        ''' writer is closed in Finally.
        ''' </summary>
        Public Shared Sub WriteLog(ByVal message As String)
            Dim stackTrace As StackTrace = New StackTrace()
            ' Frame 0 is WriteLog itself and frame 1 is its caller, which supplies the method name
            ' written below.
            Dim frames() As StackFrame = stackTrace.GetFrames()
            Dim logFilePath As String = FileServer.BuildPath(FileServer.GetTempDirectory(), "smap_ora_dbg.txt")
            Dim swLog As System.IO.StreamWriter = Nothing
            Try
                If Not System.IO.File.Exists(logFilePath) Then
                    ' Create returns an open stream, which is closed at once so that the append
                    ' writer below can open the file.
                    System.IO.File.Create(logFilePath).Close()
                End If

                ' True opens the writer in append mode, so earlier entries are kept.
                swLog = My.Computer.FileSystem.OpenTextFileWriter(logFilePath, True)
                swLog.WriteLine(frames(1). _
            GetMethod().Name + "  " + message + System.Environment.NewLine)
            Catch
            Finally
                If Not swLog Is Nothing Then
                    swLog.Close()
                End If
            End Try
        End Sub


    End Class
    ''' <summary>
    ''' Shared fields are process-wide. Load reads cmdDBName and cmdServer only while
    ''' dbSettingsFromCmd is True, so set them before constructing BaseDBInfo or raising a context
    ''' change.
    ''' </summary>
    Public Class DbSettingsFromCmdInfo
        Public Shared dbSettingsFromCmd As Boolean
        Public Shared cmdDBName As String
        Public Shared cmdServer As String
    End Class
    ''' <summary>
    ''' Current database type, name, server and Oracle settings, plus the logins to try, kept in
    ''' sync with Settings through Load and Write.
    ''' </summary>
    Public Class BaseDBInfo
        'when the db version changes the custom fields GUID must be changed. The cusomFields GUID defined in 
        'cadpartner.log start with a large number corrisponding to the version.
        '.e.g. in version 7.0 startend with 70E8458D-CABD-4c20-845B...
        'by convention (arbitrary) we set the db version with the following format
        'majorversion*100 minorversion*10  (e.g. 7.0 is 700)
        Public Const SupportedDBVersion As Integer = 9500 '   <<<< here you set the current supported db version                        
        Public Const DBVersion As Integer = 10000

        Public Const LOCAL_SERVER As String = "localhost"
        Public Const MSSQLSERVER As String = "MSSQLSERVER"
        Public Const NO_ACCESSIBLE_LOCAL_INSTANCE_FOUND As String = "No Accessible Local Instance Found."
        ''' <summary>
        ''' Each GUID database version has an Access file name and a SQL database name. Adding a
        ''' version needs a new pair here and a branch in both GetGuidDbVersionFromName and
        ''' GetGuidDbName.
        ''' </summary>
        Public Const ACCESS_GUIDDB_NAME_60 As String = "localGUIDdb.guid"     'GUIDdb file for version 6.0
        Public Const SQL_GUIDDB_NAME_60 As String = "xCP_localGUIDdb"     'GUIDdb file for version 6.0
        Public Const ACCESS_GUIDDB_NAME_65 As String = "localGUIDdb65.guid"     'GUIDdb file for version 6.5
        Public Const SQL_GUIDDB_NAME_65 As String = "xCP_localGUIDdb65"     'GUIDdb file for version 6.5
        Public Const ACCESS_GUIDDB_NAME_70 As String = "localGUIDdb70.guid"     'GUIDdb file for version 7.0
        Public Const SQL_GUIDDB_NAME_70 As String = "xCP_localGUIDdb70"     'GUIDdb file for version 7.0
        Public Const ACCESS_GUIDDB_NAME_90 As String = "localGUIDdb90.guid"     'GUIDdb file for version 9.0    
        Public Const SQL_GUIDDB_NAME_90 As String = "xCP_localGUIDdb90"     'GUIDdb file for version 9.0
        Public Const ACCESS_GUIDDB_NAME_95 As String = "localGUIDdb95.guid"     'GUIDdb file for version 9.5    
        Public Const SQL_GUIDDB_NAME_95 As String = "xCP_localGUIDdb95"     'GUIDdb file for version 9.5

        Public Const Mysql_SCRIPT As String = "mysql.script"
        Public Const Mysql_GUID_SCRIPT As String = "mysqlGUID95.script"
        Public Const Mssql_SCRIPT As String = "mssql.script"
        Public Const Mssql_GUID_SCRIPT As String = "MSSQLguid95.script"
        Public Const Oracle_SCRIPT As String = "ORA.script"
        Public Const Oracle_GUID_SCRIPT As String = "ORAGUID.script"
        ''' <summary>
        ''' Load combines SMAP_USER and SMAP_WEAKUSER with these passwords into the fallback login
        ''' list.
        ''' </summary>
        Public Const SMAP_WEAKUSER As String = "cadpartner"
        Public Const SMAP_WEAKPWD As String = "<WEAK_PASSWORD>"
        Public Const SMAP_USER As String = "cadpartner123"
        Public Const SMAP_PWD As String = "<PASSWORD>"
        Public Const SMAP_STRONGPWD As String = "<STRONG_PASSWORD>"
        Public Const SMAP_ORA_ROOTUSER As String = "xsmpsys96_cadpartner_root"
        Public Const SMAP_ORA_SMAPSYS_PWD As String = "<ORA_SYS_PASSWORD>"
        Public Const SMAP_ORA_USER_PWD As String = "<ORA_USER_PASSWORD>"
        Public Const UGS_DBTEMPLATE As String = "template.ugs"  'Template Database Name
        Public Const ST5_DBTEMPLATE As String = "template.st5"  'Template Database Name
        Public Const ST5_DBTEMPLATEFLG As String = "template.st5flg"  'Flag for the template db
        Public Const ST5_DBTEMPLATEFLGEXT As String = ".st5flg"
        Public Const ST5_DBTEMPLATEWALEXT As String = ".ugs-wal"
        Public Const SMAP_DBTEMPLATE As String = "template.db"  'Template Database Name
        Public Const SMAP_AccessGUIDDBTEMPLATE As String = "template.guid"  'Template Database Name
        Public Const GUIDdefMy As String = "guiddefmy.xml"  'GUIDdef file for SQL  (local DB as Table)
        Public Const GUIDdefMS As String = "guiddef.xml" 'GUIDdef file for SQLServer (local DB as Dataset)
        Public Const GUIDdefORA As String = "ORAGuidDef.xml" 'GUIDdef file for Oracle (local DB as Dataset)
        Public Const MerkGUIDdef As String = "merklng.xml" 'GUIDdef file for Access (local DB as Dataset)
        Public Const MerkGUIDdefORA As String = "ORAMerkLng.xml" 'GUIDdef file for Oracle (local DB as Dataset)
        ''' <summary>
        ''' These fields are set by Load from Settings or by SetNewDBInfo, and read through the
        ''' properties below.
        ''' </summary>
        Protected m_FullDBName As String
        Protected m_Server As String
        Protected m_Typ As DBType
        Protected m_Port As String
        Protected m_SID As String
        Protected m_OracleDefTableSpace As String
        Protected m_IsServerLocal As Boolean
        Protected bOnline As Boolean = False

        ''' <summary>
        ''' Each tuple holds the user in Item1 and the password in Item2. Load replaces the whole
        ''' list instead of clearing it, so a reference taken earlier keeps the old entries.
        ''' </summary>
        Protected m_usrPwdLoginList As New List(Of Tuple(Of String, String))()

        ''' <summary>
        ''' Compares lowercased strings, so any casing matches; for example "XCP_LOCALGUIDDB90"
        ''' returns 90. An unknown name returns 0 instead of throwing, and a Nothing name fails at
        ''' ToLower.
        ''' </summary>
        Public Shared Function GetGuidDbVersionFromName(ByVal dbname As String) As Integer
            Dim currname As String = dbname.ToLower

            If currname = ACCESS_GUIDDB_NAME_60.ToLower OrElse currname = SQL_GUIDDB_NAME_60.ToLower Then
                GetGuidDbVersionFromName = 60
            ElseIf currname = ACCESS_GUIDDB_NAME_65.ToLower OrElse currname = SQL_GUIDDB_NAME_65.ToLower Then
                GetGuidDbVersionFromName = 65
            ElseIf currname = ACCESS_GUIDDB_NAME_70.ToLower OrElse currname = SQL_GUIDDB_NAME_70.ToLower Then
                GetGuidDbVersionFromName = 70
            ElseIf currname = ACCESS_GUIDDB_NAME_90.ToLower OrElse currname = SQL_GUIDDB_NAME_90.ToLower Then
                GetGuidDbVersionFromName = 90
            ElseIf currname = ACCESS_GUIDDB_NAME_95.ToLower OrElse currname = SQL_GUIDDB_NAME_95.ToLower Then
                GetGuidDbVersionFromName = 95
            Else
                GetGuidDbVersionFromName = 0
            End If
        End Function
        ''' <summary>
        ''' Inverse of GetGuidDbVersionFromName, taking the same two-digit form (95, not 9500).
        ''' Access gets the file names, while MySQL, MSSQL and Oracle share the SQL names; for
        ''' example, 95 with MSSQL gives "xCP_localGUIDdb95". Any other version or type throws
        ''' ArgumentException carrying that value.
        ''' </summary>
        Public Shared Function GetGuidDbName(ByVal ver As Integer, db As DBType) As String
            Select Case db
                Case DBType.ACCESS
                    Select Case ver
                        Case 60
                            GetGuidDbName = ACCESS_GUIDDB_NAME_60
                        Case 65
                            GetGuidDbName = ACCESS_GUIDDB_NAME_65
                        Case 70
                            GetGuidDbName = ACCESS_GUIDDB_NAME_70
                        Case 90
                            GetGuidDbName = ACCESS_GUIDDB_NAME_90
                        Case 95
                            GetGuidDbName = ACCESS_GUIDDB_NAME_95
                        Case Else
                            Throw New ArgumentException(ver.ToString)
                    End Select
                Case DBType.MySQL, DBType.MSSQL, DBType.Oracle
                    Select Case ver
                        Case 60
                            GetGuidDbName = SQL_GUIDDB_NAME_60
                        Case 65
                            GetGuidDbName = SQL_GUIDDB_NAME_65
                        Case 70
                            GetGuidDbName = SQL_GUIDDB_NAME_70
                        Case 90
                            GetGuidDbName = SQL_GUIDDB_NAME_90
                        Case 95
                            GetGuidDbName = SQL_GUIDDB_NAME_95
                        Case Else
                            Throw New ArgumentException(ver.ToString)
                    End Select
                Case Else
                    Throw New ArgumentException(db.ToString)
            End Select
        End Function

        Public Sub New()
            ' The exit handler disposes the shared connection objects when the application closes.
            AddHandler Application.ApplicationExit, AddressOf OnAppExit
            ' Fields are filled before the context handler is attached, so the instance is usable
            ' even if no context change is ever raised.
            Load(True)

            ' Every later context change reruns Load, so the fields and login list follow the
            ' saved settings.
            AddHandler Administrative.DBContextChanged, AddressOf Load
            'get a new GUID
            tmp_GUIDTable = Guid.NewGuid().ToString("N")
            'and adjust it
            tmp_GUIDTable = "T" + tmp_GUIDTable


            Dim d As String = Me.DBName.Trim
            If d <> "" Then

            End If
        End Sub
        ''' <summary>
        ''' Access names are returned unchanged. For other types, every "xsmp95_" is removed, so
        ''' "xsmp95_Parts" shows as "Parts", undoing the prefix SetNewDBInfo adds for MSSQL.
        ''' </summary>
        Public Function DisplayName() As String
            If Typ = DBType.ACCESS Then
                Return DBName
            End If
            Return DBName.Replace("xsmp95_", "")
        End Function
        ''' <summary>
        ''' The type, Oracle port, SID, tablespace and locality always come from Settings. Only the
        ''' database name and server can come from the command-line holder.
        ''' </summary>
        Private Sub Load(ByVal recreate As Boolean)
            UGS.Kill()

            m_Typ = Settings.DBType

            If Not DbSettingsFromCmdInfo.dbSettingsFromCmd Then
                m_FullDBName = Settings.DBName
                m_Server = Settings.DBServer
            Else
                m_FullDBName = DbSettingsFromCmdInfo.cmdDBName
                m_Server = DbSettingsFromCmdInfo.cmdServer
            End If

            m_Port = Settings.OraclePort
            m_SID = Settings.OracleSID
            m_OracleDefTableSpace = Settings.OracleDefTableSpace
            m_IsServerLocal = Settings.IsServerLocal

            ' A fresh list on each call keeps repeated reloads from accumulating duplicate logins.
            m_usrPwdLoginList = New List(Of Tuple(Of String, String))()
            Dim strPwd As String = Settings.DBServerUserPwd
            ' A stored password is the only login tried. Only when none is stored (empty or
            ' whitespace) are the fixed logins tried, in list order from strongest to weakest.
            If Not String.IsNullOrWhiteSpace(strPwd) Then
                m_usrPwdLoginList.Add(New Tuple(Of String, String)(SMAP_USER, strPwd))
            Else
                m_usrPwdLoginList.Add(New Tuple(Of String, String)(SMAP_USER, SMAP_STRONGPWD))
                m_usrPwdLoginList.Add(New Tuple(Of String, String)(SMAP_USER, SMAP_PWD))
                m_usrPwdLoginList.Add(New Tuple(Of String, String)(SMAP_WEAKUSER, SMAP_WEAKPWD))
            End If

        End Sub
        ''' <summary>
        ''' Persists the given values straight to Settings without touching this instance's fields,
        ''' and leaves IsServerLocal in Settings as it was.
        ''' </summary>
        Public Sub Write(ByVal adbtyp As DBType, ByVal aserver As String, ByVal adbname As String, _
                         ByVal aPort As String, ByVal aSID As String, ByVal aOracleDefTableSpace As String)
            Settings.DBType = adbtyp
            Settings.DBName = adbname
            Settings.DBServer = aserver
            Settings.OraclePort = aPort
            Settings.OracleSID = aSID
            Settings.OracleDefTableSpace = aOracleDefTableSpace
            Settings.SaveSettings()
        End Sub
        ''' <summary>
        ''' Persists the instance's type, name, server and locality, but not port, SID or
        ''' tablespace; call it after SetNewDBInfo to keep those changes.
        ''' </summary>
        Public Sub Write()
            Settings.DBType = Typ
            Settings.DBName = Me.DBName
            Settings.DBServer = Me.Server
            Settings.IsServerLocal = Me.IsServerLocal
            Settings.SaveSettings()
        End Sub
        ''' <summary>
        ''' Changes only the in-memory fields; nothing is saved until Write is called. Omitted
        ''' Oracle arguments default to "", so they clear any values loaded earlier.
        ''' </summary>
        Public Sub SetNewDBInfo(ByVal aServer As String, ByVal aDBName As String, ByVal aTYP As DBType,
                                ByVal aUser As String, ByVal aPW As String,
                                Optional ByVal aPort As String = "", Optional ByVal aSID As String = "",
                                Optional ByVal aOracleDefTableSpace As String = "",
                                Optional ByVal dbNameParamContainsPrefix As Boolean = True,
                                Optional isServerLocal As Boolean = True)

            m_Typ = aTYP

            ' Typ already returns the type just assigned. For example, MSSQL with "Parts" and
            ' dbNameParamContainsPrefix False stores "xsmp95_Parts"; any other type, or the flag
            ' left True, keeps the name as given.
            If Typ = DBType.MSSQL And Not dbNameParamContainsPrefix Then
                m_FullDBName = String.Format("{0}{1}", "xsmp95_", aDBName)
            Else
                m_FullDBName = aDBName
            End If

            m_Server = aServer
            m_Port = aPort
            m_SID = aSID
            m_OracleDefTableSpace = aOracleDefTableSpace
            m_IsServerLocal = isServerLocal
        End Sub
        Public Sub WriteNewUGSPath(ByVal path As String)
            ' Delegates to BaseDB, which does the work of storing the path.
            Executive.BaseDB.writenewugspath(path)

        End Sub

        ''' <summary>
        ''' Returns the live list, not a copy, so changes made by callers affect later logins until
        ''' the next Load.
        ''' </summary>
        Public ReadOnly Property UserPasswordLoginList As List(Of Tuple(Of String, String))
            Get
                Return m_usrPwdLoginList
            End Get
        End Property

        Public ReadOnly Property IsServerLocal As Boolean
            Get
                Return m_IsServerLocal
            End Get
        End Property
        Public ReadOnly Property Server() As String
            Get
                Return m_Server
            End Get
        End Property
        Public ReadOnly Property DBName() As String
            Get
                Return m_FullDBName
            End Get
        End Property
        Public ReadOnly Property Typ() As DBType
            Get
                Return m_Typ
            End Get
        End Property
        ''' <summary>
        ''' Port, SID and OracleDefTableSpace can be set directly, but only the parameterized Write
        ''' persists them.
        ''' </summary>
        Public Property Port() As String
            Get
                Return m_Port
            End Get
            Set(ByVal Value As String)
                m_Port = Value
            End Set
        End Property
        Public Property SID() As String
            Get
                Return m_SID
            End Get
            Set(ByVal value As String)
                m_SID = value
            End Set
        End Property
        Public Property OracleDefTableSpace() As String
            Get
                Return m_OracleDefTableSpace
            End Get
            Set(ByVal value As String)
                m_OracleDefTableSpace = value
            End Set
        End Property
        Private m_readSEApps As Boolean
        ''' <summary>
        ''' Under BUILD_ITS branding this always reads True, and assignments are ignored, leaving
        ''' m_readSEApps unchanged.
        ''' </summary>
        Public Property ReadSEApps As Boolean
            Get
                If Branding.BrandingType = BRANDING_TYPE.BUILD_ITS Then Return True
                Return m_readSEApps
            End Get
            Set(ByVal value As Boolean)
                If Branding.BrandingType = BRANDING_TYPE.BUILD_ITS Then Return
                m_readSEApps = value
            End Set
        End Property

        ''' <summary>
        ''' These connection objects are shared within the assembly and are released in OnAppExit.
        ''' </summary>
        Friend Myconn As System.Data.IDbConnection
        Friend MyAdapt As System.Data.IDbDataAdapter
        Friend Mycmd As System.Data.IDbCommand


        Private Sub OnAppExit(ByVal sender As Object, ByVal e As EventArgs)
            'release the connection and the command on exit, so that the database client
            'does not keep pending usages after the application is closed

            If Not Myconn Is Nothing Then

                ' Any exception from the disposal steps is caught, so the application can still
                ' exit if the client fails to release.
                Try
                    Myconn.Dispose()
                    Mycmd.Connection = Nothing
                    Mycmd.Dispose()
                    MyAdapt = Nothing
                Catch ex As Exception
                    'intentionally left empty
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Set once per instance in the constructor to "T" followed by 32 hex digits, so each
        ''' instance gets its own name.
        ''' </summary>
        Public tmp_GUIDTable As String
    End Class
End Namespace
