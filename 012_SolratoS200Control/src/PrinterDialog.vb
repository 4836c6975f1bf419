' A modal print-options dialog. DoModal refuses to open when no printer is installed. Otherwise it
' fills the printer list and content checkboxes from the caller's configuration, shows the form,
' and on OK writes the user's choices back into that configuration and returns the chosen printer
' name. The OK button runs Verify, which reads and updates the same configuration through
' _configuration and keeps the form open until the selection is acceptable. A two-second status
' timer runs while the dialog is shown.
Option Strict On

Imports Solrato.S200.SharedModules
Imports System.Windows.Forms
Imports System.Drawing.Printing

Partial Class PrinterDialog

    ''' <summary>
    ''' Set by DoModal before the form is shown, so Verify can read numberOfAvailableCycles and
    ''' store the parsed cycle list in selectedRange.
    ''' </summary>
    Private _configuration As PrinterDialogConfiguration

    ''' <summary>
    ''' Win32 spooler entry points for getting and releasing a printer handle by name; OpenPrinter
    ''' returns the handle through the ByRef argument.
    ''' </summary>
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByVal pDefault As Integer) As Integer
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer

#Region "Constructor"
    ''' <summary>
    ''' Private, so instances only come from DoModal, which performs the setup steps the form relies
    ''' on.
    ''' </summary>
    Private Sub New()
        Me.InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Returns Cancel without showing the form when no printers exist, leaving printerName and
    ''' configuration untouched; printerName is written only when the user confirms with OK.
    ''' </summary>
    Friend Shared Function DoModal(ByVal parent As Form, ByRef printerName As String, ByRef configuration As PrinterDialogConfiguration) As System.Windows.Forms.DialogResult
        If PrinterSettings.InstalledPrinters.Count = 0 Then
            ' No printer
            MyMessageBox.Show(MessageResourceId.NoPrintersInstalled, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return DialogResult.Cancel
        End If


        Dim dialog As New PrinterDialog()
        ' Must be assigned before ShowDialog, because the OK handler's Verify reads it.
        dialog._configuration = configuration
        dialog.InitializePrinters()
        dialog.InitializePrintOutContent(configuration)
        dialog.StartPosition = FormStartPosition.CenterParent
        ' Blocks until the form closes; the OK handler closes it by setting DialogResult only
        ' after Verify succeeds.
        dialog.ShowDialog(parent)
        '
        ' Stop the sources for events
        '
        dialog._printerStatusTimer.Enabled = False

        If (dialog.DialogResult = DialogResult.OK) Then

            ' update the print configuration and selected printer name
            printerName = dialog._printerComboBox.Text

            With configuration
                ' A content flag is reported only if its box is both enabled and checked. A box
                ' left checked while disabled, because that content was absent, still yields
                ' False.
                .containsProperties = dialog._filePropertiesCheckBox.Enabled AndAlso dialog._filePropertiesCheckBox.Checked
                .containsAuditTrail = dialog._auditTrailCheckBox.Enabled AndAlso dialog._auditTrailCheckBox.Checked
                .containsMDLMethod = dialog._mdlCheckBox.Enabled AndAlso dialog._mdlCheckBox.Checked
                .containsMethod = dialog._methodCheckBox.Enabled AndAlso dialog._methodCheckBox.Checked
                .containsWizardTemplate = dialog._templateCheckBox.Enabled AndAlso dialog._templateCheckBox.Checked
                .containsWizardResults = dialog._wizardResultsCheckBox.Enabled AndAlso dialog._wizardResultsCheckBox.Checked
                ' If none of the four buttons is checked, selection keeps the value it came in
                ' with.
                If dialog._noneRadioButton.Checked Then
                    .containsSensorgram.selection = SensorgramSelection.None
                ElseIf dialog._allCyclesRadioButton.Checked Then
                    .containsSensorgram.selection = SensorgramSelection.All
                ElseIf dialog._currentSensorgramRadioButton.Checked Then
                    .containsSensorgram.selection = SensorgramSelection.Current
                ElseIf dialog._rangeRadioButton.Checked Then
                    .containsSensorgram.selection = SensorgramSelection.Range
                End If
                ' Taken from Checked alone, so the flag survives even when choosing None disabled
                ' the box.
                .containsSensorgram.includeEventLog = dialog._eventLogCheckBox.Checked
            End With
            '
            ' It will remember selected options until the client is exited
            '
        End If


        ' Read before Dispose, since the form must not be used afterwards.
        Dim result As System.Windows.Forms.DialogResult = dialog.DialogResult
        dialog.Dispose()
        Return result
    End Function

    Private Sub InitializePrinters()
        ' A newly constructed PrinterSettings refers to the system default printer, so that
        ' printer is preselected when one exists; otherwise the first installed printer is chosen.
        Dim dialog As New PrinterSettings
        For Each instPrinter As String In PrinterSettings.InstalledPrinters
            Me._printerComboBox.Items.Add(instPrinter)
        Next
        If dialog.IsDefaultPrinter Then
            Me._printerComboBox.Text = dialog.PrinterName
        ElseIf PrinterSettings.InstalledPrinters.Count > 0 Then
            Me._printerComboBox.SelectedIndex = 0
        Else
            Me._printerComboBox.SelectedIndex = -1
        End If

        '
        ' A timer for printer status check
        '
        _printerStatusTimer.Interval = 2000
        ' Ticks every 2000 ms until DoModal disables the timer after the dialog closes.
        _printerStatusTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Each content checkbox is enabled only when the configuration reports that content as
    ''' present. The properties, audit trail and wizard results boxes start checked when available;
    ''' the method and template boxes keep their designer Checked state.
    ''' </summary>
    Private Sub InitializePrintOutContent(ByVal configuration As PrinterDialogConfiguration)
        With configuration
            _filePropertiesCheckBox.Enabled = .containsProperties
            _filePropertiesCheckBox.Checked = .containsProperties

            ' Hidden entirely unless the GxP package is installed, and pre-checked only when the
            ' content exists and the package is installed.
            _auditTrailCheckBox.Visible = InstalledAddonPackages.GxpPackagedInstalled
            _auditTrailCheckBox.Enabled = .containsAuditTrail
            _auditTrailCheckBox.Checked = .containsAuditTrail AndAlso InstalledAddonPackages.GxpPackagedInstalled

            ' A selection outside these four values leaves the radio buttons in their designer
            ' state.
            Select Case .containsSensorgram.selection

                Case SensorgramSelection.None
                    _noneRadioButton.Checked = True
                Case SensorgramSelection.Range
                    _rangeRadioButton.Checked = True
                Case SensorgramSelection.Current
                    _currentSensorgramRadioButton.Checked = True
                Case SensorgramSelection.All
                    _allCyclesRadioButton.Checked = True
            End Select
            _eventLogCheckBox.Checked = .containsSensorgram.includeEventLog

            _methodCheckBox.Visible = .containsMethod
            _methodCheckBox.Enabled = .containsMethod
            ' The method box takes the template box's position, and the template box is hidden
            ' whenever the method box is shown, so the two share one slot on the form.
            _methodCheckBox.Location = _templateCheckBox.Location

            _templateCheckBox.Enabled = .containsWizardTemplate
            _templateCheckBox.Visible = Not _methodCheckBox.Visible

            _wizardResultsCheckBox.Enabled = .containsWizardResults
            _wizardResultsCheckBox.Checked = .containsWizardResults

            ' The MDL method is only offered in Internal service mode level
            _mdlCheckBox.Visible = (StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal)
            ' Always starts unchecked, so the MDL method has to be opted into on every printout.
            _mdlCheckBox.Checked = False
            _mdlCheckBox.Enabled = .containsMDLMethod AndAlso (StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal)
        End With
    End Sub
#Region "Constant values for Printer status monitoring"
    ' Constant values for printer status monitoring
    Private Const PRINTER_STATUS_BUSY As Integer = &H200
    Private Const PRINTER_STATUS_DOOR_OPEN As Integer = &H400000
    Private Const PRINTER_STATUS_ERROR As Integer = &H2
    Private Const PRINTER_STATUS_INITIALIZING As Integer = &H8000
    Private Const PRINTER_STATUS_IO_ACTIVE As Integer = &H100
    Private Const PRINTER_STATUS_MANUAL_FEED As Integer = &H20
    Private Const PRINTER_STATUS_NO_TONER As Integer = &H40000
    Private Const PRINTER_STATUS_NOT_AVAILABLE As Integer = &H1000
    Private Const PRINTER_STATUS_OFFLINE As Integer = &H80
    Private Const PRINTER_STATUS_OUT_OF_MEMORY As Integer = &H200000
    Private Const PRINTER_STATUS_OUTPUT_BIN_FULL As Integer = &H800
    Private Const PRINTER_STATUS_PAGE_PUNT As Integer = &H80000
    Private Const PRINTER_STATUS_PAPER_JAM As Integer = &H8
    Private Const PRINTER_STATUS_PAPER_OUT As Integer = &H10
    Private Const PRINTER_STATUS_PAPER_PROBLEM As Integer = &H40
    Private Const PRINTER_STATUS_PAUSED As Integer = &H1
    Private Const PRINTER_STATUS_PENDING_DELETION As Integer = &H4
    Private Const PRINTER_STATUS_PRINTING As Integer = &H400
    Private Const PRINTER_STATUS_PROCESSING As Integer = &H4000
    Private Const PRINTER_STATUS_TONER_LOW As Integer = &H20000
    Private Const PRINTER_STATUS_USER_INTERVENTION As Integer = &H100000
    Private Const PRINTER_STATUS_WAITING As Integer = &H2000
    Private Const PRINTER_STATUS_WARMING_UP As Integer = &H10000

#End Region

    ''' <summary>
    ''' Any exception is shown through ExceptionDialogBox instead of escaping the timer event.
    ''' </summary>
    Private Sub _printerStatusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printerStatusTimer.Tick
        Try
            If Me.Visible Then
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' On failure DialogResult stays unset, so the form stays open for correction.
            If Not Me.Verify Then
                Exit Try
            End If

            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when at least one item would be printed. When Range is selected, it parses
    ''' the range text and, on success, replaces selectedRange with the valid cycle numbers in
    ''' ascending order.
    ''' </summary>
    Private Function Verify() As Boolean
        ' Verify that at least one content item is selected
        Dim selectedContentCount As Integer = 0

        ' Also if cycle ranges is selected, verify that a valid range is used
        Dim validCycles As New SortedList ' Use a SortedList to guarantee that the print jobs
        ' will be in numerical order
        If _rangeRadioButton.Checked Then
            ' Verify the range specifications
            Dim cycleRange As String = _cyclesRangeTextBox.Text
            ' Example with 8 available cycles and "3-5, 2, 9-7": 3-5 adds 3, 4, 5; 2 adds 2; 9-7
            ' is reordered to 7..9 and clamped to 7..8. The sorted result is 2, 3, 4, 5, 7, 8.
            Dim specifications() As String = cycleRange.Split(",".ToCharArray)
            For Each specification As String In specifications
                Dim low As String = Nothing
                Dim high As String = Nothing
                ' Two or more dashes, as in "1-2-3", set low to an empty string; its conversion
                ' throws, so the entry is reported as invalid. A leading dash such as "-3" splits
                ' into an empty low and fails the same way.
                Dim list() As String = specification.Trim.Split("-".ToCharArray)
                If list.Length = 1 Then
                    low = list(0)
                ElseIf list.Length = 2 Then
                    ' Low-high, high-low
                    low = list(0).Trim
                    high = list(1).Trim
                Else
                    low = String.Empty
                End If
                Try
                    If high IsNot Nothing Then
                        ' Interval range
                        Dim expandedHigh As Integer = System.Math.Max(CType(low, Integer), CType(high, Integer))
                        Dim expandedLow As Integer = System.Math.Min(CType(low, Integer), CType(high, Integer))
                        ' Make sure the upper range is within limits
                        expandedHigh = System.Math.Min(_configuration.containsSensorgram.numberOfAvailableCycles, expandedHigh)
                        ' Make sure the lower range is above 0
                        expandedLow = System.Math.Max(1, expandedLow)
                        For cycle As Integer = expandedLow To expandedHigh
                            If Not validCycles.Contains(cycle) Then
                                ' Integer keys make the SortedList order cycles numerically; the
                                ' values are the strings later copied into selectedRange.
                                validCycles.Add(cycle, cycle.ToString)
                            End If
                        Next
                    Else
                        ' Single cycle
                        If CType(low, Integer) >= 1 AndAlso CType(low, Integer) <= _configuration.containsSensorgram.numberOfAvailableCycles AndAlso Not validCycles.Contains(CType(low, Integer)) Then
                            ' Stores the text as typed, so "07" is kept as "07", whereas expanded
                            ' ranges store cycle.ToString, such as "7".
                            validCycles.Add(CType(low, Integer), low)
                        End If
                    End If
                Catch
                    ' Selects the offending text so the user can retype it; returning False keeps
                    ' the dialog open.
                    _cyclesRangeTextBox.Focus()
                    _cyclesRangeTextBox.SelectAll()
                    MyMessageBox.Show(OneParameterMessageResourceId.InvalidPrintCyclesRange, specification.Trim, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End Try
            Next

            If validCycles.Count = 0 Then
                ' The user may accept an empty result by answering Yes. Range then contributes
                ' zero to the count below, so NoPrintoutContent is still shown unless other
                ' content is selected.
                If MyMessageBox.Show(MessageResourceId.PrintRangeDidNotReturnAnySensorgrams, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
                    Return False
                End If
            End If

            ' Written only when the range option is checked; a new collection replaces any earlier
            ' list.
            _configuration.containsSensorgram.selectedRange = New Specialized.StringCollection
            For Each value As String In validCycles.Values
                _configuration.containsSensorgram.selectedRange.Add(value)
            Next

        End If

        ' Verify the file content selection
        If Me._filePropertiesCheckBox.Checked Then
            ' These checks use Checked alone, without the Enabled test that DoModal applies when
            ' writing the configuration back.
            selectedContentCount += 1
        End If

        If Me._auditTrailCheckBox.Checked Then
            selectedContentCount += 1
        End If

        If Me._methodCheckBox.Checked Then
            selectedContentCount += 1
        End If

        If Me._templateCheckBox.Checked Then
            selectedContentCount += 1
        End If
        If Me._wizardResultsCheckBox.Checked Then
            selectedContentCount += 1
        End If

        If Me._mdlCheckBox.Checked Then
            selectedContentCount += 1
        End If

        ' Verify the sesorgram content selection
        If Me._noneRadioButton.Checked Then selectedContentCount += 0
        If Me._currentSensorgramRadioButton.Checked Then selectedContentCount += 1
        If Me._allCyclesRadioButton.Checked Then selectedContentCount += 1
        ' Each valid cycle adds one, so "3-5" contributes 3; only whether the total is zero
        ' matters.
        If Me._rangeRadioButton.Checked Then selectedContentCount += validCycles.Count

        If selectedContentCount = 0 Then
            MyMessageBox.Show(MessageResourceId.NoPrintoutContent, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function


    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.Print)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub SensorgramRadioButtons_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rangeRadioButton.CheckedChanged, _noneRadioButton.CheckedChanged, _currentSensorgramRadioButton.CheckedChanged, _allCyclesRadioButton.CheckedChanged
        Try
            ' Runs for both the unchecked and the newly checked button. The event log option is
            ' offered only when some sensorgram is printed, and the range text is editable only
            ' while Range is selected.
            _eventLogCheckBox.Enabled = Not _noneRadioButton.Checked
            _cyclesRangeTextBox.Enabled = _rangeRadioButton.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
