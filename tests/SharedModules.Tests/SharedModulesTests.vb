' Covers the shared modules: SI-prefixed number parsing under several cultures, event text
' formatting, the recent file list kept in the registry, Excel export, the save dialog, the
' license dialog, copying a file held open and grid sorting. Culture-dependent tests run through
' WithCulture, which restores the thread culture afterwards so one test's culture does not carry
' into the next. Shared settings such as the service mode level are reset in Finally blocks for
' the same reason.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports NPOI.HSSF.UserModel
Imports Solrato.S200.SharedModules
Imports Solrato.S200.SharedModules.ExportToExcel
Imports Syncfusion.Windows.Forms.Grid

' The tests change the thread culture, shared settings and Windows Forms controls; they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SharedModulesTests

    ''' <summary>
    ''' VerifyRegionalSettings runs again after the saved culture is restored, so the converter is
    ''' checked against that culture instead of the one the action used. It sits in Finally, so this
    ''' happens even when an assertion fails.
    ''' </summary>
    Private Shared Sub WithCulture(culture As CultureInfo, action As Action)
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = culture
        Try
            action()
        Finally
            Thread.CurrentThread.CurrentCulture = saved
            NumberConverter.VerifyRegionalSettings()
        End Try
    End Sub

    <Fact>
    Public Sub String2Double_ScalesByPrefixAndRefusesDigitGrouping()
        WithCulture(CultureInfo.GetCultureInfo("en-US"),
            Sub()
                ' Called first so the converter takes up the culture just set.
                NumberConverter.VerifyRegionalSettings()
                ' A lower-case m scales by a thousandth, so 2.5m is 0.0025, while an upper-case M
                ' scales by a million. The third argument is the number of decimal places
                ' compared.
                Assert.Equal(0.0025, NumberConverter.String2Double("2.5m"), 12)
                ' Surrounding spaces are accepted, and 4.7 × 1000 gives 4700.
                Assert.Equal(4700.0, NumberConverter.String2Double(" 4.7k "), 9)
                Assert.Equal(3000000.0, NumberConverter.String2Double("3M"), 6)
                ' n scales by 10^-9, so 1.5n is 1.5E-9.
                Assert.Equal(1.5E-9, NumberConverter.String2Double("1.5n"), 15)
                Assert.Equal(3000, NumberConverter.String2Integer("3k"))
                ' "1,000" is not read as a thousand. The group separator itself is reported.
                Dim ex = Assert.Throws(Of NumberConversionException)(Function() NumberConverter.String2Double("1,000"))
                Assert.Equal(NumberConversionExceptionType.DigitGroupSeparatorFound, ex.Type)
                ' An unknown suffix letter makes the whole string invalid.
                ex = Assert.Throws(Of NumberConversionException)(Function() NumberConverter.String2Double("2.5x"))
                Assert.Equal(NumberConversionExceptionType.InvalidStringValue, ex.Type)
                ' 3G is 3 × 10^9, which is past Integer.MaxValue (about 2.1 × 10^9), so
                ' String2Integer reports Overflow instead of a format error.
                ex = Assert.Throws(Of NumberConversionException)(Function() NumberConverter.String2Integer("3G"))
                Assert.Equal(NumberConversionExceptionType.Overflow, ex.Type)
            End Sub)
        ' Under a comma culture "." is taken as the decimal point only when asked to.
        WithCulture(CultureInfo.GetCultureInfo("sv-SE"),
            Sub()
                NumberConverter.VerifyRegionalSettings()
                ' Under sv-SE the comma is the decimal separator, so "1,5" is one and a half.
                Assert.Equal(1.5, NumberConverter.String2Double("1,5"), 12)
                Assert.Equal(0.0015, NumberConverter.String2Double("1.5m", False), 12)
            End Sub)
    End Sub

    <Fact>
    Public Sub VerifyRegionalSettings_RefusesSeparatorConflicts()
        ' Cultures from GetCultureInfo are read-only, so each case works on a clone.
        Dim decimalConflict As CultureInfo = CType(CultureInfo.GetCultureInfo("en-US").Clone(), CultureInfo)
        ' The currency decimal separator becomes ",", the character en-US uses to group digits,
        ' and the currency group separator is moved to a space. This is expected to be refused as
        ' a decimal separator conflict.
        decimalConflict.NumberFormat.CurrencyDecimalSeparator = ","
        decimalConflict.NumberFormat.CurrencyGroupSeparator = " "
        Dim groupConflict As CultureInfo = CType(CultureInfo.GetCultureInfo("en-US").Clone(), CultureInfo)
        ' Grouping digits with ".", the en-US decimal point, is expected to be refused as an
        ' invalid grouping character.
        groupConflict.NumberFormat.NumberGroupSeparator = "."
        WithCulture(decimalConflict,
            Sub()
                Dim ex = Assert.Throws(Of NumberConversionException)(Function() NumberConverter.VerifyRegionalSettings())
                Assert.Equal(NumberConversionExceptionType.DecimalSeparatorCharacterConflict, ex.Type)
            End Sub)
        WithCulture(groupConflict,
            Sub()
                Dim ex = Assert.Throws(Of NumberConversionException)(Function() NumberConverter.VerifyRegionalSettings())
                Assert.Equal(NumberConversionExceptionType.InvalidNumericDigitGroupingCharacter, ex.Type)
            End Sub)
    End Sub

    <Fact>
    Public Sub CycleEventFormatter_FormatsEventsFromTheirParameters()
        WithCulture(CultureInfo.InvariantCulture,
            Sub()
                NumberConverter.VerifyRegionalSettings()
                ' Parameters are separated by ";", each a one-letter key followed by its value.
                ' Here c gives the concentration and p the position, while the d value does not
                ' appear in the text.
                Assert.Equal("Inject start, concentration 10 nM at R1A1.", CycleEventFormatter.FormatEvent(33, "d45000.5;c10 nM;pR1A1"))
                ' A comma in the p value lists two positions, which are joined with "and". The i7
                ' id stays hidden outside service mode.
                Assert.Equal("Inject start at R1A1 and R1A2.", CycleEventFormatter.FormatEvent(33, "pR1A1,R1A2;i7"))
                ' Both x and z are used here, and z12.3456 is shown rounded to one decimal, 12.3.
                Assert.Equal("Data collection at R2B3, distance 12.3.", CycleEventFormatter.FormatEvent(18, "xR2B3;z12.3456"))
                ' t25 is shown with two decimals and the degree unit.
                Assert.Equal("Temperature 25.00 °C.", CycleEventFormatter.FormatEvent(13, "t25"))
                ' e1000 becomes 003:232 because 1000 = 3 × 256 + 232: the high byte comes first,
                ' then the low byte, each written as three digits.
                Assert.Equal("Exit code 003:232 at R1.", CycleEventFormatter.FormatEvent(22, "e1000;xR1"))
                Assert.Equal("Pressure low.", CycleEventFormatter.FormatEvent(66, "q-2"))
                ' An empty parameter string still formats for this event.
                Assert.Equal("Rack 1: no rack.", CycleEventFormatter.FormatEvent(60, ""))
                Assert.Equal("Aborted.", CycleEventFormatter.FormatEvent(24, "d1"))
                ' An event without known text falls back to its number with the raw parameters in
                ' parentheses.
                Assert.Equal("Unknown event 21 (x1).", CycleEventFormatter.FormatEvent(21, "x1"))
                ' Service details: the element number and inject id appear only in service mode.
                Assert.True(CycleEventFormatter.IsEventVisible(33))
                ' Events 47 and 82 stay hidden until the service mode level is raised to 4.
                Assert.False(CycleEventFormatter.IsEventVisible(47))
                Assert.False(CycleEventFormatter.IsEventVisible(82))
                CycleEventFormatter.Settings.ServiceModeLevel = 4
                Try
                    Assert.True(CycleEventFormatter.IsEventVisible(47))
                    Assert.True(CycleEventFormatter.IsEventVisible(82))
                    ' In service mode "Element 0." is appended even though no element parameter
                    ' was given.
                    Assert.Equal("Data quality at R1A1. Element 0.", CycleEventFormatter.FormatEvent(20, "xR1A1"))
                    Assert.Equal("Inject start at R1A1. (inject id 7)", CycleEventFormatter.FormatEvent(33, "pR1A1;i7"))
                Finally
                    CycleEventFormatter.Settings.ServiceModeLevel = 0
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub RecentFileList_IsSavedAndReadBack()
        ' A GUID in the product name gives each run its own registry key under Software\Solrato,
        ' and that key is removed in Finally.
        Dim product As String = "SharedModules.Tests." & Guid.NewGuid().ToString("N")
        Try
            ' The list keeps at most two files.
            Dim list As New RecentFileList(product, 2)
            Dim item1 As New ToolStripMenuItem(), item2 As New ToolStripMenuItem()
            list.AddMenuItem(item1)
            list.AddMenuItem(item2)
            list.AddFileInEval("/data/a.blr")
            list.AddFileInEval("/data/b.blr")
            list.AddFileInEval("/data/c.blr")
            ' By the time c was added, a had already dropped out. Adding b again moves it to the
            ' top instead of duplicating it, leaving b then c.
            list.AddFileInEval("/data/b.blr")
            ' Menu texts get an "&n. " prefix, so the digit becomes the item's access key.
            Assert.Equal("&1. /data/b.blr", item1.Text)
            Assert.Equal("&2. /data/c.blr", item2.Text)

            ' A new list reads what the first one saved: the latest files first, at most two.
            Dim reread As New RecentFileList(product, 2)
            Assert.Equal("/data/b.blr", reread.FileName(0))
            Assert.Equal("/data/c.blr", reread.FileName(1))
            ' Only two entries were kept, so index 2 is out of range.
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() reread.FileName(2))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("Software\Solrato\" & product, False)
        End Try
    End Sub

    <Fact>
    Public Sub ExcelWorkBook_WritesTextAndCurveToAnXlsFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), "sharedmodules-" & Guid.NewGuid().ToString("N") & ".xls")
        ' A three-point curve is made in the result-file engine and destroyed in Finally.
        Dim curve As Integer = Bdata2.dCrvCreate()
        Bdata2.dCrvSetName(curve, "Fc 1")
        Bdata2.dCrvSetArrays(curve, New Double() {0.5, 1.0, 1.5}, New Double() {100, 110.5, 120}, 3)
        Dim book As New ExcelWorkBook()
        Try
            Dim sheet As ExcelWorkSheet = book.CreateWorkSheet("Sensorgram")
            ' The text row becomes row 0, with the label in column 0 and the value in column 1.
            sheet.InsertTextRow("File:", "run1.blr")
            ' Written at the cursor below the text: row 2 holds the name, row 3 the y axis title
            ' and rows 4 to 6 the points. So x = 1.5 lands in row 6 and y = 110.5 in row 5.
            sheet.InsertBDataCurve(curve)
            ' With the cell (10, 5), "Cycle number:" goes one row up and one column left, at (9,
            ' 4). The name goes at (10, 5), and the third y value, 120, ends up at row 14.
            sheet.InsertBDataCurve(curve, "2", "Fc 2", New ExcelCell(10, 5))
            sheet.AutoFitColumns()
            book.Save(file)
            Using stream As FileStream = System.IO.File.OpenRead(file)
                Dim read As New HSSFWorkbook(stream)
                Assert.Equal(1, read.NumberOfSheets)
                Dim s = read.GetSheet("Sensorgram")
                Assert.Equal("run1.blr", s.GetRow(0).GetCell(1).StringCellValue)
                Assert.Equal("Fc 1", s.GetRow(2).GetCell(1).StringCellValue)
                Assert.Equal("Response [RU]", s.GetRow(3).GetCell(1).StringCellValue)
                Assert.Equal(1.5, s.GetRow(6).GetCell(0).NumericCellValue)
                Assert.Equal(110.5, s.GetRow(5).GetCell(1).NumericCellValue)
                ' A curve given a destination cell is written there, not at the cursor.
                Assert.Equal("Cycle number:", s.GetRow(9).GetCell(4).StringCellValue)
                Assert.Equal("Fc 2", s.GetRow(10).GetCell(5).StringCellValue)
                Assert.Equal(120.0, s.GetRow(14).GetCell(5).NumericCellValue)
            End Using
        Finally
            ' These run even when an assertion fails, so the book is closed and the engine's curve
            ' freed before the file is deleted.
            book.Close()
            Bdata2.dCrvDestroy(curve)
            System.IO.File.Delete(file)
        End Try
        ' A curve the result-file engine does not know is reported, not exported.
        Dim failed = Assert.Throws(Of ExportToExcelException)(Sub() Call New ExcelWorkBook().CreateWorkSheet("x").InsertBDataCurve(-5, "1", "c"))
        Assert.Equal(ExportToExcelExceptionType.FailedToGetCurveArrays, failed.Type)
    End Sub

    <Fact>
    Public Sub SaveFileDialogAPI_ShowsTheDialogWhenTheInitialDirectoryIsEmptyOrMissing()
        ' Kept to check that showing the dialog does not change the process's current directory.
        Dim current As String = Directory.GetCurrentDirectory()
        ' The user cancels the dialog as soon as it shows.
        Using parent As New Form, closer As New System.Windows.Forms.Timer With {.Interval = 200}
            ' The timer ticks on the UI thread while the modal loop runs, so it can cancel the
            ' last opened visible form other than the parent.
            AddHandler closer.Tick, Sub()
                                        Dim shown As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                        If shown IsNot parent AndAlso shown.Visible Then shown.DialogResult = DialogResult.Cancel
                                    End Sub
            closer.Start()
            ' Two cases: an empty initial directory, and a GUID-named folder that does not exist.
            For Each initialDirectory As String In {"", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))}
                Using dialog As New SaveFileDialog With {.InitialDirectory = initialDirectory}
                    Assert.Equal(DialogResult.Cancel, New SaveFileDialogAPI().ShowDialog(parent, dialog))
                End Using
                Assert.Equal(current, Directory.GetCurrentDirectory())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LicenseAgreementDialog_ShowsTheAgreementAndAcceptsOnlyAfterTheTermsAreTicked()
        ' The label and license text are found by control name, and the label shows the product
        ' name given here.
        Using dialog As New LicenseAgreementDialog(True, "Solrato S200 Control Software")
            Dim label = dialog.Controls.Find("_licenseAgreementLabel", True)(0)
            Dim text = CType(dialog.Controls.Find("_licenseTextbox", True)(0), RichTextBox)
            Dim accept = CType(dialog.Controls.Find("_acceptButton", True)(0), Button)
            Dim terms = CType(dialog.Controls.Find("_acceptLicenseTermsCheckBox", True)(0), CheckBox)
            Assert.Equal("License agreement for Solrato S200 Control Software", label.Text)
            Assert.Contains("End User License Agreement for Solrato S200", text.Text)
            ' Accept stays disabled until the terms box is checked and turns off again when the
            ' box is cleared.
            Assert.False(accept.Enabled)
            terms.CheckState = CheckState.Checked
            Assert.True(accept.Enabled)
            terms.CheckState = CheckState.Unchecked
            Assert.False(accept.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ProtectedFolder_CopiesAFileHeldOpenAndKeepsAnExistingCopyUnlessOverwriting()
        Dim source As String = Path.GetTempFileName(), destination As String = Path.GetTempFileName()
        Try
            ' The source stays open for writing with ReadWrite sharing, so FileCopy has to read a
            ' file another stream still holds.
            Using writer As New FileStream(source, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                writer.Write(New Byte() {1, 2, 3}, 0, 3)
                writer.Flush()
                ' GetTempFileName has already created the destination, so a copy without overwrite
                ' is refused.
                Dim ex = Assert.Throws(Of SharedModulesException)(Sub() ProtectedFolder.FileCopy(source, destination, False))
                Assert.Equal(SharedModulesExceptionType.FileCopyDestinationAlreadyExist, ex.Type)
                ' With overwrite on, the three flushed bytes are copied while the writer is still
                ' open.
                ProtectedFolder.FileCopy(source, destination, True)
            End Using
            Assert.Equal(New Byte() {1, 2, 3}, System.IO.File.ReadAllBytes(destination))
        Finally
            System.IO.File.Delete(source)
            System.IO.File.Delete(destination)
        End Try
    End Sub

    <Fact>
    Public Sub GridWrapper_SortsAColumnAndFlipsTheDirectionOnTheNextSort()
        Using grid As New GridControl With {.RowCount = 3, .ColCount = 2}
            ' Each row pairs a letter with its matching number, so the sort can be checked to move
            ' whole rows.
            grid(1, 1).CellValue = "b" : grid(1, 2).CellValue = 2
            grid(2, 1).CellValue = "c" : grid(2, 2).CellValue = 3
            grid(3, 1).CellValue = "a" : grid(3, 2).CellValue = 1
            Dim wrapper As New Grid.GridWrapper(grid)
            wrapper.SetMultiColumnSortEnabled(True)
            ' The first sort of column 1 is ascending, and row 1 becomes "a" carrying its 1 in
            ' column 2.
            wrapper.MultiColumnSort(False, 1)
            Assert.Equal({"a", "b", "c"}, {grid(1, 1).Text, grid(2, 1).Text, grid(3, 1).Text})
            Assert.Equal("1", grid(1, 2).Text)
            ' Sorting the same column again reverses it to descending.
            wrapper.MultiColumnSort(False, 1)
            Assert.Equal({"c", "b", "a"}, {grid(1, 1).Text, grid(2, 1).Text, grid(3, 1).Text})
        End Using
    End Sub

End Class
