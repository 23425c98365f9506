Imports System.IO
Imports Xunit

Public Class ExcelStandInTests

    ' The late-bound calls 004's ExcelMan makes: Refresh's CreateObject, AddBook, Sheets(i), the Cell setter,
    ' SaveAs, Close, OpenBook and the Cell getter.
    <Fact>
    Public Sub CellWrittenIntoAWorkbookIsReadBack()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            Dim xls As Object = CreateObject("Excel.Application")
            Dim wbk As Object = xls.Workbooks.Add
            Dim sht As Object = wbk.Worksheets(1)
            sht.Cells.Item(2, 3) = "M8 x 20"
            wbk.SaveAs(file, &H33)
            wbk.Close()
            xls.Quit()

            xls = CreateObject("Excel.Application")
            wbk = xls.Workbooks.Open(file)
            Assert.Equal("M8 x 20", Trim(CStr(wbk.Worksheets(1).Cells.Item(2, 3).Value)))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
