Imports System.IO
Imports Xunit

Public Class ExcelManTests

    <Fact>
    Public Sub CellWrittenIntoAWorkbookIsReadBack()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Dim xls As New ExcelMan(False, True)
            Dim book As ExcelMan.Book = xls.AddBook()
            book.Sheets(1).Cell(2, 3) = "M8 x 20"
            book.SaveAs(file)
            ' The book is saved and closed before a second ExcelMan opens the file, so the value
            ' is read back from disk.
            book.Close()

            Dim again As New ExcelMan(False, True)
            Assert.Equal("M8 x 20", again.OpenBook(file).Sheets(1).Cell(2, 3))
        Finally
            ' Deleted in Finally so a failed assertion leaves no workbook in the temp folder.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub KillAfterQuitDoesNotThrow()
        Dim xls As New ExcelMan(False, True)
        ' Quit and Kill are shared. Kill after Quit, with nothing left to end, must not throw.
        ExcelMan.Quit()
        ExcelMan.Kill()
    End Sub

End Class
