Imports System.IO
Imports AlleVia.Common

''' <summary>
''' Static path and file helpers. Each path goes to the file manager of its file system: the local
''' one (lfm) or, for managed (tc://) paths, the one set by InitManagedPlatform (mfm). Local paths
''' take the separator of the running system.
''' </summary>
Public Class FileServer

    ''' <summary>
    ''' CheckOutState passes this value through unchanged from the path's file manager.
    ''' </summary>
    Public Enum CHECK_OUT_STATE
        CHK_UNKNOWN
        CHK_IN
        CHK_OUT_ME
        CHK_OUT_OTHER
    End Enum

    ''' <summary>
    ''' GetFileTime passes this value to the path's file manager to choose which timestamp to read.
    ''' Local files report their times in local time.
    ''' </summary>
    Public Enum FILE_TIME
        CreationTime
        LastAccessTime
        LastWriteTime
    End Enum

    ''' <summary>
    ''' The values equal the System.IO.FileAttributes flags they name, so GetFileAttribute and
    ''' SetFileAttribute convert with a plain CType. A value read back with other flags set, such as
    ''' ReadOnly together with Archive, equals neither member.
    ''' </summary>
    Public Enum FILE_ATTRIBUTE
        [ReadOnly] = IO.FileAttributes.ReadOnly
        NORMAL = IO.FileAttributes.Normal
    End Enum

    ''' <summary>
    ''' What a CAD path is wanted for: reading actions get a local copy to read, editing actions a
    ''' copy to edit and creating actions only the local path.
    ''' </summary>
    Public Enum CAD_ACTION
        ''' <summary>
        ''' NONE, and every action not named in GetCADPath's first two cases, gets a local copy to
        ''' read.
        ''' </summary>
        NONE
        CAD_Reference
        CAD_Get
        CAD_Open
        CAD_Write
        CAD_Create
        CAD_ACTION_GENERATE
        CAD_ACTION_GENERATE_COUNT
        CAD_SW_FORMAT
        CAD_ACT_TRYCSFILE
    End Enum

    ''' <summary>
    ''' BrowseDialog.ShowDialog shows a folder picker for bsFolderOnly, a save dialog for SAVE and
    ''' an open dialog for any other style.
    ''' </summary>
    Public Enum BROWSE_STYLE
        OPEN
        SAVE
        bsFolderOnly
    End Enum

    ''' <summary>
    ''' GetFileSMAPLocation picks among NOT_FOUND, STD_MODEL_FOLDER, WORK_FOLDER, TMP_FOLDERS,
    ''' inOmezenyPristup and NSTD_MODELL_FOLDER. Each member's name is also the resource key that
    ''' GetFileSMAPStatus looks up.
    ''' </summary>
    Public Enum FileSMAPLocations
        NOT_FOUND
        STD_MODEL_FOLDER
        UNSORTED_STD_FOLDER
        NOT_BOUND_STD_FOLDER
        BOUND_FOLDER
        OLD_VER_STD_FOLDER
        OLD_VER_FOLDER
        WORK_FOLDER
        TMP_FOLDERS
        NSTD_MODELL_FOLDER
        inOmezenyPristup
    End Enum

    ''' <summary>
    ''' This is the whitelist IsValidPathPart uses for Latin languages: ASCII letters, digits, space
    ''' and _-.,+()[]. Any other character is rejected, accented letters included. For example,
    ''' "part-1.prt" passes, while "part#1" fails at index 4.
    ''' </summary>
    Public Const ALLOWED_PATH_PART As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789 _-.,+()[]"
    ''' <summary>
    ''' This is the blacklist used for non-Latin languages and by PathFromNorm. The doubled quote
    ''' inside the literal is a single quote character, and the tab is appended to the list.
    ''' </summary>
    Public Const FORBIDDEN_PATH_PART As String = "\/:*?""<>|" & vbTab
    Public Const ManagedFolder As String = "Teamcenter"
    ''' <summary>
    ''' LINK_PREFIX, DATA_PREFIX and LINK_EXT form the link and data naming pair. For the link file
    ''' "LNK_part.smp", GetDataPath searches the same folder for "DAT_part.*".
    ''' </summary>
    Private Const LINK_PREFIX As String = "LNK_"
    Private Const DATA_PREFIX As String = "DAT_"
    Private Const LINK_EXT As String = "smp"

    ''' <summary>
    ''' lfm is shared by all callers. PairFM uses it only when both paths are local.
    ''' </summary>
    Public Shared lfm As BaseFileMan = New LocalFileMan()
    ''' <summary>
    ''' mfm stays Nothing until InitManagedPlatform runs. GetManagedPath, CheckExistingManaged,
    ''' GetManagedPropNames and GetErrorMessages test it for Nothing before use.
    ''' </summary>
    Public Shared mfm As ManagedFileMan

    Public Shared Sub InitManagedPlatform(ByVal m As ManagedFileMan)
        ' mfm is assigned before m.Init runs. So any FileServer call made while Init is running
        ' already reaches the new manager, and mfm stays set even if Init throws.
        mfm = m
        m.Init()
    End Sub

