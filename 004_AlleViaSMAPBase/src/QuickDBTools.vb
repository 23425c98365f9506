Imports System.IO
Imports System.Text.RegularExpressions

Public Class QuickDBTools

    Public Shared Function GetQuickDBFilePath() As String

        Return GetMdfFileHighestVersion()
    End Function

    Private Shared Function GetMdfFileHighestVersion() As String
        Dim mdfFiles As List(Of String) = GetMdfFiles()
        Dim maxVersion As Integer = -1
        Dim maxFile As String = ""

        For Each FilePath As String In mdfFiles
            Dim version As Integer = GetMdfVersion(FilePath)
            ' The strict comparison keeps the first file found among equal versions, and if no
            ' name matches, the empty string is returned.
            If version > maxVersion Then
                maxVersion = version
                maxFile = FilePath
            End If
        Next

        Return maxFile
    End Function

    Private Shared Function GetMdfVersion(filepath As String) As Integer
        ' A name such as Base_V3_12.mdf yields 3 * 100 + 12 = 312. Names without the pattern score
        ' -1 and so are never chosen.
        Dim pattern As String = "[.]*V(\d*)_(\d*)\.mdf"
        Dim match As Match = Regex.Match(Path.GetFileName(filepath), pattern)
        If match.Success Then
            Dim mainVersion As Integer = Integer.Parse(match.Groups(1).Value)
            Dim minorVersion As Integer = Integer.Parse(match.Groups(2).Value)
            Return mainVersion * 100 + minorVersion
        Else
            Return -1
        End If
    End Function

    Private Shared Function GetMdfFiles() As List(Of String)

        Return Directory.EnumerateFiles(Settings.StandardFolder, "*.mdf", SearchOption.AllDirectories).ToList()
    End Function
End Class
