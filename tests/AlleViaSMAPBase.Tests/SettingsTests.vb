Imports AlleVia.SMAP.Base
Imports Xunit

''' <summary>
''' The tests that change the shared settings and the registry run one after another.
''' </summary>
<Collection("Settings")>
Public Class SettingsTests
    ''' <summary>
    ''' Runs LoadSettings in a fresh application domain, as a new run of a program would.
    ''' </summary>
    Public Class NewRun
        Inherits MarshalByRefObject
        ''' <summary>
        ''' The result and the loaded values are joined with "|" into one string, so only a string
        ''' crosses the domain boundary. Enums appear by name, for example "OK" and "Teamcenter".
        ''' </summary>
        Public Function Load() As String
            Dim r As Settings.LOAD_SETTINGS_RESULT = Settings.LoadSettings(True)
            ' Casting to Language makes each language print by name, comma-separated.
            Return String.Join("|", r, Settings.DBServer, Settings.DBName, Settings.TargetPlatform, Settings.NumberOfFiles, Settings.UseHTML,
                               String.Join(",", Settings.SupportedLanguages.Cast(Of Common.Language)))
        End Function
    End Class

    <Fact>
    Public Sub SavedSettingsComeBackInANewRun()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-settings-" & Guid.NewGuid().ToString("N"))
        Dim before As String = RegServer.GetUserSetting("Settings", "ConfigFolder", "")
        Try
            ' Resetting first means only the values set below differ from the defaults.
            BaseSettings.InititializeSettings()
            BaseSettings.ConfigFolder = folder
            Settings.DBServer = "dbserver"
            Settings.DBName = "xsmp95_parts"
            Settings.TargetPlatform = Settings.ETargetPlatform.Teamcenter
            Settings.NumberOfFiles = 250
            Settings.UseHTML = False
            ' The expected "English,German" shows English is already in the list after
            ' InititializeSettings, so German is appended to it.
            Settings.SupportedLanguages.Add(Common.Language.German)
            Assert.True(Settings.SaveSettings())

            ' A new domain has fresh shared state, so Load can only get these values from the
            ' saved config folder and the registry entry pointing to it.
            Dim d As AppDomain = AppDomain.CreateDomain("run2", Nothing, AppDomain.CurrentDomain.SetupInformation)
            Try
                ' NewRun inherits MarshalByRefObject, so this returns a proxy and Load runs inside
                ' the new domain.
                Dim run As NewRun = CType(d.CreateInstanceAndUnwrap(GetType(NewRun).Assembly.FullName, GetType(NewRun).FullName), NewRun)
                Assert.Equal("OK|dbserver|xsmp95_parts|Teamcenter|250|False|English,German", run.Load())
            Finally
                ' Unloading in Finally frees the domain even when the assertion fails.
                AppDomain.Unload(d)
            End Try
        Finally
            RegServer.SaveUserSetting("Settings", "ConfigFolder", before)
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub LoadReportsWhatIsMissing()
        BaseSettings.InititializeSettings()
        ' With no config folder set, loading asks for registration.
        BaseSettings.ConfigFolder = ""
        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.NEED_REGISTRATION, Settings.LoadSettings(True))
        ' GetTempPath ends with a directory separator, which loading reports as FOLDER_SLASHED.
        BaseSettings.ConfigFolder = IO.Path.GetTempPath()
        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.FOLDER_SLASHED, Settings.LoadSettings(True))
        ' A folder that does not exist yet is reported as REG_PROBLEM.
        BaseSettings.ConfigFolder = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-none-" & Guid.NewGuid().ToString("N"))
        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.REG_PROBLEM, Settings.LoadSettings(True))
    End Sub

    <Fact>
    Public Sub MissingConfiguredFolderIsReportedAfterLoading()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-settings-" & Guid.NewGuid().ToString("N"))
        Dim before As String = RegServer.GetUserSetting("Settings", "ConfigFolder", "")
        Try
            BaseSettings.InititializeSettings()
            BaseSettings.ConfigFolder = folder
            ' The working folder is saved pointing at a subfolder that is never created, then
            ' cleared in memory before loading.
            Settings.WorkingFolder = IO.Path.Combine(folder, "missing")
            Assert.True(Settings.SaveSettings())
            Settings.WorkingFolder = ""
            ' Loading restores the saved path and still returns FOLDER_NOT_EXIST, as the next
            ' assertion shows.
            Assert.Equal(Settings.LOAD_SETTINGS_RESULT.FOLDER_NOT_EXIST, Settings.LoadSettings(True))
            Assert.Equal(IO.Path.Combine(folder, "missing"), Settings.WorkingFolder)
        Finally
            RegServer.SaveUserSetting("Settings", "ConfigFolder", before)
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
