' Writes Syncfusion grid contents, text, BChart charts, images and curve data into a single XlsIO
' worksheet while keeping a one-based write cursor. Overloads that take no location write at the
' cursor, and every insert then moves the cursor on through SetCurrentCell. SetCurrentCell only
' ever moves the cursor down or right. Successive inserts therefore lay out left to right, and
' GotoNextRow or InsertEmptyRows start a fresh line at column 1. Curve data is read from unmanaged
' BData memory through GetArrays and HandleToDoubleArray before it is written.
Imports System
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Bdata2
Imports AxBchartLib
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.XlsIO
Imports Solrato.ExceptionManagement
Imports Solrato.AssertionManagement
Imports BE = Solrato.S200.SharedModules.ExportToExcel
Namespace ExportToExcel
Public Class ExcelWorkSheet

#Region "Constants"

    ''' <summary>
    ''' These match the column and row limits of the legacy .xls sheet format.
    ''' </summary>
    Public Const MaxColumns As Integer = 256
    Public Const MaxRows As Integer = 65536

#End Region
#Region "Member Variables"

    Private _myWorkSheet As IWorksheet

    ''' <summary>
    ''' This is the one-based write cursor shared by every insert method. SetCurrentCell only moves
    ''' it forward, and GotoNextRow, InsertEmptyRows and InsertTabSeparatedText also change it
    ''' directly.
    ''' </summary>
    Private _currentRow As Integer
    Private _currentColumn As Integer

#End Region
#Region "Constructors"

    ''' <summary>
    ''' The cursor starts at row 1, column 1, which is cell A1.
    ''' </summary>
    Friend Sub New(ByVal workSheet As IWorksheet)
        _myWorkSheet = workSheet
        _currentRow = 1
        _currentColumn = 1
    End Sub

#End Region
#Region "Properties"

    Public ReadOnly Property SyncfusionWorksheet() As IWorksheet
        Get
            Return _myWorkSheet
        End Get
    End Property

    Public ReadOnly Property CurrentRowNumber() As Integer
        Get
            Return _currentRow
        End Get
    End Property
    Public ReadOnly Property CurrentColumnNumber() As Integer
        Get
            Return _currentColumn
        End Get
    End Property
    ''' <summary>
    ''' A new ExcelCell is built from the cursor on each read, so a value taken before an insert
    ''' does not follow later cursor moves.
    ''' </summary>
    Public ReadOnly Property CurrentCell() As ExcelCell
        Get
            Return New ExcelCell(_currentRow, _currentColumn)
        End Get
    End Property

#End Region
#Region "Shared"


    ''' <summary>
    ''' Each coordinate keeps the larger of its old and new values, so the cursor never moves back
    ''' over written data. For example, a cursor at (5,3) given (2,7) becomes (5,7). Only
    ''' GotoNextRow can bring the column back to 1.
    ''' </summary>
    Public Sub SetCurrentCell(ByVal newRow As Integer, ByVal newColumn As Integer)
        _currentRow = Math.Max(_currentRow, newRow)
        _currentColumn = Math.Max(_currentColumn, newColumn)
    End Sub

#End Region