#Region " Paths "
    ''' <summary>
    ''' Local paths get the separator of the running system; URLs stay as they are.
    ''' </summary>
    Public Shared Function Norm(ByVal strPath As String) As String
        ' Nothing and URLs pass unchanged, so managed paths keep their forward slashes. On Windows
        ' every "/" becomes "\", so "C:/a/b.prt" gives "C:\a\b.prt". On a system whose separator
        ' is "/", backslashes turn into slashes instead.
        If strPath Is Nothing OrElse IsURL(strPath) Then Return strPath
        Return strPath.Replace(If(Path.DirectorySeparatorChar = "/"c, "\"c, "/"c), Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Every file-manager call goes through here, so the UriPath is always built from a normalized
    ''' path.
    ''' </summary>
    Private Shared Function U(ByVal strPath As String) As UriPath
        Return New UriPath(Norm(strPath))
    End Function

    ''' <summary>
    ''' The manager is taken from the UriPath built from the path itself, so paths of different file
    ''' systems reach different managers.
    ''' </summary>
    Private Shared Function FM(ByVal strPath As String) As BaseFileMan
        Return U(strPath).fm
    End Function

    Public Shared Function IsURL(ByVal strPath As String) As Boolean
        Return strPath IsNot Nothing AndAlso strPath.Contains("://") AndAlso Not strPath.StartsWith("file:", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsLocal(ByVal strPath As String) As Boolean
        Return U(strPath).IsLocal
    End Function

    Public Shared Function GetFileSystem(ByVal strPath As String) As FILE_SYSTEM
        Return U(strPath).FileSystem
    End Function

    Public Shared Function IsNetworkPath(ByVal strPath As String) As Boolean
        ' This checks the raw string, before Norm, so both the "\\" and "//" forms count. A
        ' Nothing argument throws.
        Return strPath.StartsWith("\\") OrElse strPath.StartsWith("//")
    End Function

    Public Shared Function TrimSlash(ByVal s As String) As String
        ' Any run of either separator is stripped from both ends, so "\\srv\a\" becomes "srv\a".
        Return s.Trim("\"c, "/"c)
    End Function

    Public Shared Function TrimSlashRight(ByVal s As String) As String
        Return s.TrimEnd("\"c, "/"c)
    End Function

    Public Shared Function BuildPath(ByVal strFolder As String, ByVal strName As String) As String
        ' When one part is empty or Nothing, the other part is returned normalized, so
        ' BuildPath("", "x") gives "x".
        If String.IsNullOrEmpty(strFolder) Then Return Norm(strName)
        If String.IsNullOrEmpty(strName) Then Return Norm(strFolder)
        ' The folder's trailing separators and the name's leading ones are dropped, and the
        ' delimiter of the folder's file manager joins the two. So "C:\a\" and "\b.prt" give
        ' "C:\a\b.prt" with exactly one separator.
        Return Norm(TrimSlashRight(strFolder)) & FM(strFolder).Delimiter & Norm(strName.TrimStart("\"c, "/"c))
    End Function

    Public Shared Function GetParentFolderName(ByVal strPath As String) As String
        ' Each of these name helpers normalizes first and leaves the parsing to the path's file
        ' manager, so a managed path follows its manager's rules rather than those of
        ' System.IO.Path.
        Return FM(strPath).GetParentFolderName(Norm(strPath))
    End Function

    Public Shared Function GetFileName(ByVal strPath As String) As String
        Return FM(strPath).GetFileName(Norm(strPath))
    End Function

    Public Shared Function GetFileNameWithoutExtension(ByVal strPath As String) As String
        Return FM(strPath).GetFileNameWithoutExtension(Norm(strPath))
    End Function

    Public Shared Function GetExtensionName(ByVal strPath As String) As String
        Return FM(strPath).GetExtension(Norm(strPath))
    End Function

    Public Shared Function ChangeExtension(ByVal strPath As String, ByVal strExt As String) As String
        Return FM(strPath).ChangeExtension(Norm(strPath), strExt)
    End Function

    Public Shared Function AddExtension(ByVal strPath As String, ByVal strExt As String) As String
        Return FM(strPath).AddExtension(Norm(strPath), strExt)
    End Function

    Public Shared Function GetDriveName(ByVal strPath As String) As String
        ' Unlike the helpers above, this one applies System.IO.Path to every path. It gives "C:\"
        ' for "C:\a\b" and "\\server\share" for a UNC path.
        Return Path.GetPathRoot(Norm(strPath))
    End Function

    Public Shared Function DecodeURL(ByVal s As String) As String
        ' This undoes percent-encoding only: "a%20b" gives "a b", and a plus sign stays a plus
        ' sign.
        Return Uri.UnescapeDataString(s)
    End Function

    ''' <summary>
    ''' True when strPath is strFolder or lies inside it (case ignored).
    ''' </summary>
    Public Shared Function PathInclusionPath(ByVal strPath As String, ByVal strFolder As String) As Boolean
        ' Trailing separators are trimmed from both sides, so "C:\a\" and "C:\a" compare equal.
        Dim p As String = TrimSlashRight(Norm(strPath)), f As String = TrimSlashRight(Norm(strFolder))
        ' The delimiter added after the folder stops prefix matches on sibling names. "C:\ab\x" is
        ' not inside "C:\a", because it does not start with "C:\a\".
        Return String.Equals(p, f, StringComparison.OrdinalIgnoreCase) OrElse p.StartsWith(f & FM(f).Delimiter, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function PathStartsWith(ByVal strPath As String, ByVal strStart As String, ByVal comparison As StringComparison) As Boolean
        ' This is a plain string prefix test after normalizing, without PathInclusionPath's
        ' separator check, so "C:\ab" does start with "C:\a".
        Return Norm(strPath).StartsWith(Norm(strStart), comparison)
    End Function

    Public Shared Function CompareFileNames(ByVal strPath1 As String, ByVal strPath2 As String) As Boolean
        ' This is case-insensitive equality after normalizing, so on Windows "C:/A.prt" and
        ' "c:\a.PRT" match.
        Return String.Equals(Norm(strPath1), Norm(strPath2), StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function ComparePaths(ByVal strPath1 As String, ByVal strPath2 As String) As Boolean
        ' This also ignores trailing separators, so "C:\a\" equals "C:\a".
        Return CompareFileNames(TrimSlashRight(strPath1), TrimSlashRight(strPath2))
    End Function

    Public Shared Function IsValidPath(ByVal strPath As String) As Boolean
        Try
            ' An empty path, an invalid path character, or any exception from Path.GetFullPath on
            ' a malformed path all yield False.
            Return Not String.IsNullOrEmpty(strPath) AndAlso strPath.IndexOfAny(Path.GetInvalidPathChars()) < 0 AndAlso Path.GetFullPath(Norm(strPath)) <> ""
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Index of the first character a file or folder name may not hold, or -1. Latin languages
    ''' allow only ALLOWED_PATH_PART, the others refuse FORBIDDEN_PATH_PART.
    ''' </summary>
    Public Shared Function IsValidPathPart(ByVal s As String, ByVal lang As Language) As Integer
        For i As Integer = 0 To s.Length - 1
            ' The language test runs again for each character. With a Latin language, "a b+c"
            ' gives -1 and "a/b" gives 1.
            If If(LocalLRS.IsLangLatin(lang), ALLOWED_PATH_PART.IndexOf(s(i)) < 0, FORBIDDEN_PATH_PART.IndexOf(s(i)) >= 0) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Throws InvalidPathException when s is no valid name part (length limits of 0 are not
    ''' checked).
    ''' </summary>
    Public Shared Sub ValidatePathPart(ByVal s As String, ByVal lang As Language, Optional ByVal nMaxLength As Integer = 0, Optional ByVal nMinLength As Integer = 0, Optional ByVal bAllowSpace As Boolean = True)
        Dim i As Integer = IsValidPathPart(s, lang)
        ' Spaces are looked for only when no other bad character was found. So the reported index
        ' is the first forbidden character, or failing that the first space: "a b" with
        ' bAllowSpace False reports index 1.
        If i < 0 AndAlso Not bAllowSpace Then i = s.IndexOf(" "c)
        If i >= 0 Then Throw New InvalidPathException(s & " [" & s(i) & "]")
        ' A minimum of 0 never fails, and a maximum of 0 means no upper limit. "abc" with
        ' nMaxLength 2 throws with only the name in the message, with no bracketed character.
        If (nMaxLength > 0 AndAlso s.Length > nMaxLength) OrElse s.Length < nMinLength Then Throw New InvalidPathException(s)
    End Sub

    ''' <summary>
    ''' Turns a name into a valid path part: forbidden characters (and spaces with bNoSpace) become
    ''' "_".
    ''' </summary>
    Public Shared Function PathFromNorm(ByVal s As String, ByVal bNoSpace As Boolean) As String
        ' Whitespace is trimmed from both ends first, then each bad character becomes exactly one
        ' underscore. With bNoSpace, " a:b c " gives "a_b_c".
        Dim sb As New System.Text.StringBuilder(s.Trim())
        For i As Integer = 0 To sb.Length - 1
            If FORBIDDEN_PATH_PART.IndexOf(sb(i)) >= 0 OrElse (bNoSpace AndAlso sb(i) = " "c) Then sb(i) = "_"c
        Next
        Return sb.ToString()
    End Function

    Public Shared Function GetUNC(ByVal strPath As String) As String
        ' The path comes back unchanged, and GetUNCAllways returns the same through this method.
        Return strPath
    End Function

    Public Shared Function GetUNCAllways(ByVal strPath As String) As String
        Return GetUNC(strPath)
    End Function

    Public Shared Function GetTempDirectory() As String
        ' The trailing separator of the system temp path is dropped, so BuildPath and string joins
        ' add exactly one separator.
        Return TrimSlashRight(Path.GetTempPath())
    End Function

    Public Shared ReadOnly Property CurrentIdentity As String
        Get
            ' This is the logon name of the user running the process.
            Return Environment.UserName
        End Get
    End Property

    Public Shared Function IsStdFolder(ByVal strPath As String) As Boolean
        ' The result is True when the path is any configured standard folder or lies inside one,
        ' using PathInclusionPath's separator-aware match.
        Return Settings.StandardFoldersAll.Any(Function(f) PathInclusionPath(strPath, f))
    End Function

    ''' <summary>
    ''' A data file "DAT_x.*" is reached through its link file "LNK_x.smp" beside it.
    ''' </summary>
    Public Shared Function IsLinkData(ByVal strPath As String) As Boolean
        ' Both the prefix test and the extension test ignore case, so "lnk_part.SMP" counts as a
        ' link file.
        Return GetFileName(strPath).StartsWith(LINK_PREFIX, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(GetExtensionName(strPath), LINK_EXT, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function GetDataPath(ByVal strPath As String) As String
        If Not IsLinkData(strPath) Then Return strPath
        ' The link name, minus "LNK_" and its extension, gives the data pattern.
        ' "C:\m\LNK_part.smp" searches "C:\m" for "DAT_part.*".
        Dim data As String() = GetFiles(GetParentFolderName(strPath), DATA_PREFIX & GetFileNameWithoutExtension(strPath).Substring(LINK_PREFIX.Length) & ".*")
        ' When several data files fit, the first one the listing returns wins. When none fits, the
        ' link path itself comes back.
        Return If(data.Length > 0, data(0), strPath)
    End Function
#End Region

#Region " Files and folders "
    Public Shared Function FileExists(ByVal strPath As String) As Boolean
        ' An empty or Nothing path is False without asking any file manager. The same holds in
        ' DirectoryExists.
        If String.IsNullOrEmpty(strPath) Then Return False
        Return FM(strPath).FileExists(U(strPath))
    End Function

    Public Shared Function DirectoryExists(ByVal strPath As String) As Boolean
        If String.IsNullOrEmpty(strPath) Then Return False
        Return FM(strPath).DirExists(U(strPath))
    End Function

    Public Shared Sub CreateDir(ByVal strPath As String)
        FM(strPath).CreateDir(U(strPath))
    End Sub

    Public Shared Sub CreateDirIfNotExist(ByVal strPath As String)
        ' An empty path does nothing, and an existing folder never reaches CreateDir.
        If Not String.IsNullOrEmpty(strPath) AndAlso Not DirectoryExists(strPath) Then CreateDir(strPath)
    End Sub

    Public Shared Sub DeleteFile(ByVal strPath As String, Optional ByVal bForce As Boolean = False)
        ' bForce is passed to the manager. For local files, LocalFileMan clears the attributes
        ' first and ignores a missing file.
        FM(strPath).DeleteFile(U(strPath), bForce)
    End Sub

    Private Shared Function PairFM(ByVal a As String, ByVal b As String) As BaseFileMan
        ' Copy and Move run in one manager: lfm only when both ends are local, otherwise mfm, even
        ' if one end is local.
        Return If(IsLocal(a) AndAlso IsLocal(b), lfm, CType(mfm, BaseFileMan))
    End Function

    Public Shared Sub Copy(ByVal strSource As String, ByVal strTarget As String, Optional ByVal bOverwrite As Boolean = True)
        PairFM(strSource, strTarget).CopyFile(U(strSource), U(strTarget), bOverwrite)
    End Sub

    Public Shared Sub Move(ByVal strSource As String, ByVal strTarget As String, Optional ByVal bOverwrite As Boolean = True)
        PairFM(strSource, strTarget).MoveFile(U(strSource), U(strTarget), bOverwrite)
    End Sub

    ''' <summary>
    ''' Files of the folder that fit the filter; bOneLevelDown also looks into its subfolders.
    ''' </summary>
    Public Shared Function GetFiles(ByVal strFolder As String, ByVal strFilter As String, Optional ByVal bOneLevelDown As Boolean = False) As String()
        ' The folder's own files come first. With bOneLevelDown, each direct subfolder's files
        ' follow in turn. Deeper levels are not searched, and each subfolder picks its own
        ' manager.
        Dim files As New List(Of String)(FM(strFolder).GetFiles(U(strFolder), strFilter))
        If bOneLevelDown Then
            For Each d As String In FM(strFolder).GetDirs(U(strFolder))
                files.AddRange(FM(d).GetFiles(U(d), strFilter))
            Next
        End If
        Return files.ToArray()
    End Function

    Private Shared Function FitsFilter(ByVal strFile As String, ByVal exts As IEnumerable) As Boolean
        ' A Nothing filter lets every file through.
        If exts Is Nothing Then Return True
        For Each e As Object In exts
            ' Entries may be given as "*.prt", ".prt" or "prt". Leading asterisks and dots are
            ' stripped before the case-insensitive comparison.
            If String.Equals(CStr(e).TrimStart("*"c, "."c), GetExtensionName(strFile), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Shared Function TreeFiles(ByVal strPath As String, ByVal bIncludeSubdir As Boolean, ByVal exts As IEnumerable) As IEnumerable(Of String)
        ' This calls System.IO directly, so it lists local folders only. It lists everything with
        ' "*" and leaves the choice by extension to FitsFilter.
        Return Directory.GetFiles(Norm(strPath), "*", If(bIncludeSubdir, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)).Where(Function(f) FitsFilter(f, exts))
    End Function

    ''' <summary>
    ''' The files below strPath whose extension is in exts (Nothing: all), full paths or names.
    ''' </summary>
    Public Shared Function RecurseTree(ByVal strPath As String, ByVal bWithFullPath As Boolean, ByVal bIncludeSubdir As Boolean, ByVal exts As String()) As String()
        ' When bWithFullPath is False only names are returned, so files with the same name in
        ' different subfolders appear more than once.
        Return TreeFiles(strPath, bIncludeSubdir, exts).Select(Function(f) If(bWithFullPath, f, GetFileName(f))).ToArray()
    End Function

    Public Shared Sub RecurseTree(ByVal strPath As String, ByVal bWithFullPath As Boolean, ByVal bIncludeSubdir As Boolean, ByRef colFiles As Collection, ByVal exts As Collection)
        ' The Collection of extensions is copied to a String array so that the array overload does
        ' the work. Each result is appended to colFiles, which the caller must already have
        ' created.
        For Each f As String In RecurseTree(strPath, bWithFullPath, bIncludeSubdir, If(exts Is Nothing, Nothing, exts.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()))
            colFiles.Add(f)
        Next
    End Sub

    Public Shared Sub RecurseTree(ByVal strPath As String, ByVal bWithFullPath As Boolean, ByVal bIncludeSubdir As Boolean, ByRef sdFiles As Specialized.StringDictionary, ByVal exts As Collection)
        For Each f As String In TreeFiles(strPath, bIncludeSubdir, exts)
            ' The keys are full paths or bare names, and the values are always full paths.
            ' StringDictionary keys ignore case, and with names as keys a later file of the same
            ' name overwrites the earlier entry.
            sdFiles(If(bWithFullPath, f, GetFileName(f))) = f
        Next
    End Sub

    ''' <summary>
    ''' strPath itself when free; otherwise the first name with prefix, number and suffix added
    ''' before the extension that names no file (and with bDirs no folder).
    ''' </summary>
    Public Shared Function GetUniqueFileName(ByVal strPath As String, ByVal strPrefix As String, ByVal strSuffix As String, Optional ByVal bFiles As Boolean = True, Optional ByVal bDirs As Boolean = False) As String
        Dim candidate As String = strPath
        Dim ext As String = GetExtensionName(strPath)
        ' When GetExtensionName gives "prt" for "C:\a\p.prt", the core is "C:\a\p". With prefix
        ' "_" and an empty suffix, the candidates are "C:\a\p.prt", then "C:\a\p_1.prt", then
        ' "C:\a\p_2.prt", and so on.
        Dim core As String = If(ext = "", strPath, strPath.Substring(0, strPath.Length - ext.Length - 1))
        Dim n As Integer = 0
        ' bFiles and bDirs choose which kinds of existing entries block a name. With both False,
        ' the path is returned unchanged at once.
        Do While (bFiles AndAlso FileExists(candidate)) OrElse (bDirs AndAlso DirectoryExists(candidate))
            n += 1
            candidate = core & strPrefix & n.ToString() & strSuffix & If(ext = "", "", "." & ext)
        Loop
        Return candidate
    End Function

    ''' <summary>
    ''' The first numbered subfolder of strFolder holding fewer than nMaxFiles files; strFolder
    ''' itself when nMaxFiles is 0.
    ''' </summary>
    Public Shared Function GetFolderByCount(ByVal strFolder As String, ByVal nMaxFiles As Long, ByVal bCreate As Boolean) As String
        ' A limit of zero or less turns the split off.
        If nMaxFiles <= 0 Then Return strFolder
        Dim i As Integer = 1
        Do
            ' Subfolders are numbered from 1 with four digits: "0001", "0002", and so on.
            Dim sub1 As String = BuildPath(strFolder, i.ToString("0000"))
            ' The first missing number ends the search and is returned, and it is created only
            ' with bCreate. Numbers after a gap are never looked at.
            If Not DirectoryExists(sub1) Then
                If bCreate Then CreateDir(sub1)
                Return sub1
            End If
            ' A folder whose file count reaches nMaxFiles sends the search to the next number.
            ' With nMaxFiles 100 and "0001" holding 100 files, "0002" is tried next.
            If GetFiles(sub1, "*").Length < nMaxFiles Then Return sub1
            i += 1
        Loop
    End Function

    Public Shared Function GetFileTime(ByVal strPath As String, ByVal ft As FILE_TIME) As DateTime
        Return FM(strPath).GetFileTime(U(strPath), ft)
    End Function

    Public Shared Function GetFileAttribute(ByVal strPath As String) As FILE_ATTRIBUTE
        ' The full FileAttributes value is cast. ReadOnly together with Archive comes back as a
        ' value equal to neither member.
        Return CType(FM(strPath).GetAttributes(U(strPath)), FILE_ATTRIBUTE)
    End Function

    Public Shared Sub SetFileAttribute(ByVal strPath As String, ByVal fa As FILE_ATTRIBUTE)
        ' All attributes are replaced. SetReadOnly and ClearReadOnly below change only the
        ' read-only bit.
        FM(strPath).SetAttributes(U(strPath), CType(fa, FileAttributes))
    End Sub

    Public Shared Function IsReadOnly(ByVal strPath As String) As Boolean
        Return (FM(strPath).GetAttributes(U(strPath)) And FileAttributes.ReadOnly) <> 0
    End Function

    Public Shared Sub SetReadOnly(ByVal strPath As String)
        ' The attributes are read and then written back with the bit set, keeping every other
        ' flag.
        FM(strPath).SetAttributes(U(strPath), FM(strPath).GetAttributes(U(strPath)) Or FileAttributes.ReadOnly)
    End Sub

    Public Shared Sub ClearReadOnly(ByVal strPath As String)
        FM(strPath).SetAttributes(U(strPath), FM(strPath).GetAttributes(U(strPath)) And Not FileAttributes.ReadOnly)
    End Sub

    Public Shared Function IsLocked(ByVal strPath As String) As Boolean
        Return FM(strPath).IsLocked(U(strPath))
    End Function

    Public Shared Sub ReadXML(ByVal ds As DataSet, ByVal strPath As String, Optional ByVal mode As XmlReadMode = XmlReadMode.Auto)
        ' The XML is read from the local copy the path's manager provides.
        ds.ReadXml(DownloadForRead(strPath), mode)
    End Sub

    Public Shared Sub WriteXML(ByVal ds As DataSet, ByVal strPath As String, Optional ByVal mode As XmlWriteMode = XmlWriteMode.WriteSchema)
        ' The data is written into the edit copy first, and the upload runs only after WriteXml
        ' returns without throwing.
        ds.WriteXml(DownloadForEdit(strPath), mode)
        UploadAfterEdit(strPath)
    End Sub

    ''' <summary>
    ''' The bitmap is copied, so the file stays free.
    ''' </summary>
    Public Shared Function ReadBitmap(ByVal strPath As String) As Bitmap
        ' Image.FromFile holds its file until it is disposed, and the Using block releases it
        ' right after the copy is made.
        Using img As Image = Image.FromFile(DownloadForRead(strPath))
            Return New Bitmap(img)
        End Using
    End Function

    Public Shared Sub WriteBitmap(ByVal bmp As Image, ByVal strPath As String, ByVal format As Imaging.ImageFormat)
        ' This follows the same order as WriteXML: save into the edit copy, then upload.
        bmp.Save(DownloadForEdit(strPath), format)
        UploadAfterEdit(strPath)
    End Sub

    ''' <summary>
    ''' A read-only stream over the local copy of a file.
    ''' </summary>
    Public Class ReadFileStream
        Inherits FileStream
        Public Sub New(ByVal strPath As String, ByVal mode As FileMode)
            ' The stream opens the downloaded copy, not strPath. A mode that creates or truncates
            ' cannot be combined with read access and throws.
            MyBase.New(DownloadForRead(strPath), mode, FileAccess.Read)
        End Sub
    End Class
#End Region

#Region " Managed files "
    Public Shared Function GetLocalPath(ByVal strPath As String) As String
        ' Unlike DownloadForRead, this only asks where the local copy lives. GetCADPath uses it
        ' for creating actions.
        Return FM(strPath).GetLocalPath(U(strPath))
    End Function

    Public Shared Function GetDisplayPath(ByVal strPath As String) As String
        Return FM(strPath).GetDisplayPath(U(strPath))
    End Function

    Public Shared Function DownloadForRead(ByVal strPath As String) As String
        Return FM(strPath).DownloadForRead(U(strPath))
    End Function

    Public Shared Function DownloadForEdit(ByVal strPath As String) As String
        Return FM(strPath).DownloadForEdit(U(strPath))
    End Function

    ''' <summary>
    ''' The file managers here keep no server-side properties or release state apart from the file,
    ''' so the two overwrite flags change nothing.
    ''' </summary>
    Public Shared Sub UploadAfterEdit(ByVal strPath As String, Optional ByVal overwrite_props_on_server As Boolean = False, Optional ByVal overwrite_release_state_on_server As Boolean = False)
        FM(strPath).UploadAfterEdit(U(strPath))
    End Sub

    Public Shared Sub ClearLocal(ByVal strPath As String)
        ' The manager discards whatever it keeps locally for the path after use.
        FM(strPath).CleanAfterUse(U(strPath))
    End Sub

    ''' <summary>
    ''' A local copy of a managed file gives its managed path back; other paths stay.
    ''' </summary>
    Public Shared Function GetManagedPath(ByVal strPath As String, Optional ByVal bCheckCache As Boolean = True) As String
        ' Without a managed manager, or for a path that is not local, there is nothing to map
        ' back.
        If mfm Is Nothing OrElse Not IsLocal(strPath) Then Return strPath
        ' With bCheckCache, only files inside mfm.CachePath are mapped, and a local file elsewhere
        ' keeps its path. Passing False maps any local path.
        If bCheckCache AndAlso Not PathInclusionPath(strPath, mfm.CachePath) Then Return strPath
        Return mfm.GetWebPath(U(strPath))
    End Function

    Public Shared Function GetCADPath(ByVal strPath As String, Optional ByVal action As CAD_ACTION = CAD_ACTION.NONE) As String
        ' Creating actions need only a target location, so nothing is downloaded. NONE,
        ' CAD_Reference, CAD_Get, CAD_SW_FORMAT and CAD_ACT_TRYCSFILE fall to Case Else.
        Select Case action
            Case CAD_ACTION.CAD_Create, CAD_ACTION.CAD_ACTION_GENERATE, CAD_ACTION.CAD_ACTION_GENERATE_COUNT
                Return GetLocalPath(strPath)
            Case CAD_ACTION.CAD_Open, CAD_ACTION.CAD_Write
                Return DownloadForEdit(strPath)
            Case Else
                Return DownloadForRead(strPath)
        End Select
    End Function

    Public Shared Sub CheckIn(ByVal strPath As String)
        FM(strPath).CheckIn(U(strPath))
    End Sub

    Public Shared Function CheckOutState(ByVal strPath As String) As CHECK_OUT_STATE
        Return FM(strPath).CheckOutState(U(strPath))
    End Function

    Public Shared Function CheckedOutTo(ByVal strPath As String) As String
        Return FM(strPath).CheckedOutTo(U(strPath))
    End Function

    Public Shared Sub ClearManagedID(ByVal strPath As String, Optional ByVal bKeepProjName As Boolean = False)
        FM(strPath).ClearUID(U(strPath), bKeepProjName)
    End Sub

    Public Shared Function CheckExistingManaged(ByVal strPath As String) As Boolean
        ' Local paths, and every path before a managed manager is set, fall back to FileExists.
        If mfm Is Nothing OrElse IsLocal(strPath) Then Return FileExists(strPath)
        Return mfm.CheckExistingManaged(U(strPath))
    End Function

    Public Shared Function GetManagedPropNames(ByVal strPath As String) As String()
        ' Without a managed manager the result is an empty array, not Nothing. GetErrorMessages
        ' likewise gives "".
        If mfm Is Nothing Then Return New String() {}
        Return mfm.GetManagedPropNames(strPath, Settings.ManagedItemType)
    End Function

    Public Shared Function GetErrorMessages() As String
        If mfm Is Nothing Then Return ""
        Return mfm.GetErrorMessages()
    End Function

    Public Shared Function GetFileSMAPLocation(ByVal strPath As String) As FileSMAPLocations
        ' The tests run in this order and the first hit wins. So a read-only file inside a
        ' standard folder is STD_MODEL_FOLDER, not inOmezenyPristup.
        If Not FileExists(strPath) Then Return FileSMAPLocations.NOT_FOUND
        If IsStdFolder(strPath) Then Return FileSMAPLocations.STD_MODEL_FOLDER
        ' An unset working folder is skipped. With an empty folder, PathInclusionPath would match
        ' any path that starts with a separator.
        If Not String.IsNullOrEmpty(Settings.WorkingFolder) AndAlso PathInclusionPath(strPath, Settings.WorkingFolder) Then Return FileSMAPLocations.WORK_FOLDER
        If PathInclusionPath(strPath, GetTempDirectory()) Then Return FileSMAPLocations.TMP_FOLDERS
        ' Only files outside every folder tested above reach the read-only test.
        If IsReadOnly(strPath) Then Return FileSMAPLocations.inOmezenyPristup
        Return FileSMAPLocations.NSTD_MODELL_FOLDER
    End Function

    Public Shared Function GetFileSMAPStatus(ByVal strPath As String) As String
        ' The member name is used as the resource key, so renaming a member changes the text that
        ' is looked up.
        Return LocalLRS.GetStr(GetFileSMAPLocation(strPath).ToString())
    End Function
#End Region

#Region " Browsing "
    ''' <summary>
    ''' Asks for a file or folder; strPath holds the start and, on OK, the choice.
    ''' </summary>
    Public Shared Function Browse(ByVal owner As IWin32Window, ByRef strPath As String, ByVal strTitle As String, ByVal style As BROWSE_STYLE,
                                  Optional ByVal strFilter As String = "", Optional ByVal strInitialDirectory As String = "", Optional ByVal bCheckFileExists As Boolean = False,
                                  Optional ByVal strDefaultExt As String = "", Optional ByVal bAddExtension As Boolean = True) As Boolean
        ' strPath seeds FileName. In folder mode, that makes it the starting folder.
        Dim d As New BrowseDialog With {.Title = strTitle, .Filter = strFilter, .InitialDirectory = strInitialDirectory, .CheckFileExists = bCheckFileExists,
            .DefaultExt = strDefaultExt, .AddExtension = bAddExtension, .FileName = strPath}
        ' On Cancel, strPath is left as given.
        If d.ShowDialog(style, owner) <> DialogResult.OK Then Return False
        strPath = d.FileName
        Return True
    End Function

    ''' <summary>
    ''' One dialog for opening, saving and folders; ShowDialog picks the Windows Forms dialog the
    ''' style names.
    ''' </summary>
    Public Class BrowseDialog
        Public Property Title As String = ""
        Public Property Filter As String = ""
        Public Property InitialDirectory As String = ""
        Public Property RootDirectory As String = ""
        Public Property DefaultExt As String = ""
        Public Property FileName As String = ""
        Public Property FileNames As String() = New String() {}
        Public Property CheckFileExists As Boolean
        Public Property CreatePrompt As Boolean
        Public Property OverwritePrompt As Boolean = True
        Public Property MultiSelect As Boolean
        Public Property AddExtension As Boolean = True

        Public Function ShowDialog(ByVal style As BROWSE_STYLE, ByVal owner As IWin32Window) As DialogResult
            Dim r As DialogResult
            If style = BROWSE_STYLE.bsFolderOnly Then
                ' FileName wins over RootDirectory as the start, and If(RootDirectory, "") turns a
                ' Nothing root into an empty path.
                Using d As New FolderBrowserDialog With {.Description = Title, .SelectedPath = If(FileName <> "", FileName, If(RootDirectory, ""))}
                    r = d.ShowDialog(owner)
                    ' SelectedPath is copied back whatever the result. Browse uses FileName only
                    ' after OK.
                    FileName = d.SelectedPath
                End Using
            Else
                ' SAVE gets a SaveFileDialog with the prompt flags; every other style gets an
                ' OpenFileDialog with MultiSelect. The shared settings are then set on the
                ' FileDialog base.
                Using d As FileDialog = If(style = BROWSE_STYLE.SAVE, CType(New SaveFileDialog With {.CreatePrompt = CreatePrompt, .OverwritePrompt = OverwritePrompt}, FileDialog), New OpenFileDialog With {.Multiselect = MultiSelect})
                    d.Title = Title : d.Filter = Filter : d.InitialDirectory = InitialDirectory : d.DefaultExt = DefaultExt
                    d.CheckFileExists = CheckFileExists : d.AddExtension = AddExtension : d.FileName = FileName
                    r = d.ShowDialog(owner)
                    ' In this branch, FileName and FileNames change only on OK.
                    If r = DialogResult.OK Then
                        FileName = d.FileName
                        FileNames = d.FileNames
                    End If
                End Using
            End If
            Return r
        End Function
    End Class
#End Region
End Class

''' <summary>
''' The file manager of the local file system.
''' </summary>
Public Class LocalFileMan
    Inherits BaseFileMan

    ''' <summary>
    ''' The UriPath is turned back into text and normalized before each System.IO call.
    ''' </summary>
    Private Shared Function P(ByVal u As UriPath) As String
        Return FileServer.Norm(u.ToString())
    End Function

    Public Overrides ReadOnly Property Delimiter As String
        Get
            ' BuildPath and PathInclusionPath join local paths with the system separator returned
            ' here.
            Return Path.DirectorySeparatorChar
        End Get
    End Property

    Public Overrides Function DirExists(ByVal uriFolderName As UriPath) As Boolean
        Return Directory.Exists(P(uriFolderName))
    End Function

    Public Overrides Sub DeleteDir(ByVal uriPath As UriPath, Optional ByVal bRecursive As Boolean = True)
        ' The delete is recursive by default, so the folder goes with its contents.
        Directory.Delete(P(uriPath), bRecursive)
    End Sub

    Public Overrides Sub CreateDir(ByVal uriPath As UriPath)
        ' Directory.CreateDirectory also creates missing parent folders and does nothing when the
        ' folder already exists.
        Directory.CreateDirectory(P(uriPath))
    End Sub

    Public Overrides Function GetDirs(ByVal uriPath As UriPath) As String()
        Return Directory.GetDirectories(P(uriPath))
    End Function

    Public Overrides Function GetFiles(ByVal uriPath As UriPath, ByVal strFilter As String) As String()
        ' strFilter is a System.IO search pattern such as "*.prt", and only the top level is
        ' listed.
        Return Directory.GetFiles(P(uriPath), strFilter)
    End Function

    Public Overrides Function FileExists(ByVal uriFilePath As UriPath) As Boolean
        Return File.Exists(P(uriFilePath))
    End Function

    ''' <summary>
    ''' bForce also deletes a read-only file; a missing file is no error.
    ''' </summary>
    Public Overrides Sub DeleteFile(ByVal uriFilePath As UriPath, Optional ByVal bForce As Boolean = False)
        If Not File.Exists(P(uriFilePath)) Then Return
        ' Setting Normal clears read-only and every other attribute, so File.Delete can remove the
        ' file.
        If bForce Then File.SetAttributes(P(uriFilePath), FileAttributes.Normal)
        File.Delete(P(uriFilePath))
    End Sub

    Public Overrides Sub CopyFile(ByVal uriSourcePath As UriPath, ByVal uriTargetPath As UriPath, Optional ByVal bOverwrite As Boolean = True)
        ' File.Copy throws when the target exists and bOverwrite is False.
        File.Copy(P(uriSourcePath), P(uriTargetPath), bOverwrite)
    End Sub

    Public Overrides Sub MoveFile(ByVal uriSourcePath As UriPath, ByVal uriTargetPath As UriPath, Optional ByVal bOverwrite As Boolean = True)
        ' File.Move cannot overwrite, so with bOverwrite an existing target is force-deleted
        ' first. Without bOverwrite, an existing target makes File.Move throw.
        If bOverwrite AndAlso File.Exists(P(uriTargetPath)) Then DeleteFile(uriTargetPath, True)
        File.Move(P(uriSourcePath), P(uriTargetPath))
    End Sub

    Public Overrides Function IsManagedModeActive() As Boolean
        Return False
    End Function

    Public Overrides Function GetFileRights(ByVal uriFile As UriPath) As System.Security.AccessControl.FileSystemRights
        ' Rights come only from the read-only flag. A read-only file gives Read, and any other
        ' file, a missing one included, gives FullControl.
        Return If(IsReadOnlyFile(uriFile), System.Security.AccessControl.FileSystemRights.Read, System.Security.AccessControl.FileSystemRights.FullControl)
    End Function

    Private Function IsReadOnlyFile(ByVal u As UriPath) As Boolean
        ' A missing file counts as not read-only.
        Return File.Exists(P(u)) AndAlso (File.GetAttributes(P(u)) And FileAttributes.ReadOnly) <> 0
    End Function

    ''' <summary>
    ''' A file is locked when it cannot be opened for writing.
    ''' </summary>
    Public Overrides Function IsLocked(ByVal uriFile As UriPath) As Boolean
        ' A missing file is reported as unlocked.
        If Not File.Exists(P(uriFile)) Then Return False
        Try
            ' Opening for read and write with FileShare.None fails while any other handle is open,
            ' and the stream is closed again at once.
            Using fs As New FileStream(P(uriFile), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            ' IOException is taken as the file being held elsewhere. UnauthorizedAccessException,
            ' for a read-only or denied file, also counts as locked. Any other exception
            ' propagates.
            Return True
        Catch ex As UnauthorizedAccessException
            Return True
        End Try
    End Function

    Public Overrides Function GetAttributes(ByVal uriFile As UriPath) As FileAttributes
        Return File.GetAttributes(P(uriFile))
    End Function

    Public Overrides Sub SetAttributes(ByVal uriFile As UriPath, ByVal fatr As FileAttributes)
        File.SetAttributes(P(uriFile), fatr)
    End Sub

    Public Overrides Function GetFileTime(ByVal uriPath As UriPath, ByVal ftType As FileServer.FILE_TIME) As Date
        ' Any value other than the first two falls through to the last write time.
        Select Case ftType
            Case FileServer.FILE_TIME.CreationTime : Return File.GetCreationTime(P(uriPath))
            Case FileServer.FILE_TIME.LastAccessTime : Return File.GetLastAccessTime(P(uriPath))
            Case Else : Return File.GetLastWriteTime(P(uriPath))
        End Select
    End Function

    Public Overrides Sub SetFileTime(ByVal uriPath As UriPath, ByVal ftType As FileServer.FILE_TIME, ByVal Value As Date)
        ' This uses the same mapping as GetFileTime, and the File.Set methods take Value as local
        ' time.
        Select Case ftType
            Case FileServer.FILE_TIME.CreationTime : File.SetCreationTime(P(uriPath), Value)
            Case FileServer.FILE_TIME.LastAccessTime : File.SetLastAccessTime(P(uriPath), Value)
            Case Else : File.SetLastWriteTime(P(uriPath), Value)
        End Select
    End Sub
End Class
