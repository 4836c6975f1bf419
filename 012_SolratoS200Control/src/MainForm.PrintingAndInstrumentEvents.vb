' Wires the main form's report printing and reacts to events from the instrument manager. The two
' Print overloads store a wizard service or a section-data delegate, plus an optional result file,
' on _reportManager. They then call PrintUsingCurrentReportManagerSettings, which picks a printer
' and starts printing. While printing, the report manager raises PrepareReportSection for each
' section, and that handler fills header variables and section data from the stored values;
' Finally blocks clear those values afterwards. During a run, RunStart keeps the run's DataManager
' in _runDataManager, NewWindow creates or reuses sensorgram MDI children, and RunReady restores
' the method and detaches the forms. Most handlers catch exceptions and show them in a dialog
' instead of letting them propagate.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports log4net
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms.RackTray
Imports Solrato.Framework
Imports Solrato.S200.Languages
Imports Solrato.ExceptionManagement

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Event handlers"
    ''' <summary>
    ''' Flips the auto-save setting for report point files, then refreshes the UI so it reflects the
    ''' new value.
    ''' </summary>
    Private Sub _autoExportReportPointTableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _autoExportReportPointTableToolStripMenuItem.Click
        Try
            S200Settings.InternalAutoSaveReportPointFiles = Not S200Settings.InternalAutoSaveReportPointFiles
            UpdateUserInterface()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _serviceRemindersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _serviceRemindersToolStripMenuItem.Click
        Try
            ScheduleRemindersDialogBox.DoModal(Me)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per report section before it is rendered. It reads the CurrentResultFile and
    ''' CurrentWizardService values that the Print overloads set on _reportManager. Each header
    ''' variable is set only when the section's template declares it (the Contains checks), so
    ''' templates without a given variable are left untouched.
    ''' </summary>
    Private Sub _reportManager_PrepareReportSection(ByVal sender As System.Object, ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs) Handles _reportManager.PrepareReportSection
        Try
            Dim r As DataManager = _reportManager.CurrentResultFile
            ' The live instrument id is written only when it is greater than 0. If a result file
            ' is attached, the later assignment overwrites it with the id stored in the file's
            ' environment variables, so the file's recorded instrument takes precedence over the
            ' connected one.
            If _instrumentManager.InstrumentConfiguration.InstrumentId > 0 AndAlso e.Variables.Contains("PageHeader.InstrumentId") Then
                e.Variables.SetVariable("PageHeader.InstrumentId", _instrumentManager.InstrumentConfiguration.InstrumentId.ToString())
            End If
            ' The result file wins. The wizard service's file name is used only when no result
            ' file is attached.
            If r IsNot Nothing Then
                If e.Variables.Contains("PageHeader.FileName") Then
                    e.Variables.SetVariable("PageHeader.FileName", r.FileName)
                End If
                If e.Variables.Contains("PageHeader.FileIsDirty") Then
                    ' IsDirty is rendered with Boolean.ToString, giving "True" or "False".
                    e.Variables.SetVariable("PageHeader.FileIsDirty", r.IsDirty.ToString())
                End If
                If e.Variables.Contains("PageHeader.InstrumentId") Then
                    e.Variables.SetVariable("PageHeader.InstrumentId", r.EnvironmentVariables(Solrato.Data.DataManagementBase.EnvironmentVariableKeys.InstrumentId).Value)
                End If
            ElseIf _reportManager.CurrentWizardService IsNot Nothing Then
                If e.Variables.Contains("PageHeader.FileName") Then
                    e.Variables.SetVariable("PageHeader.FileName", _reportManager.CurrentWizardService.PropertyBags.FileName)
                End If
            End If
            If e.Variables.Contains("PageHeader.PrintDateAndTime") Then
                ' Joins the short date and the long time of the report manager's print timestamp
                ' with a space. Both formats follow the current culture.
                e.Variables.SetVariable("PageHeader.PrintDateAndTime", _reportManager.CurrentPrintDateAndTime.ToShortDateString & " " & _reportManager.CurrentPrintDateAndTime.ToLongTimeString())
            End If
            If e.Variables.Contains("PageHeader.SoftwareName") Then
                e.Variables.SetVariable("PageHeader.SoftwareName", "Solrato S200 Control Software")
            End If
            If e.Variables.Contains("PageHeader.SoftwareVer") Then
                e.Variables.SetVariable("PageHeader.SoftwareVer", Product.applicationVersion_gb)
            End If
            ' A title is filled in only when the template left it empty, so an explicit title is
            ' kept. The fallback is the section's display name.
            If e.Variables.Contains("PageHeader.Title") AndAlso e.Variables("PageHeader.Title").Value.Length = 0 Then
                e.Variables.SetVariable("PageHeader.Title", e.ReportSection.DisplayName)
            End If
            ' Section-specific data is chosen by section name. Any name not matched here is passed
            ' to the caller-supplied delegate or, failing that, to the wizard service.
            Select Case e.ReportSection.ReportSectionName
                Case "FileInfo"
                    ' Uses GetResultFile(), the form's current result file, rather than the result
                    ' file attached to this print job.
                    e.Variables.SetVariable("FileInfo", FilePropertiesDialogBox.GetPropertiesAsRTF(GetResultFile()))
                    e.Variables.SetVariable("Notebook", GetResultFile().ResultFileInformation.Notebook)
                Case "MDL-method"
                    ' When the section carries a MethodForm as its Key, that form fills its own
                    ' data. Otherwise the method text comes from the attached result file.
                    If e.ReportSection.Key IsNot Nothing Then
                        CType(e.ReportSection.Key, MethodForm).PrepareReportSection(e)
                    Else
                        e.Variables.SetVariable("Method", r.Method.Method)
                    End If
                Case "CycleData"
                    Dim rf As SensorgramForm
                    ' Prefers the active MDI child when it is a sensorgram form, else the first
                    ' form returned by GetSensorgramForms. The printer dialog options passed along
                    ' decide whether the event log is included and whether only the current
                    ' selection is printed.
                    If MyBase.ActiveMdiChild IsNot Nothing AndAlso TypeOf MyBase.ActiveMdiChild Is SensorgramForm Then
                        rf = MyBase.ActiveMdiChild
                    Else
                        rf = GetSensorgramForms.Item(0)
                    End If
                    rf.PrepareReportSection(e, e.ReportSection.Key, _reportManager.PrinterDialogConfiguration.containsSensorgram.includeEventLog, _reportManager.PrinterDialogConfiguration.containsSensorgram.selection = SensorgramSelection.Current)
                Case "AuditTrail"
                    AuditTrailDialogBox.DefinePrintSectionData(r.AuditTrail, e)
                Case Else
                    ' The delegate from the delegate-based Print overload is checked before the
                    ' wizard service.
                    If _reportManager.CurrentDefinePrintSectionDataDelegate IsNot Nothing Then
                        _reportManager.CurrentDefinePrintSectionDataDelegate.Invoke(e)
                    Else
                        _reportManager.CurrentWizardService.DefinePrintSectionDataFromControlSoftware(e)
                    End If
            End Select
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a printer, then prints the report through _reportManager. The dialog is skipped only
    ''' when the caller passes showPrinterDialog = False and a default printer exists; in that case
    ''' the default printer's name is used. Any dialog result other than OK returns before anything
    ''' is printed.
    ''' </summary>
    Private Sub PrintUsingCurrentReportManagerSettings(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, Optional ByVal showPrinterDialog As Boolean = True)
        Dim printerName As String = Nothing

        Dim defaultPrinterSettings As New PrinterSettings()
        If showPrinterDialog = False AndAlso defaultPrinterSettings.IsDefaultPrinter = True Then
            printerName = defaultPrinterSettings.PrinterName
        Else
            If SimplePrinterDialog.DoModal(Me, printerName) <> DialogResult.OK Then
                Exit Sub
            End If
        End If
        ' Forces the "Default" layout, whatever layout the caller set on the report.
        report.ReportLayoutName = "Default"
        ' With a debugger attached, the user may render to a preview file and view it in the
        ' preview dialog instead of printing. A Nothing preview file shows nothing.
        If Debugger.IsAttached Then
            If MessageBox.Show("DEBUG ONLY: Print to print preview instead of printer?", "DEBUG FEATURE", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim previewFile As Solrato.Windows.Forms.ReportControl.PreviewFile
                previewFile = _reportManager.PrintReportToPreviewFile(Me, printerName, report)
                If previewFile IsNot Nothing Then
                    PrintPreviewDialogBox.DoModal(Me, previewFile)
                End If
            Else
                _reportManager.PrintReport(Me, printerName, report)
            End If
        Else
            _reportManager.PrintReport(Me, printerName, report)
        End If
    End Sub

    ''' <summary>
    ''' Print entry for wizard-driven reports. It stores the wizard service, and the current result
    ''' file when associatedWithResultFile is True, so PrepareReportSection can read them. The
    ''' Finally block clears both even when the dialog is cancelled or printing throws, so a later
    ''' print never sees this job's state. Exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Overloads Sub Print(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As Solrato.S200.Control.ApplicationManagement.WizardService, ByVal associatedWithResultFile As Boolean, Optional ByVal showPrinterDialog As Boolean = True)
        Try
            _reportManager.CurrentWizardService = wizardService
            If associatedWithResultFile = True Then
                _reportManager.CurrentResultFile = GetResultFile()
            Else
                _reportManager.CurrentResultFile = Nothing
            End If
            PrintUsingCurrentReportManagerSettings(report, showPrinterDialog)
        Finally
            _reportManager.CurrentWizardService = Nothing
            _reportManager.CurrentResultFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the wizard overload, but it stores a delegate, which PrepareReportSection uses
    ''' for sections it does not handle itself. The Finally block clears the delegate and the result
    ''' file.
    ''' </summary>
    Public Overloads Sub Print(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, ByVal definePrintSectionData As Solrato.S200.Control.ApplicationManagement.DefinePrintSectionDataDelgate, ByVal associatedWithResultFile As Boolean, Optional ByVal showPrinterDialog As Boolean = True)
        Try
            _reportManager.CurrentDefinePrintSectionDataDelegate = definePrintSectionData
            If associatedWithResultFile = True Then
                _reportManager.CurrentResultFile = GetResultFile()
            Else
                _reportManager.CurrentResultFile = Nothing
            End If
            PrintUsingCurrentReportManagerSettings(report, showPrinterDialog)
        Finally
            _reportManager.CurrentDefinePrintSectionDataDelegate = Nothing
            _reportManager.CurrentResultFile = Nothing
        End Try
    End Sub
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Startup sequence. The instrument manager singleton must be assigned before
    ''' ConnectToInstrument is called on it. The status bar starts Offline. ConnectedToInstrument
    ''' only records whether a COM port above 0 is configured, not whether a connection succeeded.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _instrumentManager = InstrumentManager.Instance
            StateManager.Instance.Connect(Me)

            _statusBar.ShowConnectionStatus(ConnectionStatusMessages.Offline)

            If S200Settings.ComPort > 0 Then
                _statusBar.ConnectedToInstrument = True
            Else
                _statusBar.ConnectedToInstrument = False
            End If
            ' Connection failures are shown inside their own Try, so the rest of the form still
            ' loads.
            Try
                _instrumentManager.ConnectToInstrument(S200Settings.ComPort)
            Catch ex As Exception
                ExceptionDialogBox.ShowDialog(ex)
            End Try

            InitializeToolbar()
            ' Registers eight fixed menu items as the slots of the recent file list, in order.
            _recentFileList.AddMenuItem(_recentFile1ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile2ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile3ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile4ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile5ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile6ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile7ToolStripMenuItem)
            _recentFileList.AddMenuItem(_recentFile8ToolStripMenuItem)

            ' The trace form is created hidden and owned by the main form, so WinForms minimizes
            ' and closes it together with its owner.
            _traceForm = New TraceForm()
            _traceForm.Owner = Me
            _traceForm.Visible = False

            InitializeDynamicMenuTools()
            ' Fills the working area of the primary display, which excludes the taskbar.
            Me.Location = SystemInformation.WorkingArea.Location
            Me.Size = SystemInformation.WorkingArea.Size

            AbortManager.Initialize()

            ' When a file name came from the command line, the splash screen is hidden and the
            ' form shown before the file is opened.
            If S200Settings.CommandLineFileName <> "" Then
                AboutDialogBox.HideSplashScreen()
                Me.Show()
                AnalyzeAndOpenAppropriateFileType(S200Settings.CommandLineFileName)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves according to the active MDI child's type. With no child, or a child of another type,
    ''' it only beeps.
    ''' </summary>
    Private Sub _saveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveToolStripButton.Click
        Try
            If TypeOf MyBase.ActiveMdiChild Is MethodForm Then
                CType(MyBase.ActiveMdiChild, MethodForm).SaveMethod()
            ElseIf TypeOf MyBase.ActiveMdiChild Is SensorgramForm Then
                CType(MyBase.ActiveMdiChild, SensorgramForm).SaveResultFile()
            Else
                Beep()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _referenceLineToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _referenceLineToolStripButton.Click
        Try
            ' Forwards the toolbar click as a form event; subscribers decide what a reference line
            ' means for them.
            RaiseEvent ReferenceLineToolbarButton_Click(Me, New EventArgs)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _addReportPointToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _addReportPointToolStripButton.Click
        Try
            ' Forwards the toolbar click as a form event for subscribers to act on.
            RaiseEvent AddReportPointToolbarButton_Click(Me, New EventArgs)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' On ConnectionLost, the user is warned unless DisableConnectionLostMessage is set, and the
    ''' schedule is disabled. On Ready, menus are rebuilt and the schedule is enabled. An undocked
    ''' chip starts the insert-chip flow instead of the reminder check. The UI is refreshed after
    ''' the Select for every connection state.
    ''' </summary>
    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles _instrumentManager.Connection
        Try
            Select Case e.Connection
                Case InstrumentConnectionState.ConnectionLost
                    If Not controlSoftwareServices_gb.DisableConnectionLostMessage Then
                        MyMessageBox.Show(MessageResourceId.ConnectionLost, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Schedule.Enabled = False

                Case InstrumentConnectionState.Ready
                    InitializeDynamicMenuTools()
                    StateManager.Instance.UpdateUserInterface()
                    Schedule.Enabled = True
                    If _instrumentManager.InstrumentState.ChipState = ChipState.UNDOCKED Then
                        ' Insert chip function.
                        _insertChipToolStripMenuItem_Click(Nothing, Nothing)
                    Else
                        Schedule.CheckForScheduledReminders()
                    End If
            End Select

            StateManager.Instance.UpdateUserInterface()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_InitiationIssues(ByVal sender As Object, ByVal e As InitiationIssuesEventArgs) Handles _instrumentManager.InitiationIssues
        Try
            ' Each collected initiation exception gets its own modal dialog, shown one after
            ' another.
            For Each exception As System.Exception In e.GetArrayList
                ExceptionDialogBox.ShowDialog(Me, exception)
            Next
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_InstrumentException(ByVal sender As Object, ByVal e As InstrumentExceptionEventArgs) Handles _instrumentManager.InstrumentException
        Try
            ' If showing the dialog itself fails, ExceptionManager is used as a fallback so the
            ' error is still reported.
            ExceptionDialogBox.ShowDialog(Me, e.Exception)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Failure forms opened by StateChanged are hidden again here. Storing e.DataManager in
    ''' _runDataManager attaches its events to _runDataManager_NewWindow through the Handles clause.
    ''' </summary>
    Private Sub _instrumentManager_RunStart(ByVal sender As Object, ByVal e As RunEventArgs) Handles _instrumentManager.RunStart
        Try
            DegasserFailureForm.HideDegasserFailure()
            VacuumUnitFailureForm.HideFailure()
            _runDataManager = e.DataManager
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_RunReady(ByVal sender As Object, ByVal e As RunReadyEventArgs) Handles _instrumentManager.RunReady
        Try
            ' At run end, the detector LED settings are logged and any saved MDL method is
            ' restored on the run's data manager.
            UsageLog.UpdateDetectorLedSettingsInLog()

            If _runDataManager IsNot Nothing Then
                _runDataManager.RestoreAnySavedMDLMethod()
            End If

            ' Releasing the reference detaches the NewWindow handler from the finished run.
            _runDataManager = Nothing
            Dim sensorgramFormArray As ArrayList = GetSensorgramForms()
            For Each sensorgramForm As SensorgramForm In sensorgramFormArray
                ' Resetting WindowIdDuringRun to -1 detaches these forms from the finished run's
                ' window numbers.
                sensorgramForm.WindowIdDuringRun = -1
            Next
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_ShowMessage(ByVal sender As Object, ByVal e As ShowMessageEventArgs) Handles _instrumentManager.ShowMessage
        Try
            MethodMessageDialogBox.ShowMessage(e.Template)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_ShowAlert(ByVal sender As Object, ByVal e As ShowAlertEventArgs) Handles _instrumentManager.ShowAlert
        Try
            ' The reply button and goto label chosen in the dialog go back to the method server
            ' through the event arguments.
            Dim replyButton As Integer = e.ReplyButton
            Dim gotoLabelId As Integer = e.GotoLabelId
            ' The dialog is modal, so the instrument manager's event raise waits here until the
            ' user answers.
            MethodAlertDialogBox.DoModal(Me, e.Template, replyButton, gotoLabelId)
            e.ReplyButton = replyButton
            e.GotoLabelId = gotoLabelId
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_HideMessage(ByVal sender As Object, ByVal e As System.EventArgs) Handles _instrumentManager.HideMessage
        Try
            MethodMessageDialogBox.HideMessage()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a sensorgram form already bound to this run window number and reuses it. Only when
    ''' none matches is a new form created and initialized with the event data and _runDataManager.
    ''' For example, window 1 opens maximized; when window 2 arrives, the MDI children are tiled
    ''' vertically.
    ''' </summary>
    Private Sub _runDataManager_NewWindow(ByVal sender As Object, ByVal e As Solrato.Data.ControlDataManagement.NewWindowEventArgs) Handles _runDataManager.NewWindow
        Try
            Dim sensorgramForm As SensorgramForm
            Dim existingSensorgramForm As SensorgramForm = Nothing
            Dim aMdiChildForm As Form
            For Each aMdiChildForm In MyBase.MdiChildren
                If TypeOf aMdiChildForm Is SensorgramForm Then
                    sensorgramForm = CType(aMdiChildForm, SensorgramForm)
                    If sensorgramForm.WindowIdDuringRun = e.Window.WindowNumber Then
                        existingSensorgramForm = sensorgramForm
                        Exit For
                    End If
                End If
            Next
            If existingSensorgramForm Is Nothing Then
                'New window.
                existingSensorgramForm = New SensorgramForm()
                existingSensorgramForm.MdiParent = Me
                If e.Window.WindowNumber = 1 Then
                    'First window is maximized.
                    existingSensorgramForm.WindowState = FormWindowState.Maximized
                End If
                existingSensorgramForm.Initialize(e, _runDataManager)
                existingSensorgramForm.Show()
                If e.Window.WindowNumber > 1 Then
                    MyBase.LayoutMdi(MdiLayout.TileVertical)
                End If
                ' MainPanel has an docking position and autovisible true, when new a sensorgram form is created the MainPanel visible property
                ' must be set to false in order to hide the main panel and used the space to show the sensorgram.
                ' Status bar, menu, toolbars will be displayed because they do not have docking position mdi parent (default value).
                _mainPanel.Visible = False
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_StateChanged(ByVal sender As Object, ByVal e As StateChangedEventArgs) Handles _instrumentManager.StateChanged
        Try
            ' The state is read from the instrument manager after the event; the event args only
            ' say which part changed.
            Dim instrumentState As InstrumentState = _instrumentManager.InstrumentState

            Select Case e.ChangedState
                ' Degasser and vacuum changes only open failure forms and do not refresh the
                ' UI. Those forms are hidden again when the next run starts.
                Case StateId.DegasserState
                    If instrumentState.DegasserState = DegasserStates.Failure Then
                        DegasserFailureForm.ShowDegasserFailure()
                    End If
                Case StateId.VacuumUnitState
                    If instrumentState.VacuumUnitState = VacuumUnitState.Failure Then
                        VacuumUnitFailureForm.ShowFailure()
                    End If
                Case Else
                    ' Every other state change refreshes the UI through the state manager.
                    StateManager.Instance.UpdateUserInterface()
            End Select

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here, so both null checks guard the access. The menu check mirrors the rack
    ''' illumination. The Off button is enabled while the light is on and the On button while it is
    ''' off, so exactly one of them is enabled.
    ''' </summary>
    Private Sub _instrumentManager_SampleCompartmentLightStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _instrumentManager.SampleCompartmentLightStateChanged
        If _instrumentManager IsNot Nothing AndAlso _instrumentManager.InstrumentState IsNot Nothing Then
            _rackIlluminationToolStripMenuItem.Checked = _instrumentManager.InstrumentState.RackIllumination
            _startOptionsControl._rackIlluminationOffButton.Enabled = _rackIlluminationToolStripMenuItem.Checked
            _startOptionsControl._rackIlluminationOnButton.Enabled = Not _startOptionsControl._rackIlluminationOffButton.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when attached with AddHandler. It passes the data
    ''' layer's progress value straight to the status bar.
    ''' </summary>
    Private Sub DataManager_FileProgressEventHandler(ByVal sender As Object, ByVal e As Solrato.Data.ControlDataManagement.FileProgressEventArgs)
        _statusBar.ShowProgress(e.Progress)
    End Sub

    ''' <summary>
    ''' Shows a data-layer message owned by this form and writes the user's choice back to
    ''' ReturnValue for the code that raised the event.
    ''' </summary>
    Private Sub DataManager_DisplayMessageEventHandler(ByVal sender As Object, ByVal e As Solrato.Data.ControlDataManagement.DisplayMessageEventArgs)
        e.ReturnValue = MessageDialogBox.MessageBox(Me, e.Message, e.Buttons, e.Icon)
    End Sub

    Private Sub _serviceToolsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _serviceToolsToolStripMenuItem.Click
        Try
            ' Opens the service tools dialog with a localized caption.
            ToolsDialogBox.DoModal(StringTable.GetString(StringTable.StringResourceId.ServiceToolsDialogBoxCaption), ApplicationManager.ServiceTools)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_Exception(ByVal sender As Object, ByVal e As InstrumentManagement.ExceptionEventArgs) Handles _instrumentManager.Exception
        Try
            ExceptionDialogBox.ShowDialog(Me, e.Exception)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_InstrumentRunState(ByVal sender As Object, ByVal e As InstrumentRunStateEventArgs) Handles _instrumentManager.InstrumentRunState
        ' A Static local keeps its value across calls of this handler and starts as True.
        Static displayErrorMessages As Boolean = True
        Try
            ' Any state other than Busy clears the busy flag.
            If e.State = InstrumentRunState.Busy Then
                StateManager.Instance.InstrumentBusy = True
            Else
                StateManager.Instance.InstrumentBusy = False
            End If
        Catch ex As Exception
            If displayErrorMessages Then
                ExceptionDialogBox.ShowDialog(Me, ex)
            End If
        End Try
    End Sub

    Private Sub _instrumentManager_ExecuteApplication(ByVal sender As Object, ByVal e As ExecuteApplicationEventArgs) Handles _instrumentManager.ExecuteApplication

    End Sub

    Private Sub _exitSoftwareTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _exitSoftwareTimer.Tick
        Try
            ' The timer is stopped first because the modal dialog keeps pumping messages, and a
            ' running timer would keep raising Tick while it is open.
            _exitSoftwareTimer.Stop()
            ExitSoftwareDialogBox.DoModal(Me)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the toolbar button and the menu item. Developer access level is passed as a flag
    ''' to the procedure picker. A Nothing result means the user chose nothing, and the handler
    ''' returns.
    ''' </summary>
    Private Sub _runPublishedProcedureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _runPublishedToolStripButton.Click, _runPublishedProcedureToolStripMenuItem.Click
        Try
            Dim runSelectedProcedure As RunProcedureItem
            runSelectedProcedure = PublishedProceduresManager.RunProcedures(Me, S200Settings.PublishedProceduresDirectory, S200Settings.TemplateDirectory, "Solrato S200 Control Software", Product.applicationVersion_gb, CurrentUserAccessLevel.CurrentUserLevel = SolratoUserAccessLevels.Developer)
            If runSelectedProcedure Is Nothing Then
                Exit Sub
            End If
            ' The selected version's run template is parsed into a bag. The bag's SubType picks
            ' which wizard definition starts in RunPublished mode.
            Dim bag As XmlBagCollection = XmlBagCollection.CreateFromXMLData(runSelectedProcedure.SelectedVersion.RunTemplate.Template)
            Dim wizard As WizardDefinition = ApplicationManager.Wizards.GetWizard(bag.SubType)

            wizard.StartWizard(WizardMode.RunPublished, bag, runSelectedProcedure)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_Wait4Temperature(ByVal sender As Object, ByVal e As Wait4TempEventArgs) Handles _instrumentManager.Wait4Temperature
        Try
            ' Shown modelessly, so this event handler returns while waiting for a stable
            ' temperature.
            Wait4StableTemperature.DoModelless(Me, e.Wait4TempCommand)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _evaluationSoftareToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _evaluationSoftareToolStripMenuItem.Click
        Try
            ' Does nothing when the evaluation software is not installed. The current result
            ' file's name is passed only when it is non-empty; otherwise an empty string is
            ' passed.
            If EvaluationSoftwareLoader.IsEvaluationSoftwareInstalled Then
                Dim resultFile As Solrato.Data.ControlDataManagement.DataManager = GetResultFile()
                If resultFile IsNot Nothing AndAlso resultFile.FileName IsNot Nothing AndAlso resultFile.FileName.Length > 0 Then
                    EvaluationSoftwareLoader.StartEvaluationSoftware(resultFile.FileName)
                Else
                    EvaluationSoftwareLoader.StartEvaluationSoftware("")
                End If
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpContentsToolStripMenuItem.Click
        Try
            ' Opens help at the table of contents, with this form as owner.
            Solrato.Help.HelpManager.Instance.ShowHelp(Me, HelpNavigator.TableOfContents)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpIndexToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpIndexToolStripMenuItem.Click
        Try
            ' Opens the help index, with this form as owner.
            Solrato.Help.HelpManager.Instance.ShowHelpIndex(Me)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _chipPropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _chipPropertiesToolStripMenuItem.Click
        Try
            ' Chip details come from the current instrument state at the moment of the click.
            Dim chip As ChipInformation = _instrumentManager.InstrumentState.Chip
            ChipPropertiesDialog.DoModal(Me, chip)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region
End Class
