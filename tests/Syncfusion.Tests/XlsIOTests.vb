' Checks that a workbook built through the XlsIO interface is saved as a real .xls file: values
' set by indexer, by Range and by ImportArray, plus a picture and the saved event, all read back
' with NPOI. XlsIO addresses are 1-based, so sheet(1,1) is NPOI row 0, cell 0.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports Syncfusion.XlsIO

Public Class XlsIOTests

    <Fact>
    Public Sub SavedWorkbook_IsReadBackFromTheFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), "syncfusion-stub-" & Guid.NewGuid().ToString("N") & ".xls")
        Dim book As IWorkbook = ExcelUtils.CreateWorkbook(1)
        Dim sheet As IWorksheet = book.Worksheets.Create("Data")
        book.Worksheets.Remove(0)
        sheet(1, 1).Value2 = "Cycle number:"
        sheet.Range(1, 2).Value2 = 4.5
        ' True fills down column 1 from row 2, putting 3 in NPOI row 3. False fills across row 2
        ' from column 2, putting "y" in NPOI cell 2.
        sheet.ImportArray(New Double() {1, 2, 3}, 2, 1, True)
        sheet.ImportArray(New String() {"x", "y"}, 2, 2, False)
        sheet.Pictures.AddPicture(6, 1, 10, 3, New Bitmap(20, 10))
        sheet.Range(1, 1, 1, sheet.Columns.Length).AutofitColumns()
        Dim saved As Boolean = False
        AddHandler book.OnFileSaved, Sub(sender, e) saved = True
        Try
            book.SaveAs(file, ExcelSaveType.SaveAsXLS)
            book.Close()
            Assert.True(saved)
            Using stream As FileStream = System.IO.File.OpenRead(file)
                Dim read As New HSSFWorkbook(stream)
                Assert.Equal(1, read.NumberOfSheets)
                Dim s = read.GetSheet("Data")
                Assert.Equal("Cycle number:", s.GetRow(0).GetCell(0).StringCellValue)
                Assert.Equal(4.5, s.GetRow(0).GetCell(1).NumericCellValue)
                Assert.Equal(3.0, s.GetRow(3).GetCell(0).NumericCellValue)
                Assert.Equal("y", s.GetRow(1).GetCell(2).StringCellValue)
                Assert.Equal(1, read.GetAllPictures().Count)
            End Using
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

End Class
