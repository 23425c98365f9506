Imports AlleVia.Common

''' <summary>
''' Machine and user settings that do not depend on the configuration folder. The configuration
''' folder itself is remembered per user in the registry.
''' </summary>
Public Class BaseSettings
    Implements ISettings

    Public Const Reg_MACHINE_SUB_KEY As String = "SOFTWARE\AlleVia\SMAP"
    Public Const SettingsDefaultDBName As String = "StandardParts"
    Public Const StandardPartsRootDefault As String = "StandardParts"
    Protected Const REG_SETTINGS As String = "Settings"
    Protected Const REG_CONFIG_FOLDER As String = "ConfigFolder"

    Private Shared m_ConfigFolder As String

    Public Shared Property CADType As Integer = CInt(Val(RegServer.GetMachineTopSetting("CADType", "0")))
    Public Shared Property SiemensACME As Boolean

    ''' <summary>
    ''' Read from the registry on first use; SaveSettings writes it back.
    ''' </summary>
    Public Shared Property ConfigFolder As String
        Get
            If m_ConfigFolder Is Nothing Then m_ConfigFolder = RegServer.GetUserSetting(REG_SETTINGS, REG_CONFIG_FOLDER, "")
            Return m_ConfigFolder
        End Get
        Set(ByVal value As String)
            m_ConfigFolder = value
        End Set
    End Property

    Public Shared ReadOnly Property SettingsManagerRoaming As Persistence.ISettingsManager
        Get
            Return Persistence.SettingsManager.Roaming
        End Get
    End Property

    ''' <summary>
    ''' The user's settings of the application, kept in the registry.
    ''' </summary>
    Public Shared ReadOnly Property Instance As ISettings = New BaseSettings()

    Public Function GetUserSetting(ByVal key As String, ByVal defaultValue As String) As String Implements ISettings.GetUserSetting
        Return RegServer.GetUserSetting(REG_SETTINGS, key, defaultValue)
    End Function

    Public Sub SetUserSetting(ByVal key As String, ByVal value As String) Implements ISettings.SetUserSetting
        RegServer.SaveUserSetting(REG_SETTINGS, key, value)
    End Sub

    Public Shared ReadOnly Property Language As Language
        Get
            Return LocalLRS.Lang
        End Get
    End Property

    Public Shared ReadOnly Property StartUpFolder As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    Public Shared ReadOnly Property SettingsProductVersion As String
        Get
            Return Application.ProductVersion
        End Get
    End Property

    ''' <summary>
    ''' Forgets the loaded settings and returns every setting to its default.
    ''' </summary>
    Public Shared Sub InititializeSettings()
        m_ConfigFolder = Nothing
        Settings.SetDefaults()
    End Sub

    Public Shared Sub LoadSiemensACMESettings()
        SiemensACME = RegServer.GetMachineTopSetting("SiemensACME", "0") = "1"
    End Sub

    Public Shared Sub SetAllUsersTopSetting(ByVal strName As String, ByVal value As String)
        RegServer.SaveMachineTopSetting(strName, value)
    End Sub

    Public Shared Function GetAllUsersTopSetting(ByVal strName As String) As String
        Return RegServer.GetMachineTopSetting(strName, "")
    End Function
End Class
