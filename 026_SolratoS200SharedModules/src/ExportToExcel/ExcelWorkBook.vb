' Wraps a Syncfusion IWorkbook so callers can add named sheets and save the result as an XLS file.
' The constructor starts from ExcelUtils.CreateWorkbook(1), and the first CreateWorkSheet call
' removes the sheet at index 0 after adding its own. Save keeps the workbook in a shared list
' until Syncfusion raises OnFileSaved or the save fails, and Close releases the workbook.
Imports System.Collections.Generic
Imports Syncfusion.XlsIO

Namespace ExportToExcel

    ''' <summary>
    '''   To be able to export data to Excel.
    '''   Uses the Syncfusion spreadsheet library to build the spreadsheet.
    ''' </summary>
    Public Class ExcelWorkBook
        Private _myWorkBook As IWorkbook
        Private _removeFirstWorkbookOnNewSheet As Boolean = False
        Private _myWorkSheets As ExcelWorkSheetCollection


        Public Sub New()
            _myWorkBook = ExcelUtils.CreateWorkbook(1)
            _removeFirstWorkbookOnNewSheet = True
            _myWorkSheets = New ExcelWorkSheetCollection
        End Sub

        Public Function CreateWorkSheet(name As String) As ExcelWorkSheet
            Dim workSheet As IWorksheet = _myWorkBook.Worksheets.Create(name)
            Dim myworkSheet As ExcelWorkSheet = New ExcelWorkSheet(workSheet)
            _myWorkSheets.Add(name, myworkSheet)

            ' Removal happens only on the first call and only after the new sheet exists, so the
            ' sheet at index 0 goes only once another has been added.
            If (_removeFirstWorkbookOnNewSheet) Then
                _myWorkBook.Worksheets.Remove(0)
                _removeFirstWorkbookOnNewSheet = False
            End If

            Return myworkSheet
        End Function


        ''' <summary>
        ''' Shared by all instances: holds each workbook with a pending save until
        ''' OnFileSavedHandler or the failure path removes it.
        ''' </summary>
        Private Shared _keepAliveDuringSaveList As New List(Of IWorkbook)

        Public Sub Save(fileName As String)
            _keepAliveDuringSaveList.Add(_myWorkBook)
            AddHandler _myWorkBook.OnFileSaved, AddressOf OnFileSavedHandler
            Try
                _myWorkBook.SaveAs(fileName, ExcelSaveType.SaveAsXLS)
            Catch
                RemoveHandler _myWorkBook.OnFileSaved, AddressOf OnFileSavedHandler
                _keepAliveDuringSaveList.Remove(_myWorkBook)
                Throw
            End Try
        End Sub

        Private Sub OnFileSavedHandler(sender As Object, e As EventArgs)
            RemoveHandler _myWorkBook.OnFileSaved, AddressOf OnFileSavedHandler
            _keepAliveDuringSaveList.Remove(_myWorkBook)
        End Sub

        Public ReadOnly Property WorkSheets() As ExcelWorkSheetCollection
            Get
                Return _myWorkSheets
            End Get
        End Property

        Public ReadOnly Property SyncfusionWorkbook As IWorkbook
            Get
                Return _myWorkBook
            End Get
        End Property

        ''' <summary>
        ''' Errors from the Syncfusion Close are swallowed and the field is set to Nothing, so a
        ''' second Close does nothing and SyncfusionWorkbook then returns Nothing.
        ''' </summary>
        Public Sub Close()
            If _myWorkBook IsNot Nothing Then
                Try
                    _myWorkBook.Close()
                Catch
                End Try

                _myWorkBook = Nothing
            End If
        End Sub
    End Class
End Namespace
