' Handles the sensorgram window's menu commands, its form lifecycle overrides and the live
' run-data events raised by _runDataManager. A run-data event for the displayed cycle window does
' not redraw right away. It restarts one of three 500 ms timers, so a burst of new curves, report
' points or keywords becomes a single update when the matching Tick handler fires. OnActivated
' puts this form's tool strip into the main form's tool strip panel, attaches combo box and
' toolbar handlers and hides the main panel. OnDeactivate and OnClosed undo this through
' RemoveToolstripAndEventHandlers, and the _closed flag stops activation work once the form has
' closed. OnClosing refuses to close while a run window id is set, and asks to save only when this
' is the last sensorgram form.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Math.ExpressionEvaluator
Imports AxBchartLib
Imports Solrato.S200.SharedModules.Splitter
Imports Solrato.Log
Imports Solrato.Windows.Threads
Imports Solrato.ExceptionManagement
Imports Solrato.IO
Imports System.Collections.Specialized
Imports System.IO


Partial Public Class SensorgramForm
    Inherits Form


    Private Sub _viewResultFileDipsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _viewResultFileDipsMenuItem.Click
        Try
            ' Without a Dip stream there is nothing to show, so the user only hears a beep.
            If _data.AppDataStreams.ContainsKey(AppDataStreams.Dip) Then
                Dim dipData As String = _data.AppDataStreams(AppDataStreams.Dip).StreamData
                ' The run name is the result file name with no folder or extension, so a result
                ' file named Run7.res gives Run7.
                Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(__data.ResultFileInformation.ResultFileFullName)
                Dim tempFileName As String = TempFile.GetTempFileName("dip")

                ' The stream is written to a fresh UTF-8 temp file, overwriting it, and closed in
                ' Finally so the file is complete and unlocked before DipCheck reads it.
                Dim tempFileWriter As StreamWriter = New StreamWriter(tempFileName, False, System.Text.Encoding.UTF8)
                Try
                    tempFileWriter.Write(dipData)
                Finally
                    tempFileWriter.Close()
                End Try

                ' start dipcheck.exe
                Dim newProcess As New Process()
                With newProcess.StartInfo
                    ' With UseShellExecute, a start failure shows the system error dialog,
                    ' parented to the main form.
                    .ErrorDialog = True
                    .ErrorDialogParentHandle = ControlSoftware.MainForm.Handle
                    .UseShellExecute = True
                    .FileName = Path.Combine(Application.StartupPath, "DipCheck.exe")
                    ' Both values are wrapped in double quotes so paths or run names with spaces
                    ' arrive as single arguments, e.g. /FILE="...\x.dip" /RUNNAME="Run 7".
                    .Arguments = "/FILE=""" & tempFileName & """ /RUNNAME=""" & fileName & """"
                    .WindowStyle = ProcessWindowStyle.Normal
                End With
                newProcess.Start()
                ' Close releases only this Process object; the started program keeps running on
                ' its own.
                newProcess.Close()
            Else
                Beep()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _exportToExcelMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _exportToExcelMenuItem.Click
        Dim fileName As String = ""
        Try
            ' An empty path means nothing is exported.
            fileName = GetExportSaveFilePath(".xls", "Microsoft Excel (*.xls)|*.xls")
            If Not String.IsNullOrEmpty(fileName) Then
                ExportToExcel(fileName, _data)
            End If
        Catch ex As Exception
            ' Every failure shows the same warning naming the file; fileName is still empty if the
            ' failure came before a path was chosen.
            MyMessageBox.Show(OneParameterMessageResourceId.FailedToManuallyExportData, fileName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub _exportToXMLMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _exportToXMLMenuItem.Click
        Dim fileName As String = ""
        Try
            fileName = GetExportSaveFilePath(".xml", "XML files (*.xml)|*.xml")
            If Not String.IsNullOrEmpty(fileName) Then
                ' The XML export carries the file properties as XML and applies the form's keyword
                ' exclusion and renaming lists.
                _data.ExportData(fileName, FilePropertiesDialogBox.GetPropertiesAsXML(_data), _excludedKeywords, _renamedKeywords)
            End If
        Catch ex As Exception
            MyMessageBox.Show(OneParameterMessageResourceId.FailedToManuallyExportData, fileName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub _delayedKeywordUpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _delayedKeywordUpdateTimer.Tick
        Try
            ' Stopping first makes the delayed update run once per burst;
            ' _runDataManager_NewKeyword starts the timer again.
            _delayedKeywordUpdateTimer.Stop()
            UpdateKeywordTable()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _delayedReportPointUpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _delayedReportPointUpdateTimer.Tick
        Try
            _delayedReportPointUpdateTimer.Stop()
            ' Tables and markers are updated before the chart refresh so the redraw shows the new
            ' markers.
            UpdateReportPointTable()
            UpdateReportPointMarkers()
            _sensorgramBChart.Refresh()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _delayedCurveUpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _delayedCurveUpdateTimer.Tick
        ' avoid multiple calls to the timer tick handler
        Static isUpdating As Boolean = False
        ' The Static flag is kept per form instance and blocks a Tick that arrives while an update
        ' is still running.
        If isUpdating Then
            Return
        Else
            isUpdating = True
        End If

        Try
            UpdateCurveComboBox()

            ' The timer is stopped only after the combo box refresh succeeds; if
            ' UpdateCurveComboBox throws, the timer keeps running and the update is tried again on
            ' the next tick.
            _delayedCurveUpdateTimer.Stop()

            UpdateOverlayPlot()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            ' Reset in Finally so an exception never leaves later ticks blocked.
            isUpdating = False
        End Try
    End Sub

    Private Sub _viewCurrentToolResultToolStripMenuItem_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles _viewCurrentToolResultToolStripMenuItem.Click

        Try
            ' When the services object is Nothing, the click does nothing.
            If controlSoftwareServices_gb IsNot Nothing Then
                controlSoftwareServices_gb.DisplayTemporaryWizardResult()
            End If
        Catch
            ' Any exception is replaced by this fixed message; its details are not shown.
            MessageBox.Show( _
                "The temporary tool result could not be displayed." & Environment.NewLine & _
                Environment.NewLine & _
                "This tool may not have a result dialog" & Environment.NewLine & _
                " or the first cycle needs to before the result can be displayed." & Environment.NewLine & _
                "You may try to open the temporary result later during the run.", _
                "Could not display temp result")
        End Try
    End Sub

    Public Overloads Sub Show()
        MyBase.Show()
        ' Toggling Visible inside SuspendLayout and ResumeLayout makes the MDI parent's menu strip
        ' lay itself out again after a maximized child appears; this needs MdiParent to be set.
        If Me.WindowState = FormWindowState.Maximized Then
            ' avoid sorry flag
            With MyBase.MdiParent.MainMenuStrip
                .SuspendLayout()
                .Visible = False
                .Visible = True
                .ResumeLayout()
            End With
        End If
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        ' After OnClosed sets _closed, activation does nothing, so a closed window never
        ' re-attaches handlers to the main form.
        If _closed Then Return
        Try
            MyBase.OnActivated(e)

            ' The form's tool strip goes directly to the right of the main tool strip, on the same
            ' row.
            _toolStrip.Location = New Point(mainForm_gb._mainToolStrip.Location.X + mainForm_gb._mainToolStrip.Size.Width, mainForm_gb._mainToolStrip.Location.Y)

            mainForm_gb._toolStripPanel.Controls.Add(_toolStrip)

            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Maximized
            End If

            _thisMdiFormIsActive = True

            UpdateCycleComboBox()
            UpdateCurveComboBox()

            ' The combo boxes are refilled before their handlers are attached, so only the
            ' following SelectedItem assignments can raise them.
            AddHandler _cycleToolStripComboBox.SelectedIndexChanged, AddressOf Me._cycleToolStripComboBox_SelectedIndexChanged
            _cycleToolStripComboBox.SelectedItem = Me._activeCycleWindow

            AddHandler _toolStripCurveComboBox.SelectedIndexChanged, AddressOf Me._toolStripCurveComboBox_SelectedIndexChanged
            Me._toolStripCurveComboBox.SelectedItem = _activeCurve

            ' The main form's shared toolbar buttons act on whichever sensorgram form is active.
            AddHandler mainForm_gb.ReferenceLineToolbarButton_Click, AddressOf _referenceLineMenuItem_Click
            AddHandler mainForm_gb.AddReportPointToolbarButton_Click, AddressOf _addReportPointMenuItem_Click

            _referenceLine.Active = True
            mainForm_gb.ReferenceLineToolbarButton.Enabled = True

            ' OnClosed makes the main panel visible again.
            mainForm_gb._mainPanel.Visible = False

            UpdateUserInterface()

            ' if no report point is selected, select the first on
            If _reportPointListView.SelectedItems.Count = 0 AndAlso _reportPointListView.Items.Count > 0 Then
                _reportPointListView.Items(0).Selected = True
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        Try
            ' After closing, OnClosed has already removed the tool strip and handlers.
            If _closed Then Return
            RemoveToolstripAndEventHandlers()
            MyBase.OnDeactivate(e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Try
            MyBase.OnResize(e)
            ' MainForm is minimized -> Keep all splitter split positions.
            If _splitter.SplitPosition <> -1 Then
                ' The split follows the client height, e.g. a _graphHeightPercent of 0.6 and a
                ' height of 500 give 300.
                _splitter.SplitPosition = CInt(_graphHeightPercent * Me.ClientSize.Height)
            End If
            If _splitter2.SplitPosition <> -1 Then
                _splitter2.SplitPosition = _
                    CInt(_reportPointTableWidthPercent * Me.ClientSize.Width)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The flag is cleared first, so this one-time resize computes the split positions from the
        ' real client size on the first paint only.
        If _sizeInitializationPending Then
            _sizeInitializationPending = False
            Me.OnResize(New EventArgs)
        End If
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        ' Calls the parameterless OnLocationChanged overload of this class.
        OnLocationChanged()
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Resetting Cancel before the base handlers run means that only those handlers or the
        ' checks below can cancel.
        e.Cancel = False
        MyBase.OnClosing(e)
        If Not e.Cancel Then
            If Me._closeWithoutQuestions = False And e.Cancel = False Then
                ' Unless _closeWithoutQuestions is set, the form cannot be closed while
                ' _windowIdDuringRun is zero or more.
                If _windowIdDuringRun >= 0 Then
                    e.Cancel = True
                    Exit Sub
                Else
                    ' QuerySave is asked only for the last sensorgram form with writable data; a
                    ' False answer keeps the form open.
                    If (CType(Me.MdiParent, MainForm).GetSensorgramForms.Count <= 1) _
                        AndAlso (Not _data.OpenedAsReadOnly) AndAlso (Not QuerySave()) Then
                        e.Cancel = True
                    End If
                End If
            End If
            If Not e.Cancel Then
                ' The form is hidden before OnClosed runs its cleanup.
                Me.Hide()
            End If
        End If
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        ' Set first so that activation and deactivation during teardown do nothing.
        _closed = True
        _cycleToolStripComboBox.Items.Clear()
        _toolStripCurveComboBox.Items.Clear()
        ' The status bar times are cleared only when no other form still references the same data,
        ' i.e. when RemoveReference returns 0.
        If ResultFileReferenceCounter.RemoveReference(_data) = 0 Then
            mainForm_gb.StatusBar._durationTimeStatusLabel.Text = ""
            mainForm_gb.StatusBar._calculatedTimeStatusLabel.Text = ""
        End If
        RemoveToolstripAndEventHandlers()
        MyBase.OnClosed(e)
        mainForm_gb._mainPanel.Visible = True
    End Sub

    Private Sub _runDataManager_NewCurve(ByVal sender As Object, ByVal e As NewCurveEventArgs) Handles _runDataManager.NewCurve
        Try
            ' Only curves of the displayed cycle window get a SensorgramCurve bound to the chart;
            ' curves of other windows are ignored here.
            If e.Curve.Window Is _activeCycleWindow Then
                Dim sc As New SensorgramCurve(e.Curve, _activeCycleWindow, _data, _sensorgramBChart)
                _sensorgramArray.Add(sc)
                ' Stop then Start restarts the 500 ms countdown, so curves arriving less than 500
                ' ms apart cause one update after the last of them.
                _delayedCurveUpdateTimer.Stop()
                _delayedCurveUpdateTimer.Interval = 500
                _delayedCurveUpdateTimer.Start()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _runDataManager_NewCycle(ByVal sender As Object, ByVal e As NewCycleEventArgs) Handles _runDataManager.NewCycle
    End Sub

    Private Sub _runDataManager_NewWindow(ByVal sender As Object, ByVal e As NewWindowEventArgs) Handles _runDataManager.NewWindow
        Try
            ' We need to switch active window to avoid referring to the beginning of the previous window.
            ' Problem: The very first cycle will be shown twice during AutoAssay runs: once for the first window 
            ' and later again in the second window
            If e.Window.WindowNumber = 1 OrElse e.Window.WindowNumber = _windowIdDuringRun Then
                ' Only window 1 or the run's own window becomes the displayed window; other
                ' windows leave the display unchanged.
                Me.ActiveCycleWindow = e.Window

                UpdateCycleComboBox()
                UpdateCurveComboBox()
                LogServiceModeLevelAtCycleStart()

                ' The chart is prepared only after the combo boxes show the new window.
                PrepareChartForNewCycle()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _runDataManager_NewReportPoint(ByVal sender As Object, ByVal e As NewReportPointEventArgs) Handles _runDataManager.NewReportPoint
        Try
            ' Check if report point is for curve of displayed cycle and if curve is visible
            If e.ReportPoint.Curve.Window Is _activeCycleWindow _
            AndAlso GetBoundSensorgramCurve(e.ReportPoint.Curve).Visible Then
                ' The same restart pattern as for curves: one report point update 500 ms after the
                ' last new point.
                _delayedReportPointUpdateTimer.Stop()
                _delayedReportPointUpdateTimer.Interval = 500
                _delayedReportPointUpdateTimer.Start()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _runDataManager_NewKeyword(ByVal sender As Object, ByVal e As NewKeywordEventArgs) Handles _runDataManager.NewKeyword
        Try
            ' The keyword's curve is cast to CurveItem to reach its Window; a failed cast ends in
            ' the exception dialog.
            If CType(e.Keyword.Curve, CurveItem).Window Is _activeCycleWindow Then
                _delayedKeywordUpdateTimer.Stop()
                _delayedKeywordUpdateTimer.Interval = 500
                _delayedKeywordUpdateTimer.Start()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _runDataManager_NewEvent(ByVal sender As Object, ByVal e As NewCycleEventEventArgs) Handles _runDataManager.NewEvent
        Try
            ' Events are logged and marked only while the displayed window belongs to the latest
            ' cycle, so an older cycle never gets markers from the current one.
            If _activeCycleWindow.Cycle Is GetLastCycle() Then
                EventLogForm.AddEvent(Me, e.CycleEvent)
                UpdateEventMarkers()
                _sensorgramBChart.Refresh()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _runDataManager_NewSetSensorgramCaption(ByVal sender As Object, ByVal e As NewWindowEventArgs) Handles _runDataManager.NewSetSensorgramCaption
        Try
            If e.Window Is _activeCycleWindow Then
                ' defaultLabel_ID is already set to an invalid value. 
                ' This gurantees that we get a _sensorgramBChart_OnLabelChanged event.
                _sensorgramBChart.LabelId = 1
                ' The caption is taken from the window that raised the event, which is always the
                ' displayed one here.
                _sensorgramBChart.LabelText = e.Window.SensorgramCaption
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
