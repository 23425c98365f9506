Imports Microsoft.Win32

''' <summary>
''' Settings kept in the registry: machine-wide under HKLM\Reg_MACHINE_SUB_KEY, per user under
''' HKCU\Reg_MACHINE_SUB_KEY\&lt;project&gt;.
''' </summary>
Public Class RegServer

    ''' <summary>
    ''' These are the Windows access flags that pick the 64-bit or the 32-bit registry view.
    ''' </summary>
    Public Enum RegWow64Options
        None = 0
        KEY_WOW64_64KEY = &H100
        KEY_WOW64_32KEY = &H200
    End Enum

    ''' <summary>
    ''' The member name forms the registry value "Interface_" plus that name, which
    ''' IsInterfaceAvailable reads.
    ''' </summary>
    Public Enum SMAP_Interface
        UserDocs
        I_PlotDraft
    End Enum

    ''' <summary>
    ''' The default is returned when the key or the value is missing, or when reading fails.
    ''' </summary>
    Public Shared Function GetMachineTopSetting(ByVal strName As String, ByVal strDefault As String) As String
        Return ReadValue(Registry.LocalMachine, BaseSettings.Reg_MACHINE_SUB_KEY, strName, strDefault)
    End Function

    Public Shared Sub SaveMachineTopSetting(ByVal strName As String, ByVal value As String)
        ' CreateSubKey opens the key, or creates it when missing. Unlike the reads, errors such as
        ' a lack of write access to HKLM are not caught here.
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(BaseSettings.Reg_MACHINE_SUB_KEY)
            k.SetValue(strName, value)
        End Using
    End Sub

    Public Shared Function GetMachineSetting(ByVal strProject As String, ByVal strName As String, ByVal strDefault As String) As String
        Return ReadValue(Registry.LocalMachine, BaseSettings.Reg_MACHINE_SUB_KEY & "\" & strProject, strName, strDefault)
    End Function

    ''' <summary>
    ''' This reads the same sub-key path as GetMachineSetting, but under HKCU.
    ''' </summary>
    Public Shared Function GetUserSetting(ByVal strProject As String, ByVal strName As String, ByVal strDefault As String) As String
        Return ReadValue(Registry.CurrentUser, BaseSettings.Reg_MACHINE_SUB_KEY & "\" & strProject, strName, strDefault)
    End Function

    Public Shared Sub SaveUserSetting(ByVal strProject As String, ByVal strName As String, ByVal value As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(BaseSettings.Reg_MACHINE_SUB_KEY & "\" & strProject)
            k.SetValue(strName, value)
        End Using
    End Sub

    Private Shared Function ReadValue(ByVal hive As RegistryKey, ByVal subKey As String, ByVal strName As String, ByVal strDefault As String) As String
        Try
            Using k As RegistryKey = hive.OpenSubKey(subKey)
                If k Is Nothing Then Return strDefault
                ' CStr turns a non-string value into text, so a DWORD 1 reads as "1".
                Return CStr(k.GetValue(strName, strDefault))
            End Using
        Catch ex As Exception
            Return strDefault
        End Try
    End Function

    ''' <summary>
    ''' Opens the key in the given registry view; IntPtr.Zero when it does not exist.
    ''' </summary>
    Public Shared Function OpenSubKey(ByVal hive As RegistryKey, ByVal subKey As String, ByVal bWritable As Boolean, ByVal options As RegWow64Options) As IntPtr
        ' KEY_WOW64_32KEY gives the 32-bit view and KEY_WOW64_64KEY the 64-bit view; None or any
        ' other value gives the default view.
        Dim view As RegistryView = If(options = RegWow64Options.KEY_WOW64_32KEY, RegistryView.Registry32, If(options = RegWow64Options.KEY_WOW64_64KEY, RegistryView.Registry64, RegistryView.Default))
        ' The hive is matched by name only against HKCU; any other hive is opened as HKLM.
        Dim hk As RegistryHive = If(hive.Name = Registry.CurrentUser.Name, RegistryHive.CurrentUser, RegistryHive.LocalMachine)
        Using k As RegistryKey = RegistryKey.OpenBaseKey(hk, view).OpenSubKey(subKey, bWritable)
            If k Is Nothing Then Return IntPtr.Zero
            ' The key is closed by Using before the method returns, so the caller gets only a
            ' non-zero marker.
            Return New IntPtr(1)
        End Using
    End Function

    Public Shared Function IsInterfaceAvailable(ByVal i As SMAP_Interface) As Boolean
        ' The value must be exactly "1"; a missing value reads as "0" and gives False.
        Return GetMachineTopSetting("Interface_" & i.ToString(), "0") = "1"
    End Function

    Public Shared ReadOnly Property UseSmapX As String
        Get
            Return GetMachineTopSetting("UseSmapX", "")
        End Get
    End Property

    Public Shared ReadOnly Property UseSmapPM As String
        Get
            Return GetMachineTopSetting("UseSmapPM", "")
        End Get
    End Property

    Public Shared ReadOnly Property UseSmap9 As Boolean
        Get
            ' Only the text "1" counts as on.
            Return GetMachineTopSetting("UseSmap9", "0") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property InstallPathSMAP As String
        Get
            Return GetMachineTopSetting("InstallPath", "")
        End Get
    End Property

    ''' <summary>
    ''' Data access components older than 2.8 are refused; a system without them (not Windows)
    ''' passes.
    ''' </summary>
    Public Shared Function IsCorrectMDACVersion() As Boolean
        Dim v As String = ReadValue(Registry.LocalMachine, "SOFTWARE\Microsoft\DataAccess", "FullInstallVer", "")
        If v = "" Then Return True
        Dim ver As Version = Nothing
        Return Not Version.TryParse(v, ver) OrElse ver >= New Version(2, 8)
    End Function

    Public Shared Function GetMDACMessage() As String
        Return LocalLRS.GetStr("strWrongMDACVersion", "Microsoft Data Access Components 2.8 or later are needed.")
    End Function
End Class
