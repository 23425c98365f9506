Imports System.Reflection
Imports System.Windows.Forms
Imports AlleVia.SMAP.Base
Imports AlleVia.SMAP.Base.DB
Imports AlleVia.SMAP.Base.DB.Executive
Imports Xunit

''' <summary>
''' The database creators against the MariaDB server of this machine (127.0.0.1, user smap), through
''' the MySQL path.
''' </summary>
<Collection("Settings")>
Public Class DBCreatorTests
    Private Const Server As String = "127.0.0.1"

    Public Sub New()
        Settings.DBServerUser = "smap"
        Settings.DBServerPwd = "smap"
    End Sub

    ''' <summary>
    ''' An old GUID database that cannot be carried over: the user is told so, and not that the
    ''' upgrade is done.
    ''' </summary>
    <Fact>
    Public Sub FailedGuidUpgradeIsNotReportedAsDone()
        Const OldGuidDB As String = "xCP_localGUIDdb70"
        Exec("create database " & OldGuidDB)
        Try
            Dim said As List(Of String) = Answered(Sub() Call New MySQLDBCreator().FillGuidFromOld(Server))
            Assert.Single(said)
            Assert.StartsWith(LocalLRS.GetStr("dbGuidDbCovertFailed"), said(0))
        Finally
            Exec("drop database " & OldGuidDB)
        End Try
    End Sub

    ''' <summary>
    ''' A SQL Server login with a stored password that the server refuses fails, instead of being
    ''' made up for by the built-in logins; with no password stored, a built-in login still connects.
    ''' </summary>
    <Fact>
    Public Sub ARefusedStoredPasswordIsNotMadeUpForByTheBuiltInLogins()
        Settings.DBType = DBType.MySQL
        Settings.DBServer = Server
        Try
            Settings.DBServerPwd = "changed"
            Administrative.OnNewSACLoaded()
            Assert.False(New BuiltInLoginsServer().TestServerConnection("sqlhost", 1, False))
            Settings.DBServerPwd = ""
            Administrative.OnNewSACLoaded()
            Assert.True(New BuiltInLoginsServer().TestServerConnection("sqlhost", 1, False))
        Finally
            Settings.DBServerPwd = "smap"
            Administrative.OnNewSACLoaded()
        End Try
    End Sub

    ''' <summary>
    ''' A SQL Server that knows only the built-in logins.
    ''' </summary>
    Private Class BuiltInLoginsServer
        Inherits Mssqldbcreator

        Protected Overrides Sub Connect(ByVal server As String, ByVal fullDbName As String, ByVal user As String, ByVal pwd As String, Optional ByVal timeout As Integer = 0)
            If Not ((user = BaseDBInfo.SMAP_USER AndAlso (pwd = BaseDBInfo.SMAP_STRONGPWD OrElse pwd = BaseDBInfo.SMAP_PWD)) OrElse
                    (user = BaseDBInfo.SMAP_WEAKUSER AndAlso pwd = BaseDBInfo.SMAP_WEAKPWD)) Then
                Throw New InvalidOperationException("Login failed for user '" & user & "'.")
            End If
        End Sub
    End Class

    Private Shared Sub Exec(ByVal sql As String)
        Using c As New Global.MySql.Data.MySqlClient.MySqlConnection("data source=" & Server & ";user id=smap;password=smap;SslMode=None")
            c.Open()
            Call New Global.MySql.Data.MySqlClient.MySqlCommand(sql, c).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the action and answers each message box it shows, as a user would; gives their texts.
    ''' </summary>
    Private Shared Function Answered(ByVal action As Action) As List(Of String)
        Dim said As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.GetType().Name = "MessageBoxForm").ToList()
                                       said.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                                       box.Close()
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return said
    End Function
End Class
