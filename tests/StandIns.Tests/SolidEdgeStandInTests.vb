Imports System.IO
Imports SolidEdge.Framework.Interop
Imports Xunit

Public Class SolidEdgeStandInTests

    ' 008 (Unicad.SolidEdge) starts Solid Edge with CreateObject("SolidEdge.Application") and writes custom
    ' properties through the document's "Custom" property set.
    <Fact>
    Public Sub PropertySavedInADocumentIsThereWhenItIsReopened()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".par")
        IO.File.WriteAllText(file, "")
        Try
            Dim app As Application = CType(CreateObject("SolidEdge.Application", ""), Application)
            Dim doc As SolidEdgeDocument = CType(app.Documents.Open(file), SolidEdgeDocument)
            CType(doc.Properties, PropertySets).Item("Custom").Add("Norm", "ISO 4017")
            doc.Save()
            doc.Close()
            app.Quit()

            app = CType(CreateObject("SolidEdge.Application", ""), Application)
            doc = CType(app.Documents.Open(file), SolidEdgeDocument)
            Assert.Equal("ISO 4017", CType(doc.Properties, PropertySets).Item("Custom").Item("Norm").Value)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
