' SQL Server client for the UGS GUID database. Connect builds the SqlClient connection, command
' and adapter from the settings the base constructor stored, opens the connection and binds the
' command to it.
Imports AlleVia.SMAP.Base
Imports System.Data.SqlClient
Imports AlleVia.Common

Namespace Global.AlleVia.SMAP.GUIDS
Public Class ugsmssqlguiddbclient
Inherits mssqlguiddbclient
    Public Overrides ReadOnly Property Type As Base.GUID_DB
        Get
            Return Base.GUID_DB.UGS
        End Get
    End Property
    Public Sub New(ByVal serv As String, ByVal dbname As String, ByVal auser As String, ByVal apwd As String)
        MyBase.New(serv, dbname, auser, apwd)
	End Sub
	Protected Overrides Sub Connect()
        conn = New SqlClient.SqlConnection
        cmd = New SqlClient.SqlCommand
        Adapt = New SqlClient.SqlDataAdapter

        Dim csb As New system.Data.SqlClient.SqlConnectionStringBuilder
        csb.PersistSecurityInfo = False
        csb.UserID = User
        csb.Password = PWD
        csb.InitialCatalog = DBName
        csb.DataSource = Server
        csb.PacketSize = 4096
        ' An empty or Nothing user switches to Windows integrated authentication instead of the
        ' stored user and password.
        csb.IntegratedSecurity = String.IsNullOrEmpty(User)
        Dim Connectionstring = csb.ToString
        conn.ConnectionString = Connectionstring
        conn.Open()
        cmd.Connection = conn
    End Sub
End Class
End Namespace
