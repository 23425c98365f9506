Imports AlleVia.SMAP.Base
Imports AlleVia.SMAP.Base.Licensing
Imports Xunit

''' <summary>
''' Putting this class in the xUnit collection named "Settings" stops its tests from running in
''' parallel with SettingsTests, which also write the shared registry values and static settings.
''' </summary>
<Collection("Settings")>
Public Class LicenseClientTests
    ''' <summary>
    ''' Points the stored licence-server setting at the given value for one test only. The old value
    ''' is read first and written back in Finally, so a failed assertion still leaves the registry
    ''' as it was.
    ''' </summary>
    Private Shared Sub WithServer(ByVal server As String, ByVal test As Action)
        Dim before As String = RegServer.GetUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "")
        RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, server)
        Try
            test()
        Finally
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, before)
        End Try
    End Sub

    <Fact>
    Public Sub TheServerRefusesEveryLicence()
        ' The server is built with 0, but its Port property is what goes into the "localhost:port"
        ' setting. Using stops the server once the test body has run.
        Using srv As New LicenseServer.RefusingLicenseServer(0)
            WithServer("localhost:" & srv.Port,
                Sub()
                    Dim lic As New LicenseClient(True)
                    ' After a refusal, GetLicense returns False and the status is Refused. The
                    ' product also stays UNDEF, and both catalogue-info and available-product
                    ' lists come back empty.
                    Assert.False(lic.GetLicense(LIC_PRODUCTS.Fasteners_001, True))
                    Assert.Equal(LicenseClient.LIC_CLIENT_STATUS.Refused, lic.Status)
                    Assert.Equal(LIC_PRODUCTS.UNDEF, lic.Product)
                    Assert.Empty(lic.CatLicInfo())
                    Assert.Empty(lic.GetAllAvailableProducts(True))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutAServerNoLicenceIsGranted()
        ' An empty server setting fails before any connection attempt, with NoServiceSelectedError
        ' rather than ServerUnreachable.
        WithServer("", Sub()
                           Dim lic As New LicenseClient(False)
                           Assert.False(lic.GetLicense(LIC_PRODUCTS.UNDEF, True))
                           Assert.Equal(LicenseClient.LIC_CLIENT_STATUS.NoServiceSelectedError, lic.Status)
                       End Sub)
        WithServer("localhost:1", Sub()
                                      Dim lic As New LicenseClient(False)
                                      Assert.False(lic.GetLicense(LIC_PRODUCTS.SERVER, True))
                                      Assert.Equal(LicenseClient.LIC_CLIENT_STATUS.ServerUnreachable, lic.Status)
                                  End Sub)
    End Sub

    <Fact>
    Public Sub LoadingSettingsWithALicenceStopsAtTheGate()
        ' The GUID in "N" format is 32 hex digits with no hyphens, so each run gets its own config
        ' folder.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-lic-" & Guid.NewGuid().ToString("N"))
        Dim before As String = RegServer.GetUserSetting("Settings", "ConfigFolder", "")
        Try
            BaseSettings.InititializeSettings()
            BaseSettings.ConfigFolder = folder
            Settings.DBName = "parts"
            Assert.True(Settings.SaveSettings())
            Using srv As New LicenseServer.RefusingLicenseServer(0)
                ' Loading with a licence client while the server refuses returns LIC_LOCK_FAIL.
                WithServer("localhost:" & srv.Port,
                    Sub() Assert.Equal(Settings.LOAD_SETTINGS_RESULT.LIC_LOCK_FAIL, Settings.LoadSettings(New LicenseClient(True), True, LIC_PRODUCTS.UNDEF)))
            End Using
            ' DBName still reads "parts" after the refused load.
            Assert.Equal("parts", Settings.DBName)
        Finally
            RegServer.SaveUserSetting("Settings", "ConfigFolder", before)
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub NumberedCataloguesNeedTheirProduct()
        ' Catalogue id 1 maps to Fasteners_001, while id 500 has no product and maps to UNDEF.
        Assert.Equal(LIC_PRODUCTS.Fasteners_001, LicenseClient.TranslateCatalogID2Product(CType(1, Common.Streams.CATALOG_ID)))
        Assert.Equal(LIC_PRODUCTS.UNDEF, LicenseClient.TranslateCatalogID2Product(CType(500, Common.Streams.CATALOG_ID)))
    End Sub
End Class
