Imports AlleVia.Common.Streams
Imports System.Security.AccessControl
''' <summary>
''' The path helpers work on plain strings and split them with the overridable Delimiter, strDot and
''' strColon, so a subclass that overrides these changes how every helper parses.
''' </summary>
Public MustInherit Class BaseFileMan
    Public MustOverride ReadOnly Property Delimiter As String
    Public MustOverride Function DirExists(uriFolderName As UriPath) As Boolean
    Public MustOverride Sub DeleteDir(uriPath As UriPath, Optional bRecursive As Boolean = True)
    Public MustOverride Sub CreateDir(uriPath As UriPath)
    Public MustOverride Function GetDirs(uriPath As UriPath) As String()
    Public MustOverride Function GetFiles(uriPath As UriPath, strFilter As String) As String()
    Public MustOverride Function FileExists(uriFilePath As UriPath) As Boolean
    Public MustOverride Sub DeleteFile(uriFilePath As UriPath, Optional bForce As Boolean = False)
    Public MustOverride Sub CopyFile(uriSourcePath As UriPath, uriTargetPath As UriPath, Optional bOverwrite As Boolean = True)
    Public MustOverride Sub MoveFile(uriSourcePath As UriPath, uriTargetPath As UriPath, Optional bOverwrite As Boolean = True)
    Public MustOverride Function IsManagedModeActive() As Boolean 'return false if can edit files
    Public MustOverride Function GetFileRights(uriFile As UriPath) As FileSystemRights 'edit rights for current user
    Public MustOverride Function IsLocked(uriFile As UriPath) As Boolean

    Public Shared Sub Log(msg As String,
            Optional entry As EventLogEntryType = EventLogEntryType.Information,
               Optional stackIndex As Integer = 2)
        EventLog.Log(msg, EventLog.EventSource.IO, entry, stackIndex, 0)
    End Sub

    'Note that these XX routines work fine with URLs and WebDAV
    ''' <summary>
    ''' Gets the parent folder name only.
    ''' </summary>
    ''' <param name="strFilePath">The path of the file for which to get the parent</param>
    ''' <returns>The parent folder path only.</returns>
    ''' <remarks>If there is no delimiter in the name or there is not enough path, this method will return the file path without all or part of its name.</remarks>
    Public Function GetParentFolderName(ByVal strFilePath As String) As String
        strFilePath = FileServer.TrimSlashRight(strFilePath)
        Dim i As Integer
        ' InStrRev is 1-based and Substring is 0-based, so Substring(0, i - 1) keeps the text
        ' before the delimiter. "C:\a\b.txt" gives "C:\a".
        i = InStrRev(strFilePath, Delimiter)
        If i > 0 Then
            strFilePath = strFilePath.Substring(0, i - 1)
        End If
        ' "C:\b.txt" first reduces to "C:", and the delimiter is added back so a drive root stays
        ' "C:\".
        If strFilePath.EndsWith(strColon) Then strFilePath = strFilePath & Delimiter
        Return strFilePath
    End Function

    ''' <summary>
    ''' Returns only the file name for the given path string.
    ''' </summary>
    ''' <param name="strFilePath">The string containing the name of the file.</param>
    ''' <returns>The file name portion of the string, including the file extension.</returns>
    ''' <remarks>If no delimiters are present, the method will return the entire string.</remarks>
    Public Function GetFileName(ByVal strFilePath As String) As String
        Dim i As Integer
        GetFileName = strFilePath
        i = InStrRev(strFilePath, Delimiter)
        If i < 1 Then Exit Function
        ' Substring(i) starts just after the delimiter. A path ending in the delimiter yields the
        ' empty string.
        GetFileName = strFilePath.Substring(i)
    End Function

    ''' <summary>
    ''' Returns the file name without any extension.
    ''' </summary>
    ''' <param name="strFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>If there is a file name delimiter in the string, the return value is the name after the last one.  Otherwise, the argument is returned.</remarks>
    Public Function GetFileNameWithoutExtension(ByVal strFilePath As String) As String
        Dim i As Integer
        Dim strFileName As String

        strFileName = GetFileName(strFilePath)

        ' Only the last dot is removed: "archive.tar.gz" gives "archive.tar", and ".profile" gives
        ' the empty string.
        i = InStrRev(strFileName, strDot)
        If i < 1 Then
            GetFileNameWithoutExtension = strFileName
        Else
            GetFileNameWithoutExtension = strFileName.Substring(0, i - 1)
        End If
    End Function

    ''' <summary>
    ''' Unlike GetFileNameWithoutExtension, this keeps the folders. A dot counts only after the last
    ''' delimiter, so "C:\v1.2\readme" comes back unchanged.
    ''' </summary>
    Public Function GetFilePathWithoutExtension(ByVal strFilePath As String) As String
        Dim i As Integer
        i = InStrRev(strFilePath, strDot)
        If i < 1 Or i < InStrRev(strFilePath, Delimiter) Then
            GetFilePathWithoutExtension = strFilePath
        Else
            GetFilePathWithoutExtension = strFilePath.Substring(0, i - 1)
        End If
    End Function

    ''' <summary>
    ''' Determines whether a file name has a file extension.
    ''' </summary>
    ''' <param name="strFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>If the file name after the last delimiter contains strDot, the method returns True, otherwise, False is returned.</remarks>
    Public Function HasExtension(ByVal strFilePath As String) As Boolean
        Dim i As Integer
        Dim strFileName As String

        strFileName = GetFileName(strFilePath)

        ' A trailing dot counts as an extension here, although GetExtension then returns the empty
        ' string.
        i = InStrRev(strFileName, strDot)
        If i < 1 Then
            HasExtension = False
        Else
            HasExtension = True
        End If
    End Function

    ''' <summary>
    ''' Gets the file extension for a file name.
    ''' </summary>
    ''' <param name="strFilePath">The name of the file of interest.</param>
    ''' <returns></returns>
    ''' <remarks>The empty string is returned either if there is no filename character ot if the string ends with strDot.  Otherwise, the file extension is returned.</remarks>
    Public Function GetExtension(ByVal strFilePath As String) As String
        Dim i As Integer
        Dim strFileName As String

        strFileName = GetFileName(strFilePath)

        i = InStrRev(strFileName, strDot)
        If i < 1 Then
            GetExtension = ""
        Else
            ' The returned extension excludes the dot: "b.txt" gives "txt".
            GetExtension = strFileName.Substring(i)
        End If
    End Function

    ''' <summary>
    ''' Exchanges the existing file extension from an existing file name 
    ''' with a new extension specified.  If no file extension exists, it is created.
    ''' </summary>
    ''' <param name="strFilePath">The path to the file of interest.</param>
    ''' <param name="strNewExtension">The extension to use as the new extension, minus the dot (.)</param>
    ''' <returns></returns>
    ''' <remarks>Existence of an extension is determined in the same fashion as by the method HasExtension</remarks>
    Public Function ChangeExtension(ByVal strFilePath As String, ByVal strNewExtension As String) As String
        Dim i, j As Integer
        i = InStrRev(strFilePath, strDot)
        j = InStrRev(strFilePath, Delimiter)
        ' A dot counts as an extension only when it comes after the last delimiter. "C:\a.b\file"
        ' with "txt" gives "C:\a.b\file.txt".
        If (i > 0) And (i > j) Then
            strFilePath = strFilePath.Substring(0, i - 1)
        End If
        ' An empty new extension strips the old one without adding a dot.
        If strNewExtension.Length < 1 Then
            Return strFilePath
        Else
            Return strFilePath & strDot & strNewExtension
        End If
    End Function

    ''' <summary>
    ''' This always appends, even when an extension exists: "a.txt" with "bak" gives "a.txt.bak".
    ''' </summary>
    Public Function AddExtension(ByVal strFilePath As String, ByVal strNewExtension As String) As String
        Return strFilePath & strDot & strNewExtension
    End Function

    ''' <summary>
    ''' Crops a path to fit a limit by displaying only some of the starting and ending folders.
    ''' </summary>
    ''' <param name="strPath">The path to crop.</param>
    ''' <param name="nMaxLength">The intended length limit.</param>
    ''' <returns>A version of the path compressed to fit the specified length.</returns>
    ''' <remarks>This method works as follows: if none of the path contains delimiters, the leftmost characters up to the number of allowed characters
    ''' followed by strDot, strDot is returned.  If the path contains one or two delimiters, the portion starting with the delimiter before the one
    ''' which makes the length too great is returned, with a strDot, strDot substituted for the first folder names.  Finally if there are three or more
    ''' delimiters in the path, part of the starting path is concatenated with part of the portion starting with the last delimiter, concatenated
    ''' with strDot, strDot in the middle.  The length limit is honored in all cases.</remarks>
    Public Function CropPath(ByVal strPath As String, ByVal nMaxLength As Integer) As String
        ' Paths at or under nMaxLength come back unchanged. Otherwise the result never exceeds
        ' nMaxLength. For example, "C:\Users\me\Documents\file.txt" (30 characters) with a limit
        ' of 20 gives "C:\Users\..\file.txt".
        If Len(strPath) > nMaxLength Then

            ' A limit of 2 or less leaves no room for the two dots, so the result is the empty
            ' string.
            nMaxLength = nMaxLength - 2 'allow room for trailing strDot, strDot
            If nMaxLength > 0 Then

                Dim i As Integer
                Dim j As Integer
                Dim k As Integer
                Dim strEnd As String
                Dim strFront As String = ""

                ' The UNC prefix is always tested as two backslashes, whatever Delimiter is. It is
                ' kept in front and its length is taken from the budget.
                If Left(strPath, 2) = "\\" Then
                    strFront = "\\"
                    strPath = Right(strPath, Len(strPath) - 2)
                    nMaxLength = nMaxLength - 2
                End If
                If nMaxLength > 0 Then

                    i = InStr(strPath, Delimiter)
                    If i Then
                        ' The tail starts at the last delimiter inside the rightmost nMaxLength
                        ' characters. Only whole folder names before that delimiter are kept from
                        ' the front.
                        strEnd = Right(strPath, nMaxLength)
                        j = InStrRev(strEnd, Delimiter)
                        If j Then
                            strEnd = Right(strEnd, Len(strEnd) - j + 1)
                            nMaxLength = nMaxLength - Len(strEnd)
                            Dim tmpPath As String
                            tmpPath = Left(strPath, nMaxLength)
                            k = InStrRev(tmpPath, Delimiter)
                            If k Then
                                tmpPath = Left(tmpPath, k)
                                strPath = strFront & tmpPath & strDot & strDot & strEnd
                            Else
                                strPath = strFront & strDot & strDot & strEnd
                            End If

                        Else
                            ' When the rightmost characters hold no delimiter, the kept text
                            ' starts at the first delimiter instead.
                            strPath = strFront & strDot & strDot & Mid(strPath, i, nMaxLength)
                        End If
                    Else
                        strPath = strFront & Left(strPath, nMaxLength) & strDot & strDot
                    End If
                Else
                    ' This is reached only for a UNC path with a limit of 3 or 4, so the three
                    ' characters still fit.
                    strPath = Delimiter & strDot & strDot
                End If
            Else
                strPath = ""
            End If
        End If
        Return strPath

    End Function

    ''' <summary>
    ''' Each of these defaults returns the path text unchanged, so a manager without a cache or
    ''' remote side uses one path for every purpose.
    ''' </summary>
    Public Overridable Function GetDisplayPath(up As UriPath) As String
        Return up.ToString()
    End Function


    Public Overridable Function GetLocalPath(uriRemotePath As UriPath) As String
        Return uriRemotePath.ToString()
    End Function
    Public Overridable Function GetWebPath(uriCachePath As UriPath) As String
        Return uriCachePath.ToString()
    End Function
    Public Overridable Function GetCachePath(u As UriPath) As String
        Return u.ToString()
    End Function
    Public Overridable Function DownloadForRead(uriRemotePath As UriPath) As String
        Return uriRemotePath.ToString()
    End Function
    ''' <summary>
    ''' If the path given is a local path in a remote-cabable FileServer, 
    ''' this function copies the file from the cache back to the local drive.
    ''' </summary>
    ''' <param name="strOriginalPath">The path as used by application.</param>
    ''' <remarks></remarks>
    Public Overridable Sub CleanAfterUse(strOriginalPath As UriPath)
        'Does Nothing
    End Sub

    Public Overridable Function DownloadForEdit(uriRemotePath As UriPath) As String
        Return uriRemotePath.ToString()
    End Function

    Public Overridable Sub UploadAfterEdit(uriRemotePath As UriPath)
        'Does Nothing unless overridden
    End Sub

    Public Overridable Sub ClearUID(tcp As UriPath, Optional bKeepProjName As Boolean = False)
        'nothiong to do
    End Sub

    Public Overridable Sub UploadFile(uriRemotePath As UriPath)
        'database does uploads with GetLocalPath
    End Sub

    ''' <summary>
    ''' By default check-in is unavailable, CheckedOutTo is empty and CheckOutState is CHK_UNKNOWN.
    ''' The check-in and check-out subs do nothing.
    ''' </summary>
    Public Overridable Function CanCheckIn(uriRemotePath As UriPath) As Boolean ' To be able to check in or out
        Return False
    End Function

    Public Overridable Sub CheckIn(uri As UriPath)

    End Sub

    Public Overridable Sub CheckOut(uri As UriPath)

    End Sub

    Public Overridable Sub UndoCheckOut(uri As UriPath)

    End Sub

    Public Overridable Function CheckedOutTo(uri As UriPath) As String
        Return ""
    End Function

    Public Overridable Function CheckOutState(uri As UriPath) As FileServer.CHECK_OUT_STATE
        Return FileServer.CHECK_OUT_STATE.CHK_UNKNOWN
    End Function

    Public Overridable Sub SyncCache(uriPath As UriPath)
        'does nothing unless overridden, but should sync back anything from remote if it is newer.
    End Sub

    Public Overridable Function GetAttributes(uriFile As UriPath) As IO.FileAttributes
        Return IO.FileAttributes.Normal
    End Function

    Public Overridable Sub SetAttributes(uriFile As UriPath, fatr As IO.FileAttributes)
    End Sub

    Public Overridable Function GetFileTime(uriPath As UriPath, ftType As FileServer.FILE_TIME) As DateTime
        ' This returns the current time whatever the path or time type, unless overridden.
        Return Date.Now
    End Function
    Public Overridable Sub SetFileTime(uriPath As UriPath, ftType As FileServer.FILE_TIME, Value As DateTime)
        'does nothing, but does just the same on remote DB
    End Sub

    Public Overridable ReadOnly Property strDot As String
        Get
            Return "."
        End Get
    End Property

    Public Overridable ReadOnly Property strColon As String
        Get
            Return ":"
        End Get
    End Property
End Class
