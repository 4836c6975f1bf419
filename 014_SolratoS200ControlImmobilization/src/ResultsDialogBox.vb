' Builds and shows the immobilization results summary: results for flow cells 1 to 4 are loaded,
' copied into a string table with two header rows, measured to work out tab stops, and written
' line by line into a rich text box in bold, bold-underline and normal fonts. InitializeDialog
' must run after construction and before the box is read. DoModal shows the filled dialog, while
' GetResultsFormattedAsRTFText only takes its RTF. The button handlers then swap the table for the
' raw ligand-level log, open help, or print a report section.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms.ReportControl
Imports System.Text


Partial Friend Class ResultsDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    ' Constants to indicate each column position for the text box
    Private Const _FLOWCELL_COLUMN As Integer = 0
    Private Const _PROCEDURE_COLUMN As Integer = 1
    Private Const _METHOD_COLUMN As Integer = 2
    Private Const _LIGAND_COLUMN As Integer = 3
    Private Const _LIGAND_MOLECULAR_WEIGHT_COLUMN As Int32 = 4
    Private Const _BOUND_COLUMN As Integer = 5
    Private Const _FINAL_COLUMN As Integer = 6
    Private Const _TARGETREACHED_COLUMN As Integer = 7
    ''' <summary>
    ''' _MAX_COLUMNS is the highest column index, not a count: arrays are dimensioned to it and
    ''' loops run 0 To it, giving eight columns, 0 through 7.
    ''' </summary>
    Private Const _MAX_COLUMNS As Integer = 7


    ''' <summary>
    ''' The DoModal method is used to instantiate a new instance of
    ''' the ResultsDialogBox object and then to show it as a modal dialog.
    ''' </summary>
    ''' <param name="parent">The parent window.</param>
    Public Shared Sub DoModal(ByVal parent As System.Windows.Forms.Form)
        ' The dialog is filled before ShowDialog, so the user sees the finished table; ShowDialog
        ' blocks until the dialog closes.
        Dim dlg As ResultsDialogBox = New ResultsDialogBox
        dlg.InitializeDialog()
        dlg.ShowDialog(parent)
    End Sub

    ''' <summary>
    ''' Gets the results formatted as RTF text.
    ''' </summary>
    Public Shared Function GetResultsFormattedAsRTFText() As String
        ' The dialog is built and filled but never shown; only the RTF of its text box is kept, so
        ' callers get the same layout the modal dialog displays.
        Dim dlg As ResultsDialogBox = New ResultsDialogBox
        dlg.InitializeDialog()
        Dim formattedText As String = dlg._resultsRichTextBox.Rtf
        dlg.Close()
        Return formattedText
    End Function

    ''' <summary>
    ''' The constructor for the dialog.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

   
    ''' <summary>
    ''' The InitializeDialog method performs the initialization of the
    ''' control data for the dialog object, loads the Rich Text Control with
    ''' the results information.
    ''' </summary>
    Private Sub InitializeDialog()

        Try

            Icon = ControlSoftware.MainForm.Icon

            Dim resultFile As Data.ControlDataManagement.DataManager = ControlSoftware.GetResultFile()
            ' The view-log button is made visible only when a result file exists, holds an
            ' AimForLigandLevelLog stream, and the service mode level is 4 or higher; otherwise
            ' its visibility is left untouched here.
            If Not resultFile Is Nothing Then
                If resultFile.GetDataReader().AppDataStreams.ContainsKey("AimForLigandLevelLog") Then
                    If ControlSoftware.ServiceModeLevel >= 4 Then
                        _viewLogButton.Visible = True
                    End If
                End If
            End If


            ' Load the arraylist with results
            Dim resultsArrayList As New ArrayList
            Dim result As FlowcellResults
            Dim iFlowCell As Integer
            ' Flow cells 1 to 4 are tried in order, and a flow cell without results yields Nothing
            ' and is skipped, so the list holds 0 to 4 entries in flow cell order.
            For iFlowCell = 1 To 4
                result = FlowcellResults.TryLoadFlowcellResults(iFlowCell)
                If Not result Is Nothing Then
                    resultsArrayList.Add(result)
                End If
            Next

            ' Begin to extract information from the arraylist and place
            ' it into a 2-d array.
            Dim rowIndex As Integer
            Dim columnIndex As Integer

            Dim methodName As String

            Dim hasAimForTarget As Boolean
            Dim targetStr As String
            Dim columnCount As Integer
            Dim table(,) As String

            hasAimForTarget = False

            table = Nothing
            ' Rows 0 and 1 are header rows and data starts at row 2. With three results, table(4,
            ' 7) gives rows 0..4 and columns 0..7. Cells that are never set stay Nothing.
            ReDim table(resultsArrayList.Count + 1, _MAX_COLUMNS)

            ' Fillup header line for table
            rowIndex = 0
            table(rowIndex + 1, _FLOWCELL_COLUMN) = "Flow cell"
            table(rowIndex + 1, _PROCEDURE_COLUMN) = "Procedure"
            table(rowIndex + 1, _METHOD_COLUMN) = "Method"
            table(rowIndex + 1, _LIGAND_COLUMN) = "Ligand"
            table(rowIndex + 1, _LIGAND_MOLECULAR_WEIGHT_COLUMN) = "Ligand MW (Da)"
            ' Row 0 holds only the Response caption above the Bound and Final columns, which forms
            ' a two-line header.
            table(rowIndex, _BOUND_COLUMN) = "Response"
            table(rowIndex + 1, _BOUND_COLUMN) = "Bound (RU)"
            table(rowIndex, _FINAL_COLUMN) = "Response"
            table(rowIndex + 1, _FINAL_COLUMN) = "Final (RU)"
            table(rowIndex + 1, _TARGETREACHED_COLUMN) = "Target Reached"

            rowIndex = 2
            For Each result In resultsArrayList

                table(rowIndex, _FLOWCELL_COLUMN) = result.Flowcell.ToString

                Select Case result.Procedure
                    Case ImmobilizationProcedure.Blank
                        table(rowIndex, _PROCEDURE_COLUMN) = _
                                    "Blank"
                    Case ImmobilizationProcedure.TargetLevel
                        table(rowIndex, _PROCEDURE_COLUMN) = _
                                    "Target level" 'NOTRANS
                        ' A single Target level row is enough to keep the Target Reached column
                        ' for the whole table.
                        hasAimForTarget = True
                    Case ImmobilizationProcedure.TimeAndFlow
                        table(rowIndex, _PROCEDURE_COLUMN) = _
                                    "Time and flow" 'NOTRANS
                End Select

                methodName = result.MethodName
                If result.MethodIsCustom Then
                    methodName = methodName & " (" & "Custom" & ")" 'NOTRANS
                End If
                table(rowIndex, _METHOD_COLUMN) = methodName

                table(rowIndex, _LIGAND_COLUMN) = result.LigandSolution
                If result.LigandMolecularWeightIsAvailable Then
                    table(rowIndex, _LIGAND_MOLECULAR_WEIGHT_COLUMN) = result.LigandMolecularWeight.ToString()
                End If

                If result.IsBoundResponseAvailable Then
                    table(rowIndex, _BOUND_COLUMN) = _
                                Data.ControlDataManagement.NumberFormatter.FormatDecimals(result.BoundResponse, 1, Nothing)
                End If

                If result.IsFinalResponseAvailable Then
                    table(rowIndex, _FINAL_COLUMN) = _
                                Data.ControlDataManagement.NumberFormatter.FormatDecimals(result.FinalResponse, 1, Nothing)
                End If

                ' Target Reached defaults to N/A. A preconcentration verdict replaces it, and any
                ' of the four ready reasons below replaces that again, so the ready reason wins
                ' when both are set.
                targetStr = "N/A" 'NOTRANS

                If result.PreConcResult = PreConcResults.TooFast Then
                    targetStr = _
                                "No - Preconcentration binding is too fast" 'NOTRANS
                ElseIf result.PreConcResult = PreConcResults.TooSlow Then
                    targetStr = _
                                "No - Preconcentration binding is too slow" 'NOTRANS
                End If

                Select Case result.AimForReadyReason
                    Case AimForReadyReasons.MaxNoPulses
                        targetStr = "No - Max no. pulses reached" 'NOTRANS
                    Case AimForReadyReasons.OutOfLigand
                        targetStr = "No - Out of ligand" 'NOTRANS
                    Case AimForReadyReasons.ResponseDecrease
                        targetStr = "No - Response level decrease" 'NOTRANS
                    Case AimForReadyReasons.TargetLevelReached
                        targetStr = "Yes" 'NOTRANS
                End Select

                table(rowIndex, _TARGETREACHED_COLUMN) = targetStr

                rowIndex += 1
            Next

            ' Base the number of collumns displayed in the results rich text 
            ' box on whether or not the table has
            ' an aim for ligand level procedure.
            columnCount = _MAX_COLUMNS
            ' The loops run 0 To columnCount, so lowering it from 7 to 6 drops only the last
            ' column, Target Reached, when no row used the Target level procedure.
            If Not hasAimForTarget Then
                columnCount -= 1
            End If

            ' Instantiate the bold and bold underline fonts to be used for the 
            ' results dialog..
            Dim fontBold As Font = New Font(_resultsRichTextBox.Font, FontStyle.Bold)
            Dim fontBoldUnderline As Font = New Font(_resultsRichTextBox.Font, FontStyle.Bold Or FontStyle.Underline)

            ' Calculate the tab stops required for layout
            Dim g As Graphics = _resultsRichTextBox.CreateGraphics()
            ' The width of one bold X is used as the gap before the first column and between
            ' columns.
            Dim dWidth As Single = g.MeasureString("X", fontBold).Width ' use an average nonblank character as blank width NOTRANS

            Dim columnWidth() As Single
            Dim columnTabLocation() As Integer

            ReDim columnWidth(columnCount)
            ReDim columnTabLocation(columnCount)
            Dim dTotalWidth As Single = dWidth
            For columnIndex = 0 To columnCount

                Dim dMaxWidth As Single = 0
                Dim dColumnWidth As Single

                ' compute width of header using bold font
                For rowIndex = 0 To 1
                    ' Header rows are measured in bold because they are drawn in bold; data rows
                    ' below use the box's normal font.
                    dColumnWidth = g.MeasureString(table(rowIndex, columnIndex), fontBold).Width
                    dMaxWidth = System.Math.Max(dMaxWidth, dColumnWidth)
                Next rowIndex

                ' compute width of content using standard font
                For rowIndex = 2 To table.GetUpperBound(0)
                    dColumnWidth = g.MeasureString(table(rowIndex, columnIndex), _resultsRichTextBox.Font).Width
                    dMaxWidth = System.Math.Max(dMaxWidth, dColumnWidth)
                Next rowIndex

                columnWidth(columnIndex) = dMaxWidth
                ' Each tab stop is the running total of gaps and widest cells so far. With a gap
                ' of 8 and column 0 at most 50 wide, stop 0 is at 8 and stop 1 at 8 + 50 + 8 = 66.
                columnTabLocation(columnIndex) = CInt(dTotalWidth)
                dTotalWidth = dTotalWidth + dMaxWidth + dWidth

            Next columnIndex

            ' Result information
            Dim sb As StringBuilder = New StringBuilder()
            With _resultsRichTextBox
                .ReadOnly = False
                .Clear()

                .SelectionFont = fontBold

                sb.Append("Chip: ") 'NOTRANS
                If resultsArrayList.Count > 0 Then
                    ' The chip name and detection mode are read from the first loaded flow cell
                    ' only; with no results, #NA is written instead.
                    result = CType(resultsArrayList(0), FlowcellResults)
                    sb.Append(result.ChipName)
                Else
                    sb.Append("#NA") 'NOTRANS
                End If
                sb.Append(ControlChars.CrLf)

                sb.Append("Flow cells per cycle: ") 'NOTRANS
                If resultsArrayList.Count > 0 Then
                    result = CType(resultsArrayList(0), FlowcellResults)
                    ' Detection lists the flow cells read together. A single cell maps to
                    ' [SINGLE], the pair 1,2 or 3,4 to DUAL, and all four to MULTI. Any other
                    ' value leaves the line with only its caption.
                    Select Case result.Detection
                        Case "1", "2", "3", "4" 'NOTRANS
                            sb.Append([SINGLE].ToString())
                        Case "1,2", "3,4" 'NOTRANS
                            sb.Append(DUAL.ToString())
                        Case "1,2,3,4" 'NOTRANS
                            sb.Append(MULTI.ToString())
                    End Select
                Else
                    sb.Append("#NA") 'NOTRANS
                End If
                sb.Append(ControlChars.CrLf)

                sb.Append(ControlChars.CrLf)

                ' Text is inserted through SelectedText, so each run picks up the SelectionFont
                ' set just before it.
                .SelectedText = sb.ToString()

                .SelectionFont = fontBold

                For rowIndex = 0 To 1
                    ' Tab stops are set before each line is inserted, so the new paragraph uses
                    ' the computed column positions. Every cell is preceded by a tab, so column 0
                    ' lands on the first stop rather than at the left edge.
                    .SelectionTabs = columnTabLocation

                    sb = New StringBuilder
                    For columnIndex = 0 To columnCount
                        sb.Append(ControlChars.Tab)
                        sb.Append(table(rowIndex, columnIndex))
                    Next columnIndex
                    sb.Append(ControlChars.CrLf)

                    .SelectedText = sb.ToString()
                    ' The font switches after the first header row, so row 1 (the column titles)
                    ' is drawn bold and underlined.
                    .SelectionFont = fontBoldUnderline
                Next rowIndex

                ' Data rows go back to the box's own font after the bold headers.
                .SelectionFont = _resultsRichTextBox.Font

                For rowIndex = 2 To table.GetUpperBound(0)
                    .SelectionTabs = columnTabLocation

                    sb = New StringBuilder
                    For columnIndex = 0 To columnCount
                        sb.Append(ControlChars.Tab)
                        sb.Append(table(rowIndex, columnIndex))
                    Next columnIndex
                    sb.Append(ControlChars.CrLf)

                    .SelectedText = sb.ToString()
                Next rowIndex


            End With

            ' The box is writable only while it is being rebuilt.
            _resultsRichTextBox.ReadOnly = True

            _closeButton.Focus()

        Catch ex As Exception
            ' Any failure is reported, and the dialog still opens with whatever had been written
            ' up to that point.
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _viewLogButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _viewLogButton.Click
        Try
            With _resultsRichTextBox
                .ReadOnly = False
                .Clear()
                ' The log stream replaces the formatted table as plain text. The same stream key
                ' decides whether this button is shown in InitializeDialog.
                .Text = CType(ControlSoftware.GetResultFile.GetDataReader.AppDataStreams("AimForLigandLevelLog"), Data.DataManagementBase.AppDataStreamItemBase).StreamData
                .ReadOnly = True
            End With

            ' Disabling the button prevents the log from being loaded twice; nothing in this
            ' dialog restores the table afterwards.
            _viewLogButton.Enabled = False
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try

            ' Opens the Results help topic with this dialog as owner.
            MyShowHelpTopic(Me, HelpTopics.Results)


        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _printButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _printButton.Click
        Try
            Dim reportConfig As New ReportConfiguration()
            ' Printing builds a single report section from the wizard service's state rather than
            ' from the text shown in this dialog.
            reportConfig.AddReportSection("ImmobilizationWizardResults", "Immobilization result", WizardService_gb.Wizard, True) 'NOTRANS
            ControlSoftware.PrintReport(reportConfig, WizardService_gb, True, True)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
