Imports AlleVia.SMAP.Base
Imports Xunit

<Collection("Settings")>
Public Class GeneralTests

    <Fact>
    Public Sub TransformGivesBackItsTranslationAndAngles()
        Dim x, y, z, rx, ry, rz As Double
        ' GetTransform must recover the translation and the three angles that GetMatrix was built
        ' from. The translation comes back exactly, and the angles to 12 decimal places.
        Assert.True(General.MatrixOp.GetTransform(General.MatrixOp.GetMatrix(10, 20, 30, -0.5, 0.25, 1.0), x, y, z, rx, ry, rz))
        Assert.Equal({10.0, 20.0, 30.0}, {x, y, z})
        Assert.Equal(-0.5, rx, 12)
        Assert.Equal(0.25, ry, 12)
        Assert.Equal(1.0, rz, 12)
        ' Found also where the rebuilt matrix differs from the given one by rounding alone.
        Assert.True(General.MatrixOp.GetTransform(General.MatrixOp.GetMatrix(10, 20, 30, -0.7, -1.2, 0.3), x, y, z, rx, ry, rz))
        ' Here the angles are compared after rounding to 9 decimals.
        Assert.Equal({-0.7, -1.2, 0.3}, {Math.Round(rx, 9), Math.Round(ry, 9), Math.Round(rz, 9)})
    End Sub

    <Fact>
    Public Sub OrderedGuidSetKeepsItsOrderWhenRemovedFromAndCloned()
        ' Declared as the base GUIDSet, so AddFrom, Remove and Clone are called through it. Clone
        ' must still return an OrderedGuidSet.
        Dim s As GUIDSet = New OrderedGuidSet()
        s.AddFrom({"a", "b", "c"})
        s.Remove("a")
        Dim c As OrderedGuidSet = CType(s.Clone(), OrderedGuidSet)
        ' Once "a" is removed, "b" and "c" move to indexes 0 and 1, and the clone keeps that
        ' order.
        Assert.Equal("b", c(0))
        Assert.Equal("c", c(1))
    End Sub

    Private Shared Function NewStorage() As VirtualCharacteristicsStorage
        ' Settings.SMAPFolder is pointed at a fresh folder before the storage is built, and the
        ' tests delete the folder that StorageFile lies in.
        Settings.SMAPFolder = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-vcs-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Settings.SMAPFolder)
        Return New VirtualCharacteristicsStorage()
    End Function

    <Fact>
    Public Sub VirtualCharacteristicsOfOneNameKeepTheirOwnValues()
        Dim vcs As VirtualCharacteristicsStorage = NewStorage()
        Try
            Dim chars As New List(Of VirtualCharacteristic)
            ' Two characteristics with the same name and language, one value holding an ampersand.
            ' Both values must come back, in order.
            For Each v As String In {"M8 & M10", "M12"}
                Dim vc As New VirtualCharacteristic With {.Name = "Size", .Language = Common.Language.English}
                vc.Values.Add(v)
                chars.Add(vc)
            Next
            vcs.GetContainer("g1").PutVirtualChars(chars)
            vcs.Save()
            ' Load after Save makes the comparison read the values back from the file.
            vcs.Load()
            Dim back As List(Of VirtualCharacteristic) = vcs.GetContainer("g1").GetVirtualCharsByLang(Common.Language.English)
            Assert.Equal({"M8 & M10", "M12"}, back.Select(Function(vc) vc.Values(0)))
        Finally
            IO.Directory.Delete(IO.Path.GetDirectoryName(vcs.StorageFile), True)
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableVirtualCharacteristicsFileIsNotOverwritten()
        Dim vcs As VirtualCharacteristicsStorage = NewStorage()
        Try
            ' The file is cut off mid-element. Load runs on it, then Save must throw and leave the
            ' file's text as it was.
            IO.File.WriteAllText(vcs.StorageFile, "<VirtualCharacteristics><Item")
            vcs.Load()
            Dim vc As New VirtualCharacteristic With {.Name = "Size", .Language = Common.Language.English}
            vc.Values.Add("M8")
            vcs.GetContainer("g1").PutVirtualChars(New List(Of VirtualCharacteristic) From {vc})
            Assert.ThrowsAny(Of Exception)(Sub() vcs.Save())
            Assert.Equal("<VirtualCharacteristics><Item", IO.File.ReadAllText(vcs.StorageFile))
        Finally
            IO.Directory.Delete(IO.Path.GetDirectoryName(vcs.StorageFile), True)
        End Try
    End Sub
End Class