#Region "Functions three InsertGrid"

    Public Sub InsertGrid(ByVal grid As GridControl, Optional ByVal showHiddenRows As Boolean = False, _
                          Optional ByVal showHiddenColumns As Boolean = False)
        InsertGrid(grid, Me.CurrentCell, showHiddenRows, showHiddenColumns)
    End Sub

    Public Sub InsertGrid(ByVal dataBoundGrid As GridDataBoundGrid)
        InsertGrid(dataBoundGrid, Me.CurrentCell)
    End Sub

    Public Sub InsertGrid(ByVal grid As GridControl, ByVal destinationLocation As ExcelCell, Optional ByVal showHiddenRows As Boolean = False, _
                           Optional ByVal showHiddenColumns As Boolean = False)
        ' The range starts at index 0, so row 0 and column 0 of the grid are exported along with
        ' the cells.
        InsertGrid(grid, GridRangeInfo.Cells(0, 0, grid.RowCount, grid.ColCount), destinationLocation, showHiddenRows, showHiddenColumns)
    End Sub

    Public Sub InsertGrid(ByVal dataBoundGrid As GridDataBoundGrid, ByVal destinationLocation As ExcelCell)
        ' Create Rangeinfo of whole grid
        Dim rgi As GridRangeInfo = GridRangeInfo.Cells(0, 0, dataBoundGrid.GridCellsRange.Height, _
                                                dataBoundGrid.GridCellsRange.Width)

        InsertGrid(dataBoundGrid, rgi, destinationLocation)
    End Sub

    Public Sub InsertGrid(ByVal grid As GridControl, ByVal sourceRange As GridRangeInfo, _
                           ByVal destinationLocation As ExcelCell, Optional ByVal showHiddenRows As Boolean = False, _
                           Optional ByVal showHiddenColumns As Boolean = False)
        ' excelRow and excelColumn count only the rows and columns actually written, so hidden
        ' ones leave no gaps in the sheet.
        Dim excelRow As Integer = 0
        Dim excelColumn As Integer
        For row As Integer = sourceRange.Top To sourceRange.Bottom
            ' A hidden row is skipped unless showHiddenRows is set, and hidden columns are handled
            ' the same way below.
            If Not grid.HideRows(row) Or showHiddenRows Then
                excelColumn = 0
                For col As Integer = sourceRange.Left To sourceRange.Right
                    If Not grid.HideCols(col) Or showHiddenColumns Then
                        _myWorkSheet.Range(destinationLocation.RowIndex + excelRow, destinationLocation.ColumnIndex + excelColumn).Value2 = _
                            BE.ExcelWorkSheet.GetValue(grid(row, col).CellValue)
                        excelColumn = excelColumn + 1
                    End If
                Next col
                excelRow = excelRow + 1
            End If
        Next row
        ' The row is the last row written and the column is one past the last column written. For
        ' example, a destination of (1,1) with 3 visible rows and 4 visible columns gives (3,5).
        ' If no row is visible, the row becomes one above the destination, and Math.Max in
        ' SetCurrentCell stops that from moving the cursor back.
        SetCurrentCell(destinationLocation.RowIndex + excelRow - 1, destinationLocation.ColumnIndex + excelColumn)
    End Sub

    ''' <summary>
    ''' The pattern matches whole strings of digits, a dash, then digits, such as "12-34". It does
    ''' not match "12-34a" or "-12".
    ''' </summary>
    Private Shared ReadOnly ApostropheRequiredRegex As New Regex("^\d+-\d+$") ' look for numbers divided with a dash

    Private Shared Function GetValue(ByVal value As Object) As Object
        ' If the value is a 49-87 string, prepend an apostrophe, otherwise just return the value
        Dim s As String = TryCast(value, String)
        ' Excel reads a leading apostrophe as a text marker, which keeps such values from being
        ' taken as dates or arithmetic. Values that are not strings are returned as they are.
        Return If(s IsNot Nothing AndAlso ApostropheRequiredRegex.IsMatch(s), "'" & s, value)
    End Function

    Public Sub InsertGrid(ByVal dataBoundGrid As GridDataBoundGrid, ByVal sourceRange As GridRangeInfo, ByVal destinationLocation As ExcelCell)
        Dim excelRow As Integer = 0
        Dim excelColumn As Integer
        For row As Integer = sourceRange.Top To sourceRange.Bottom
            ' Only hidden rows are skipped here, so hidden columns are still written. Values are
            ' written directly, without the GetValue apostrophe handling.
            If Not dataBoundGrid.Model.Rows.Hidden(row) Then
                excelColumn = 0
                For col As Integer = sourceRange.Left To sourceRange.Right
                    _myWorkSheet.Range(destinationLocation.RowIndex + excelRow, destinationLocation.ColumnIndex + excelColumn).Value2 = _
                        dataBoundGrid(row, col).CellValue
                    excelColumn = excelColumn + 1
                Next col
                excelRow = excelRow + 1
            End If
        Next row
        SetCurrentCell(destinationLocation.RowIndex + excelRow - 1, destinationLocation.ColumnIndex + excelColumn)
    End Sub

