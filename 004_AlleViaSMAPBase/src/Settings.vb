Imports System.Reflection
Imports AlleVia.Common
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.SMAP.Base.Licensing

''' <summary>
''' A setting a check box offers: fixed off, fixed on, or left to the user (CheckState values).
''' </summary>
Public Enum EConfigCheckBoxAccess
    ''' <summary>
    ''' EDITABLE has the value of CheckState.Indeterminate.
    ''' </summary>
    FIXED_OFF = 0
    FIXED_ON = 1
    EDITABLE = 2
End Enum

Public Enum GUID_AUTHORITY
    NOT_CONNECTED
    TEST_AUTHORITY
    GUID_DB_AUTHORITY
    DB_AUTHORITY
    STANDARD_PART_SERVER_AUTHORITY
End Enum

''' <summary>
''' The application settings. SaveSettings writes the read-write settings of this class (texts,
''' numbers, switches, enums and the supported languages) into
''' SETTINGS_FILE in the configuration folder and remembers the folder in the registry;
''' LoadSettings reads them back.
''' </summary>
Partial Public Class Settings
    Inherits BaseSettings

    ''' <summary>
    ''' This name is joined to ConfigFolder to give the path of the settings file.
    ''' </summary>
    Public Const SETTINGS_FILE As String = "Settings.xml"

    ''' <summary>
    ''' Saved by name. Only Teamcenter makes ManagedPlatform true.
    ''' </summary>
    Public Enum ETargetPlatform
        ANY
        Filesystem
        Teamcenter
        SMAP
        SmapX
        VAULT
        TPlatform_3DEXPERIENCE
    End Enum

    Public Enum EWritePartNameIn
        SpecificStandard
        Custom
    End Enum

    Public Enum EOverwritePartsMode
        Replace
        AlternativeUnique
        RU_OW_Create
    End Enum

    Public Enum EPlaceToDraftMode
        Link
        Embed
        INSIDE
    End Enum

    Public Enum EDisplayVersionMode
        All
        HighestVersion
        InFilter
    End Enum

    Public Enum EDisplayPartNameFrom
        Standard
        Custom
    End Enum

    ''' <summary>
    ''' The setting itself is left out of the file. SetDefaults sets it to none, and a successful
    ''' LoadSettings sets it to xml.
    ''' </summary>
    Public Enum ESettingFileSource
        none
        xml
        sql
    End Enum

    ''' <summary>
    ''' LRS_LOAD_SETTINGS_MSGS holds one message per value, in this order.
    ''' </summary>
    Public Enum LOAD_SETTINGS_RESULT
        OK
        CANCEL
        NEED_REGISTRATION
        FOLDER_NOT_EXIST
        FOLDER_SLASHED
        REG_PROBLEM
        LIC_LOCK_FAIL
        NO_DB
    End Enum

    ''' <summary>
    ''' Index the array by the result: CInt(NO_DB) is 7, the last text, and OK gives the empty
    ''' string. The array is built anew on each read, so the texts follow the current language.
    ''' </summary>
    Public Shared ReadOnly Property LRS_LOAD_SETTINGS_MSGS As String()
        Get
            Return New String() {"",
                LocalLRS.GetStr("strSettingsCancel", "Loading the settings was cancelled."),
                LocalLRS.GetStr("strSettingsNeedRegistration", "No configuration folder is registered."),
                LocalLRS.GetStr("strSettingsFolderNotExist", "A configured folder does not exist."),
                LocalLRS.GetStr("strSettingsFolderSlashed", "The configuration folder must not end with a slash."),
                LocalLRS.GetStr("strSettingsRegProblem", "The settings file cannot be read."),
                LocalLRS.GetStr("strSettingsLicLockFail", "No licence was granted."),
                LocalLRS.GetStr("strSettingsNoDB", "No database is configured.")}
        End Get
    End Property

    Public Shared Property SettingsFileSource As ESettingFileSource

#Region " Saved settings "
    ''' <summary>
    ''' Every public shared property of this class that can be read and written, and whose type is
    ''' an enum, a primitive or String, is saved and loaded under its own name. Renaming such a
    ''' property changes its element name, so an existing file's value for it is no longer read and
    ''' the default stays.
    ''' </summary>
    Public Shared Property SMAPFolder As String
    Public Shared Property StandardFolder As String
    Public Shared Property WorkingFolder As String
    Public Shared Property GeneratingFolder As String
    Public Shared Property HTMLFolder As String
    Public Shared Property UseHTML As Boolean
    Public Shared Property TargetPlatform As ETargetPlatform
    Public Shared Property DBType As DBType
    Public Shared Property DBServer As String
    Public Shared Property DBName As String
    Public Shared Property DBServerUser As String
    Public Shared Property DBServerPwd As String
    Public Shared Property IsServerLocal As Boolean
    Public Shared Property OracleSID As String
    Public Shared Property OraclePort As String
    Public Shared Property OracleDefTableSpace As String
    Public Shared Property GUIDDBType As GUID_DB
    Public Shared Property GUIDServer As String
    Public Shared Property GUIDDBName As String
    Public Shared Property GUIDUserName As String
    Public Shared Property GUIDPassword As String
    Public Shared Property GUIDAuthorityMode As GUID_AUTHORITY
    Public Shared Property DefaultLanguage As Language
    ''' <summary>
    ''' This type is not picked up automatically, so SaveSettings and LoadSettings handle it
    ''' separately as a ";"-joined list of names.
    ''' </summary>
    Public Shared Property SupportedLanguages As ArrSupportedLanguages
    Public Shared Property WritePartNameIn As EWritePartNameIn
    Public Shared Property WritePartNameInStandard As Integer
    Public Shared Property WritePartNameInCustom As String
    Public Shared Property WritePartNameLanguage As Language
    Public Shared Property WritePartNamesInCustomByLangs As Boolean
    Public Shared Property DisplayPartNameFrom As EDisplayPartNameFrom
    Public Shared Property DisplayPartNameFromStandard As Integer
    Public Shared Property DisplayPartNameFromCustom As String
    Public Shared Property DisplayVersionMode As EDisplayVersionMode
    Public Shared Property VersionToDisplay As String
    Public Shared Property VersionSign As String
    Public Shared Property SeparatorPrefix As String
    Public Shared Property SeparatorSuffix As String
    Public Shared Property AddVersionSuffix As Boolean
    Public Shared Property ReleaseAfterGenerate As Boolean
    Public Shared Property ReadOnlyAfterGenerate As Boolean
    Public Shared Property ApplyMaterial As Boolean
    Public Shared Property OverwritePartsMode As EOverwritePartsMode
    Public Shared Property PlaceToDraftMode As EPlaceToDraftMode
    Public Shared Property CopyToWorkingFolder As EConfigCheckBoxAccess
    Public Shared Property UseASMWorkingFolder As EConfigCheckBoxAccess
    Public Shared Property AllowEditFilenameCptoWrk As Boolean
    Public Shared Property UseNumberOfFiles As Boolean
    Public Shared Property NumberOfFiles As Integer
    Public Shared Property GetUNCForFolders As Boolean
    Public Shared Property ManagedItemType As String
    Public Shared Property ManagedItemIDPattern As String
    Public Shared Property ManagedRevisionPattern As String
    Public Shared Property PFA As Boolean
    Public Shared Property SPFMode As Boolean
    Public Shared Property ExitPFonClose As Boolean
    Public Shared Property AllowUserChangeProperties As Boolean
    Public Shared Property AllowUserChangeDisplayResult As Boolean
    Public Shared Property AddToolString As String
#End Region

    ''' <summary>
    ''' Runs before the first use of any Settings member, so the defaults hold even if nothing is
    ''' ever loaded.
    ''' </summary>
    Shared Sub New()
        SetDefaults()
    End Sub

    ''' <summary>
    ''' Each saved property first gets its type's zero value: "" for strings, 0 or False for
    ''' primitives, and the enum member with value 0 (for example Replace for EOverwritePartsMode).
    ''' The lines that follow then override a few of them.
    ''' </summary>
    Friend Shared Sub SetDefaults()
        For Each p As PropertyInfo In SavedProperties()
            p.SetValue(Nothing, If(p.PropertyType Is GetType(String), "", Activator.CreateInstance(p.PropertyType)), Nothing)
        Next
        ' The new list holds only English.
        SupportedLanguages = New ArrSupportedLanguages()
        DefaultLanguage = Language.English
        WritePartNameLanguage = Language.English
        SupportedLanguages.Add(DefaultLanguage)
        TargetPlatform = ETargetPlatform.Filesystem
        SeparatorPrefix = "_"
        UseHTML = True
        SettingsFileSource = ESettingFileSource.none
    End Sub

    Public Shared ReadOnly Property ManagedPlatform As Boolean
        Get
            ' VAULT, SmapX and the other platforms give False.
            Return TargetPlatform = ETargetPlatform.Teamcenter
        End Get
    End Property

    Public Shared ReadOnly Property UseDatabase As Boolean
        Get
            ' This depends on DBName alone; the server and user settings do not count.
            Return Not String.IsNullOrEmpty(DBName)
        End Get
    End Property

    Public Shared ReadOnly Property DBServerUserPwd As String
        Get
            Return DBServerPwd
        End Get
    End Property

    Public Shared ReadOnly Property WritePartNamesInCustomByLangsList As ArrayList
        Get
            ' The list itself is returned, not a copy, so changes to it change SupportedLanguages.
            Return SupportedLanguages
        End Get
    End Property

    ''' <summary>
    ''' StandardFolder may list several folders separated by ";".
    ''' </summary>
    Public Shared ReadOnly Property StandardFoldersAll As String()
        Get
            ' "A;;B" gives two folders, and an empty StandardFolder gives an empty array.
            Return StandardFolder.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Get
    End Property

    Public Shared Function CreateHelpSettings(ByVal project As String, ByVal keyword As String) As Common.UserInterfaces.Controls.HelpSettings
        ' The help file is Help\<project>.chm under the application's startup folder.
        Return New Common.UserInterfaces.Controls.HelpSettings(Nothing, FileServer.BuildPath(FileServer.BuildPath(Application.StartupPath, "Help"), project & ".chm"), project, keyword, True)
    End Function

    Private Shared Function SavedProperties() As IEnumerable(Of PropertyInfo)
        ' DeclaredOnly leaves out inherited BaseSettings properties. CanWrite leaves out read-only
        ' ones such as ManagedPlatform and QuickSearchInfo, and the type test leaves out
        ' DtQuickSearch. Decimal and DateTime are not primitive, so properties of those types
        ' would not be saved.
        Return GetType(Settings).GetProperties(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly).
            Where(Function(p) p.CanWrite AndAlso p.CanRead AndAlso p.Name <> NameOf(SettingsFileSource) AndAlso
                (p.PropertyType.IsEnum OrElse p.PropertyType.IsPrimitive OrElse p.PropertyType Is GetType(String)))
    End Function

    Private Shared ReadOnly Property SettingsFilePath As String
        Get
            Return FileServer.BuildPath(ConfigFolder, SETTINGS_FILE)
        End Get
    End Property

    ''' <summary>
    ''' Writes the settings file and registers the configuration folder for the user.
    ''' </summary>
    Public Shared Function SaveSettings() As Boolean
        ' Any failure returns False. The registry is written only after the file is saved, so a
        ' failed write leaves the registered folder unchanged.
        Try
            FileServer.CreateDirIfNotExist(ConfigFolder)
            Dim x As New XElement("Settings")
            For Each p As PropertyInfo In SavedProperties()
                ' Invariant culture keeps numbers independent of the user's locale; enums are
                ' written by name and Booleans as True or False.
                x.Add(New XElement(p.Name, Convert.ToString(p.GetValue(Nothing, Nothing), Globalization.CultureInfo.InvariantCulture)))
            Next
            ' The default list is saved as "English".
            x.Add(New XElement(NameOf(SupportedLanguages), String.Join(";", SupportedLanguages.Cast(Of Language)().Select(Function(l) l.ToString()))))
            x.Save(SettingsFilePath)
            RegServer.SaveUserSetting(REG_SETTINGS, REG_CONFIG_FOLDER, ConfigFolder)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the settings file of the configuration folder. Without a registered folder a
    ''' non-silent load asks for one.
    ''' </summary>
    Public Shared Function LoadSettings(ByVal bSilent As Boolean) As LOAD_SETTINGS_RESULT
        ' A non-silent load lets the user browse for a folder and keeps the choice in ConfigFolder
        ' before the checks below; cancelling returns CANCEL.
        If String.IsNullOrEmpty(ConfigFolder) Then
            If bSilent Then Return LOAD_SETTINGS_RESULT.NEED_REGISTRATION
            Dim folder As String = ""
            If Not FileServer.Browse(Nothing, folder, LocalLRS.GetStr("strSelectConfigFolder", "Configuration folder"), FileServer.BROWSE_STYLE.bsFolderOnly) Then Return LOAD_SETTINGS_RESULT.CANCEL
            ConfigFolder = folder
        End If
        ' A trailing slash is refused even on a folder just chosen, and the check comes before the
        ' file is looked for.
        If ConfigFolder.EndsWith("\") OrElse ConfigFolder.EndsWith("/") Then Return LOAD_SETTINGS_RESULT.FOLDER_SLASHED
        ' A missing file gives REG_PROBLEM, not NEED_REGISTRATION.
        If Not FileServer.FileExists(SettingsFilePath) Then Return LOAD_SETTINGS_RESULT.REG_PROBLEM
        Try
            ' The reset comes first, so settings missing from the file get their defaults rather
            ' than values from an earlier load.
            SetDefaults()
            Dim x As XElement = XElement.Load(SettingsFilePath)
            For Each p As PropertyInfo In SavedProperties()
                Dim e As XElement = x.Element(p.Name)
                ' A missing element keeps the default set just above.
                If e Is Nothing Then Continue For
                If p.PropertyType.IsEnum Then
                    ' Enum.Parse accepts a member name or a number and is case-sensitive. An
                    ' unknown name throws and gives REG_PROBLEM, with the properties read before
                    ' it already set.
                    p.SetValue(Nothing, [Enum].Parse(p.PropertyType, e.Value), Nothing)
                Else
                    ' Convert.ChangeType turns "True" into a Boolean and "5" into an Integer; text
                    ' that does not convert throws and gives REG_PROBLEM.
                    p.SetValue(Nothing, Convert.ChangeType(e.Value, p.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
                End If
            Next
            Dim langs As XElement = x.Element(NameOf(SupportedLanguages))
            If langs IsNot Nothing Then
                ' The list is replaced only when the file has the element; otherwise the
                ' English-only default from SetDefaults stays.
                SupportedLanguages = New ArrSupportedLanguages()
                For Each l As String In langs.Value.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                    SupportedLanguages.Add(CType([Enum].Parse(GetType(Language), l), Language))
                Next
            End If
            ' Reached only when every element was read without error.
            SettingsFileSource = ESettingFileSource.xml
        Catch ex As Exception
            Return LOAD_SETTINGS_RESULT.REG_PROBLEM
        End Try
        ' Empty folders pass. Each non-empty folder must exist exactly as written, and the
        ' settings stay loaded when one does not.
        For Each f As String In {SMAPFolder, WorkingFolder, StandardFolder}
            If f <> "" AndAlso Not FileServer.DirectoryExists(f) Then Return LOAD_SETTINGS_RESULT.FOLDER_NOT_EXIST
        Next
        Return LOAD_SETTINGS_RESULT.OK
    End Function

    ''' <summary>
    ''' Loads the settings and then asks the licence for the product (UNDEF: the client's own
    ''' product); a refused licence gives LIC_LOCK_FAIL after the settings are loaded.
    ''' </summary>
    Public Shared Function LoadSettings(ByVal lic As LicenseClient, ByVal bSilent As Boolean, ByVal product As LIC_PRODUCTS) As LOAD_SETTINGS_RESULT
        Dim r As LOAD_SETTINGS_RESULT = LoadSettings(bSilent)
        If r <> LOAD_SETTINGS_RESULT.OK Then Return r
        ' The licence is asked for only after a successful load, so on LIC_LOCK_FAIL the settings
        ' stay loaded.
        If Not lic.GetLicense(product, bSilent) Then Return LOAD_SETTINGS_RESULT.LIC_LOCK_FAIL
        Return r
    End Function
End Class
