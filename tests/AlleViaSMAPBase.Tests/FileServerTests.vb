Imports AlleVia.SMAP.Base
Imports Xunit

Public Class FileServerTests
    ''' <summary>
    ''' The separator of the running platform, so the expected paths hold wherever the tests run.
    ''' </summary>
    Private Shared ReadOnly S As Char = IO.Path.DirectorySeparatorChar

    <Fact>
    Public Sub PathsAreBuiltAndTakenApart()
        ' Backslashes at the joint are not doubled and every slash becomes S. An empty folder
        ' gives the name alone.
        Assert.Equal("a" & S & "b" & S & "c.txt", FileServer.BuildPath("a\b\", "\c.txt"))
        Assert.Equal("c.txt", FileServer.BuildPath("", "c.txt"))
        Assert.Equal("a" & S & "b", FileServer.GetParentFolderName("a/b/c.txt"))
        Assert.Equal("c.txt", FileServer.GetFileName("a\b\c.txt"))
        ' Only the last dot counts: "arch.tar.gz" gives the name "arch.tar" and the extension
        ' "gz", without the dot.
        Assert.Equal("arch.tar", FileServer.GetFileNameWithoutExtension("a/arch.tar.gz"))
        Assert.Equal("gz", FileServer.GetExtensionName("a/arch.tar.gz"))
        ' ChangeExtension on "a.b\file" adds ".txt" after "file" rather than replacing ".b".
        Assert.Equal("a.b" & S & "file.txt", FileServer.ChangeExtension("a.b\file", "txt"))
        ' Leading and trailing slashes of either kind are removed; the inner slash stays as
        ' written.
        Assert.Equal("a/b", FileServer.TrimSlash("\a/b/"))
        ' The comparison ignores case and treats both slash kinds alike.
        Assert.True(FileServer.CompareFileNames("A\B.TXT", "a/b.txt"))
    End Sub

    <Fact>
    Public Sub ADotInAFolderNameIsNoExtension()
        ' The dot in the folder "a.b" is not an extension. A path with no extension comes back
        ' whole, and "file.txt" loses only ".txt".
        Assert.Equal("a.b" & S & "file", FileServer.lfm.GetFilePathWithoutExtension("a.b" & S & "file"))
        Assert.Equal("a.b" & S & "file", FileServer.lfm.GetFilePathWithoutExtension("a.b" & S & "file.txt"))
    End Sub

    <Fact>
    Public Sub InclusionNeedsAWholeFolderName()
        ' The folder must match whole names: "A\Bc\d.par" starts with the text "a\b" but lies in
        ' another folder. The folder itself, with a trailing separator, counts as included.
        Assert.True(FileServer.PathInclusionPath("A\B\c.par", "a\b"))
        Assert.True(FileServer.PathInclusionPath("A\B\", "a\b"))
        Assert.False(FileServer.PathInclusionPath("A\Bc\d.par", "a\b"))
    End Sub

    <Fact>
    Public Sub NamePartsAreCheckedAndMadeValid()
        ' The test expects 1 for "a:b", where the colon is at zero-based index 1, and -1 when the
        ' part is valid.
        Assert.Equal(1, FileServer.IsValidPathPart("a:b", Common.Language.English))
        Assert.Equal(-1, FileServer.IsValidPathPart("a_b (2)", Common.Language.English))
        ' The outer spaces are trimmed and each inner space becomes an underscore.
        Assert.Equal("M8_x_20", FileServer.PathFromNorm(" M8 x 20 ", True))
        ' ValidatePathPart raises InvalidPathException rather than returning a code.
        Assert.Throws(Of InvalidPathException)(Sub() FileServer.ValidatePathPart("abc", Common.Language.English, 2))
    End Sub

    <Fact>
    Public Sub UniqueNamesSkipExistingFiles()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-fs-" & Guid.NewGuid().ToString("N"))
        Try
            FileServer.CreateDirIfNotExist(folder)
            Dim p As String = FileServer.BuildPath(folder, "part.par")
            ' While part.par is free, it comes back unchanged. Once part.par and part_1.par exist,
            ' the "_" separator and the next counter give part_2.par.
            Assert.Equal(p, FileServer.GetUniqueFileName(p, "_", ""))
            IO.File.WriteAllText(p, "")
            IO.File.WriteAllText(FileServer.BuildPath(folder, "part_1.par"), "")
            Assert.Equal(FileServer.BuildPath(folder, "part_2.par"), FileServer.GetUniqueFileName(p, "_", ""))
            Assert.True(FileServer.FileExists(p))
            FileServer.SetReadOnly(p)
            Assert.True(FileServer.IsReadOnly(p))
            ' With True, DeleteFile removes the file even though it was just made read-only.
            FileServer.DeleteFile(p, True)
            Assert.False(FileServer.FileExists(p))
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