#End Region
#Region "Functions InsertText"

    Public Sub InsertText(ByVal text As String)
        Me.InsertObject(text, Me.CurrentCell)
    End Sub

    Public Sub InsertText(ByVal text As String, ByVal destinationLocation As ExcelCell)
        Me.InsertObject(text, destinationLocation)
    End Sub

    Public Sub InsertTextRow(ByVal text As String)
        InsertObject(text, Me.CurrentCell)
        GotoNextRow()
    End Sub

    ''' <summary>
    ''' Each InsertObject call moves the cursor one column right, so the texts fill adjacent cells
    ''' before the cursor drops to the next row.
    ''' </summary>
    Public Sub InsertTextRow(ByVal text1 As String, ByVal text2 As String)
        InsertObject(text1, Me.CurrentCell)
        InsertObject(text2, Me.CurrentCell)
        GotoNextRow()
    End Sub

    Public Sub InsertTextRow(ByVal text1 As String, ByVal text2 As String, ByVal text3 As String)
        InsertObject(text1, Me.CurrentCell)
        InsertObject(text2, Me.CurrentCell)
        InsertObject(text3, Me.CurrentCell)
        GotoNextRow()
    End Sub

    Public Sub InsertTabSeparatedText(ByVal tabSeparatedText As String)
        Dim numberOfColumns As Integer = 0
        'make all line breaks \n and not \r or \r\n
        tabSeparatedText = tabSeparatedText.Replace(ControlChars.CrLf, ControlChars.Lf)
        tabSeparatedText = tabSeparatedText.Replace(ControlChars.Cr, ControlChars.Lf)
        'split all rows
        For Each row As String In tabSeparatedText.Split(ControlChars.Lf)
            Dim cells As String() = row.Split(ControlChars.Tab)
            numberOfColumns = cells.Length
            ' Passing False imports the cells across one row, starting at the cursor column.
            _myWorkSheet.ImportArray(cells, _currentRow, _currentColumn, False)
            _currentRow += 1
        Next row
        ' The loop leaves the cursor one row below the last line, so this step moves it back onto
        ' that line. The column then moves past the cells of the last line only. For example,
        ' "a\tb\r\nc\td\te" at (1,1) fills rows 1 and 2 and leaves the cursor at (2,4). A trailing
        ' line break produces one more row holding an empty string and a column step of 1.
        _currentRow -= 1
        _currentColumn += numberOfColumns
    End Sub

#End Region
#Region "Functions InsertObject"

    Public Sub InsertObject(ByVal value As Object)
        InsertObject(value, Me.CurrentCell)
    End Sub

    Public Sub InsertObject(ByVal value As Object, ByVal destinationLocation As ExcelCell)
        ' The write always happens at the destination. The cursor then moves to the cell to the
        ' right of it only if that cell is further ahead.
        _myWorkSheet(destinationLocation.RowIndex, destinationLocation.ColumnIndex).Value2 = value
        Me.SetCurrentCell(destinationLocation.RowIndex, destinationLocation.ColumnIndex + 1)
    End Sub

