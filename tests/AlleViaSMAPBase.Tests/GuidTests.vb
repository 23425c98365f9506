Imports AlleVia.SMAP.Base
Imports AlleVia.SMAP.GUIDS
Imports AlleVia.Common.Streams
Imports MySql.Data.MySqlClient
Imports Xunit

''' <summary>
''' The MySQL GUID client against a uniquely named GUID database on this machine's MariaDB.
''' </summary>
Public Class GuidTests
    Private Const Server As String = "127.0.0.1"
    Private Const Login As String = "server=127.0.0.1;user id=smap;password=smap;SslMode=None"

    ''' <summary>
    ''' Creates a GUID database from the shipped script, with the given schema version.
    ''' </summary>
    Private Shared Function NewGuidDB(ByVal version As String) As String
        Dim name As String = "tguid" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim script As String = IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(GuidDBClient).Assembly.Location), "mysqlGUID95.script"))
        Using cn As New MySqlConnection(Login)
            cn.Open()
            Dim cm As MySqlCommand = cn.CreateCommand()
            cm.CommandText = "create database " & name & "; use " & name & "; " & script & "; update dbprops set value='" & version & "'"
            cm.ExecuteNonQuery()
        End Using
        Return name
    End Function

    Private Shared Sub Drop(ByVal name As String)
        Using cn As New MySqlConnection(Login)
            cn.Open()
            Dim cm As MySqlCommand = cn.CreateCommand()
            cm.CommandText = "drop database " & name
            cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A category whose links could not be written is not kept, so the next call writes them.
    ''' </summary>
    <Fact>
    Public Sub ACategoryWhoseLinksFailIsWrittenWholeLater()
        Dim db As String = NewGuidDB("9.5")
        Try
            Using c As New mysqlguiddbclient(Server, db, "smap", "smap")
                Dim gCat As String = Guid.NewGuid().ToString("N"), gChar As String = Guid.NewGuid().ToString("N")
                c.SetChar("Length", Common.Language.English, gChar, UNIT_CLASS.uccDistance, PROP_CLASS.CUSTOM)
                Assert.Equal(-1, c.SetCategory(New String() {Nothing}, "Fasteners\Bolts", Common.Language.English, gCat, 1))
                Dim idCat As Integer = c.SetCategory(New String() {gChar}, "Fasteners\Bolts", Common.Language.English, gCat, 1)
                Assert.Equal(New String() {gChar}, c.GetCatChars(idCat))
            End Using
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A database of another schema version is refused, and the connection opened for it is closed.
    ''' </summary>
    <Fact>
    Public Sub AWrongVersionLeavesNoConnectionOpen()
        Dim db As String = NewGuidDB("8.0")
        Try
            Assert.Throws(Of DB.DBWrongVersionException)(Function() New mysqlguiddbclient(Server, db, "smap", "smap"))
            MySqlConnection.ClearAllPools()
            Using cn As New MySqlConnection(Login)
                cn.Open()
                Dim cm As MySqlCommand = cn.CreateCommand()
                cm.CommandText = "select count(*) from information_schema.processlist where db='" & db & "'"
                ' The server may take a moment to see a closed connection go.
                Dim open As Long
                For i As Integer = 1 To 20
                    open = CLng(cm.ExecuteScalar())
                    If open = 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal(0L, open)
            End Using
        Finally
            Drop(db)
        End Try
    End Sub
End Class
