Imports System.Net.Sockets

Namespace Licensing

    ''' <summary>
    ''' Asks the licence server for product licences. The server ("host:port") is registered for
    ''' the user or the machine under REG_LICENSE_SERVER. The client sends one text line per
    ''' request ("GET product user@machine", "RELEASE product ...", "PRODUCTS") and the server
    ''' answers with one line; only "GRANTED company;type" grants a licence.
    ''' </summary>
    Public Class LicenseClient

        Public Enum LIC_CLIENT_STATUS
            NotAsked
            OK
            NoServiceSelectedError
            ServerUnreachable
            Refused
        End Enum

        Public Const REG_LICENSE As String = "License"
        Public Const REG_LICENSE_SERVER As String = "Server"
        Private Const TIMEOUT_MS As Integer = 5000

        Private ReadOnly m_Granted As New List(Of LIC_PRODUCTS)

        Public ReadOnly Property Status As LIC_CLIENT_STATUS = LIC_CLIENT_STATUS.NotAsked
        Public ReadOnly Property Product As LIC_PRODUCTS = LIC_PRODUCTS.UNDEF
        Public ReadOnly Property Company As String = ""
        Public ReadOnly Property LicenseType As String = ""
        Public ReadOnly Property Expiration As DateTime = DateTime.MinValue
        Public ReadOnly Property DurationLeft As Integer = -1

        ''' <summary>
        ''' bSilent: the client shows no message of its own.
        ''' </summary>
        Public Sub New(ByVal bSilent As Boolean)
        End Sub

        Public Shared ReadOnly Property Server As String
            Get
                Return RegServer.GetUserSetting(REG_LICENSE, REG_LICENSE_SERVER, RegServer.GetMachineTopSetting(REG_LICENSE & REG_LICENSE_SERVER, ""))
            End Get
        End Property

        ''' <summary>
        ''' Sends one request; Nothing when no server is registered or it cannot be reached.
        ''' </summary>
        Private Function Ask(ByVal request As String) As String
            Dim srv As String = Server
            If String.IsNullOrEmpty(srv) OrElse srv.IndexOf(":"c) < 1 Then
                _Status = LIC_CLIENT_STATUS.NoServiceSelectedError
                Return Nothing
            End If
            Try
                Using tc As New TcpClient()
                    If Not tc.ConnectAsync(srv.Substring(0, srv.LastIndexOf(":"c)), CInt(srv.Substring(srv.LastIndexOf(":"c) + 1))).Wait(TIMEOUT_MS) Then Throw New TimeoutException()
                    tc.ReceiveTimeout = TIMEOUT_MS
                    Using s As NetworkStream = tc.GetStream(), w As New IO.StreamWriter(s), r As New IO.StreamReader(s)
                        w.WriteLine(request & " " & FileUtils.GetLogin(srv) & "@" & Environment.MachineName)
                        w.Flush()
                        Return r.ReadLine()
                    End Using
                End Using
            Catch ex As Exception
                _Status = LIC_CLIENT_STATUS.ServerUnreachable
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Asks for the product (UNDEF: the product this client holds, else the base licence).
        ''' </summary>
        Public Function GetLicense(ByVal product As LIC_PRODUCTS, ByVal bSilent As Boolean) As Boolean
            If product = LIC_PRODUCTS.UNDEF Then product = If(_Product = LIC_PRODUCTS.UNDEF, LIC_PRODUCTS.SERVER, _Product)
            Dim answer As String = Ask("GET " & product.ToString())
            If answer Is Nothing Then Return False
            If Not answer.StartsWith("GRANTED ") Then
                _Status = LIC_CLIENT_STATUS.Refused
                Return False
            End If
            Dim info As String() = answer.Substring(8).Split(";"c)
            _Company = info(0)
            _LicenseType = If(info.Length > 1, info(1), "")
            _Product = product
            m_Granted.Add(product)
            _Status = LIC_CLIENT_STATUS.OK
            Return True
        End Function

        Public Sub ReleaseLicense()
            For Each p As LIC_PRODUCTS In m_Granted
                Ask("RELEASE " & p.ToString())
            Next
            m_Granted.Clear()
            _Product = LIC_PRODUCTS.UNDEF
        End Sub

        ''' <summary>
        ''' The catalogue licences this client holds.
        ''' </summary>
        Public Function CatLicInfo(Optional ByVal bSilent As Boolean = True) As LIC_PRODUCTS()
            Return m_Granted.Where(Function(p) p >= LIC_PRODUCTS.Fasteners_001 AndAlso p <= LIC_PRODUCTS.Demo_999).ToArray()
        End Function

        ''' <summary>
        ''' The products the server offers ("PRODUCTS" answered by "AVAILABLE p1;p2...").
        ''' </summary>
        Public Function GetAllAvailableProducts(ByVal bSilent As Boolean) As LIC_PRODUCTS()
            Dim answer As String = Ask("PRODUCTS")
            If answer Is Nothing OrElse Not answer.StartsWith("AVAILABLE ") Then Return New LIC_PRODUCTS() {}
            Return answer.Substring(10).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) CType([Enum].Parse(GetType(LIC_PRODUCTS), p), LIC_PRODUCTS)).ToArray()
        End Function

        ''' <summary>
        ''' The product that licenses a catalogue: the numbered catalogues have their own product,
        ''' every other catalogue needs none.
        ''' </summary>
        Public Shared Function TranslateCatalogID2Product(ByVal catalog As AlleVia.Common.Streams.CATALOG_ID) As LIC_PRODUCTS
            Select Case CInt(catalog)
                Case 1 : Return LIC_PRODUCTS.Fasteners_001
                Case 2 : Return LIC_PRODUCTS.Bearings_002
                Case 3 : Return LIC_PRODUCTS.Pins_003
                Case 4 : Return LIC_PRODUCTS.Profiles_004
                Case 9 : Return LIC_PRODUCTS.Plant_Design_009
                Case 999 : Return LIC_PRODUCTS.Demo_999
                Case Else : Return LIC_PRODUCTS.UNDEF
            End Select
        End Function
    End Class
End Namespace