#End Region
#Region "Functions InsertBChart"

    Public Sub InsertBChart(ByVal chart As AxBchartLib.AxBchart)
        InsertBChart(chart, Me.CurrentCell)
    End Sub

    Public Sub InsertBChart(ByVal chart As AxBchartLib.AxBchart, ByVal destinationLocation As ExcelCell)
        ' The default picture area runs 20 rows down and 15 columns right of the top-left cell.
        InsertBChart(chart, destinationLocation, New ExcelCell(destinationLocation.RowIndex + 20, destinationLocation.ColumnIndex + 15))
    End Sub

    Public Sub InsertBChart(ByVal chart As AxBchartLib.AxBchart, _
                            ByVal topLeftPosition As ExcelCell, _
                            ByVal bottomRightPosition As ExcelCell)
        Dim g As Graphics = Nothing
        Dim hDc As IntPtr
        Dim emfHandle As IntPtr = IntPtr.Zero
        Try
            ' A form is created here only to get a screen-compatible device context for the memory
            ' metafile.
            Dim f As New Form()
            g = f.CreateGraphics
            hDc = g.GetHdc()
            emfHandle = BChart5.cChartCreateMemEMF(chart.lChart, hDc, 2000, 2000)
            ' Passing True gives the Metafile ownership of the EMF handle, so the handle is
            ' released when the image is disposed.
            Me.InsertImage(New Metafile(emfHandle, True), topLeftPosition, bottomRightPosition)
        Finally
            ' The device context must be released before the Graphics is disposed. If
            ' CreateGraphics or GetHdc failed, hDc is still zero and the release is skipped.
            If Not hDc.Equals(IntPtr.Zero) Then g.ReleaseHdc(hDc)
            If Not (g Is Nothing) Then
                g.Dispose()
                g = Nothing
            End If
        End Try
    End Sub

    <DllImport("gdi32", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function DeleteEnhMetaFile(ByVal hemf As Long) As Long
    End Function

    Public Sub InsertImage(ByVal image As System.Drawing.Image, _
                           ByVal topLeftPosition As ExcelCell, _
                           ByVal bottomRightPosition As ExcelCell)
        _myWorkSheet.Pictures.AddPicture( _
            topLeftPosition.RowIndex, _
            topLeftPosition.ColumnIndex, _
            bottomRightPosition.RowIndex, _
            bottomRightPosition.ColumnIndex, _
            image)

        ' After the picture, the cursor moves to the row of the bottom-right cell, one column to
        ' its right.
        SetCurrentCell( _
            bottomRightPosition.RowIndex, _
            bottomRightPosition.ColumnIndex + 1)
    End Sub

#End Region
#Region "Functions EmptyRows"

    Public Sub GotoNextRow()
        _currentRow += 1
        _currentColumn = 1
    End Sub

    Public Sub InsertEmptyRows(ByVal numberOfRows As Integer)
        Me.GotoNextRow()
        ' For example, starting at row 5, InsertEmptyRows(2) puts the cursor at row 8, column 1,
        ' leaving rows 6 and 7 blank. A count of zero just moves to the next row.
        _currentRow += numberOfRows
    End Sub

#End Region
#Region "Functions BDataCurve"

    Public Sub InsertBDataCurve(ByVal bdataCurveHandle As Integer)
        Dim bdataErrorcode As Integer
        Dim curveName As String
        ' This is a 1024-character buffer that dCrvGetName fills in.
        curveName = Microsoft.VisualBasic.Space(1024)
        bdataErrorcode = dCrvGetName(bdataCurveHandle, curveName, curveName.Length)
        ' A negative return is an error code. Otherwise the return is the length of the name,
        ' which is used to cut the padding off the buffer.
        If bdataErrorcode < 0 Then
            Throw New ExportToExcelException(ExportToExcelExceptionType.FailedToGetCurveName, _
                    New String() {"BChart.Dll dCrvGetArrays: BCE=" & bdataErrorcode})
        Else
            ' No cycle name is known on this path, so the cycle cell is left empty.
            Me.InsertBDataCurve(bdataCurveHandle, "", curveName.Substring(0, bdataErrorcode))
        End If
    End Sub

    Public Sub InsertBDataCurve(ByVal bdataCurveHandle As Integer, ByVal cycleName As String, ByVal curveName As String)
        Me.InsertBDataCurve(bdataCurveHandle, cycleName, curveName, Me.CurrentCell)
    End Sub

    ''' <summary>
    ''' Writes a two-column block at the destination cell: cycle and curve labels, a header row, then
    ''' times on the left and responses on the right, starting at the fourth row. The cursor moves to
    ''' two columns right of the destination unless it is already further ahead, so successive
    ''' curves written at the cursor end up side by side.
    ''' </summary>
    Public Sub InsertBDataCurve(ByVal bdataCurveHandle As Integer, ByVal cycleName As String, ByVal curveName As String, _
                                ByVal destinationLocation As ExcelCell)
        Dim xValues As Double() = Nothing
        Dim yValues As Double() = Nothing
        ' Both arrays come back with the same element count, so the time and response columns line
        ' up row for row.
        Me.GetArrays(bdataCurveHandle, xValues, yValues)

        Me._myWorkSheet.Item(destinationLocation.RowIndex, destinationLocation.ColumnIndex).Value2 = "Cycle number:"
        Me._myWorkSheet.Item(destinationLocation.RowIndex, destinationLocation.ColumnIndex + 1).Value2 = cycleName
        Me._myWorkSheet.Item(destinationLocation.RowIndex + 1, destinationLocation.ColumnIndex).Value2 = "Curve name:"
        Me._myWorkSheet.Item(destinationLocation.RowIndex + 1, destinationLocation.ColumnIndex + 1).Value2 = curveName
        Me._myWorkSheet.Item(destinationLocation.RowIndex + 2, destinationLocation.ColumnIndex).Value2 = "Time [s]"
        Me._myWorkSheet.Item(destinationLocation.RowIndex + 2, destinationLocation.ColumnIndex + 1).Value2 = "Response [RU]"

        ' Passing True imports the values down a column, starting below the three label rows.
        Me._myWorkSheet.ImportArray(xValues, destinationLocation.RowIndex + 3, destinationLocation.ColumnIndex, True)
        Me._myWorkSheet.ImportArray(yValues, (destinationLocation.RowIndex + 3), (destinationLocation.ColumnIndex + 1), True)

        SetCurrentCell(destinationLocation.RowIndex, destinationLocation.ColumnIndex + 2)
    End Sub

    Private Sub GetArrays(ByVal bDataCurveHandle As Integer, ByRef xValues As Double(), ByRef yValues As Double())
        Dim bDataErrorCode As Integer
        Dim xHandle As IntPtr, yHandle As IntPtr
        Dim nElements As Integer
        ' The curve handle and output locations are passed in. Any nonzero return is treated as
        ' failure, and the arrays are not read in that case.
        bDataErrorCode = dCrvGetArrays(bDataCurveHandle, 2, 0, 0.0, 0.0, xHandle, yHandle, nElements)
        If bDataErrorCode <> 0 Then
            Throw New ExportToExcelException(ExportToExcelExceptionType.FailedToGetCurveArrays, _
                                 New String() {"BChart.Dll dCrvGetArrays: BCE=" & bDataErrorCode})
        Else
            ' The unmanaged data must be copied into managed arrays here, before the handles are
            ' freed on the next lines.
            HandleToDoubleArray(xHandle, nElements, xValues)
            HandleToDoubleArray(yHandle, nElements, yValues)

            ' GetArrays just fetches pointers to internal BData memory
            ' Just getting rid of the pointers is enough
            Marshal.FreeCoTaskMem(xHandle)
            Marshal.FreeCoTaskMem(yHandle)
        End If
    End Sub

    ''' <summary>
    ''' The handle points at a slot that holds the address of the data, so two reads are needed:
    ''' first the address, then numberOfElements doubles. Addresses are pointer-sized (IntPtr), so
    ''' this works in 32-bit and 64-bit processes.
    ''' </summary>
    Private Sub HandleToDoubleArray(ByVal handle As IntPtr, ByVal numberOfElements As Integer, ByRef doubleArray As Double())
        ' This holds a single element, the address read from the slot that handle points to.
        Dim realArrayPointerBuffer(0) As IntPtr
        ' convert the array Pointer to an array of length one containing
        ' Pointer to real array data 
        Marshal.Copy(handle, realArrayPointerBuffer, 0, 1)
        ' take the real array data pointer out of the buffer
        Dim realArrayPtr As IntPtr = realArrayPointerBuffer(0)
        ' Use copy to move data to doubleArray from unmanaged memory.
        ReDim doubleArray(numberOfElements - 1)
        ' With zero elements, ReDim creates an empty array and nothing is copied.
        Marshal.Copy(realArrayPtr, doubleArray, 0, doubleArray.Length)
    End Sub

#End Region

#Region "Functions AutoFit"
    ''' <summary>
    ''' Autofits the visible columns.
    ''' </summary>
    Public Sub AutoFitColumns()
        ' The range covers only the first visible row, from the first visible column up to the
        ' Columns collection's length.
        _myWorkSheet.Range(_myWorkSheet.FirstVisibleRow, _myWorkSheet.FirstVisibleColumn, _
        _myWorkSheet.FirstVisibleRow, _myWorkSheet.Columns.Length).AutofitColumns()
    End Sub

    ''' <summary>
    ''' Autofits the specified columns.
    ''' </summary>
    ''' <param name="firstColumn">The first column to autofit.</param>
    ''' <param name="lastColumn">The last column to autofit.</param>
    Public Sub AutoFitColumns(ByVal firstColumn As Integer, ByVal lastColumn As Integer)
        ' The column bounds are passed straight to the range, so they follow the worksheet's
        ' one-based column numbering.
        _myWorkSheet.Range(_myWorkSheet.FirstVisibleRow, firstColumn, _
                            _myWorkSheet.FirstVisibleRow, lastColumn).AutofitColumns()
    End Sub

    ''' <summary>
    ''' Autofits a specific column.
    ''' </summary>
    ''' <param name="column">The column number to autofit.</param>
    Public Sub AutoFitColumn(ByVal column As Integer)
        _myWorkSheet.AutofitColumn(column)
    End Sub

#End Region

End Class
End Namespace
