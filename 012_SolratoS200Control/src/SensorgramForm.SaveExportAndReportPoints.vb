' Keeps the sensorgram form's keyword table in step with the active cycle window and curve, and
' saves the result file. Saving offers versioned file names when the GxP add-on package is
' installed, and can follow up with metadata export, backup, and sidecar .dmp and .rpt files. It
' also adds, edits and deletes report points, exports to Excel, and handles toolstrip, chart,
' event-log and splitter events. Most members work on the same shared form state: _data,
' _activeCycleWindow, _activeCurve and the list views. Save requests pass from the menu handlers
' to SaveResultFile, then possibly to Ask4FileNameAndSaveResultFile, and finally to
' SaveResultFileAs, which does the actual write and turns I/O failures into messages.
Imports System.Text.RegularExpressions
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.SharedModules.ExportToExcel
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Framework
Imports Solrato.Data.DataManagementBase
Imports Solrato.ExceptionManagement
Imports DateTime = Solrato.Framework.DateTime

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region

#Region "Private Attributes"

#Region "GUI settings"
#End Region

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Rebuilds the keyword list view for the active cycle window and tries to keep the user's
    ''' selection. If the delayed-update timer is already running, the timer is restarted to push
    ''' its expiry back, and the method returns without rebuilding.
    ''' </summary>
    Private Sub UpdateKeywordTable()
        Try
            If _data.Cycles.Count <= 0 Then
                Return
            End If
            If _sensorgramArray.Count = 0 Then
                Return
            End If
            If _delayedKeywordUpdateTimer.Enabled Then
                _delayedKeywordUpdateTimer.Stop()
                _delayedKeywordUpdateTimer.Start()
                Return
            End If

            ' The selection is captured both by its KeywordItem reference and by its display text,
            ' because the list is cleared below and the item must be found again afterwards.
            Dim savedSelected As KeywordItem = Nothing
            Dim savedSelectedText As String = ""
            If _keywordsListView.SelectedItems.Count > 0 Then
                savedSelected = CType(_keywordsListView.SelectedItems(0).Tag, KeywordItem)
                savedSelectedText = _keywordsListView.SelectedItems(0).Text
            End If

            ' The criteria start with the cycle name and window number only; curves are added
            ' below depending on the overlay mode.
            Dim criteria As New DataSelection(_activeCycleWindow.Cycle.Name, _activeCycleWindow.WindowNumber)
            If Not _activeCurve Is Nothing Then
                Select Case _overlayMode
                ' With ShowAllCurves, or when there is no active curve, no curve is added to the
                ' criteria.
                Case SensorgramOverlayMode.ShowAllCurves
                Case SensorgramOverlayMode.ShowCurvesOfSameType
                    ' Loop through the curves and find curves of the same type as the activeCurve.
                    For Each curve As SensorgramCurve In _sensorgramArray
                        ' Curves are matched by the CurveClass of their underlying BData curve, so
                        ' the active curve itself is also included.
                        If curve.Curve.BDataCurve.CurveClass = _activeCurve.BDataCurve.CurveClass Then
                            criteria.AddCurve(curve.Curve.Name)
                        End If
                    Next

                Case SensorgramOverlayMode.ShowOnlyActiveCurve
                    criteria.AddCurve(_activeCurve.Name)
                End Select
            End If

            ' collect the keywords that exists for that curve type
            Dim numberOfCurves As Integer = _data.GetDataReader().GetCurves(criteria).Count
            Dim keywordList As System.Collections.ArrayList = _data.GetDataReader().GetKeywords(criteria)
            Dim filteredKeywordList As New ArrayList
            ' VB Select Case does not fall through, so the empty CycledataFileName and
            ' CyclestartDate cases drop those keywords at every service level. WorkingDirectory is
            ' kept only at the Internal level, and every other key is kept.
            For Each keyword As KeywordItem In keywordList
                Select Case keyword.Key
                    Case SystemKeywords.CycledataFileName.ToString
                    Case SystemKeywords.CyclestartDate.ToString
                    Case SystemKeywords.WorkingDirectory.ToString
                        If StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal Then
                            filteredKeywordList.Add(keyword)
                        End If
                    Case Else
                        filteredKeywordList.Add(keyword)
                End Select
            Next

            ' The grouper is also given the number of curves matched by the same criteria.
            Dim KeywordGroup As New KeywordGrouper(filteredKeywordList, numberOfCurves)

            Me._keywordsListView.BeginUpdate()
            Me._keywordsListView.Clear()
            ' Columns are created with width 1 as placeholders and are resized after the rows are
            ' filled.
            Me._keywordsListView.Columns.Add(StringTable.GetString(StringTable.OneParameterStringResourceId.KeywordTableKeywordHeader, _activeCycleWindow.Cycle.Name), 1, HorizontalAlignment.Left)
            If KeywordGroup.ContainsFlowcellSpecificKeywords Then
                Me._keywordsListView.Columns.Add(StringTable.GetString(StringTable.StringResourceId.KeywordTableFlowcellHeader), 1, HorizontalAlignment.Left)
            End If
            Me._keywordsListView.Columns.Add(StringTable.GetString(StringTable.StringResourceId.KeywordTableValueHeader), 1, HorizontalAlignment.Left)
            ' The trailing column is an extra, empty, zero-width column.
            Me._keywordsListView.Columns.Add("", 0, HorizontalAlignment.Left)

            Dim itm As ListViewItem
            For Each k As KeywordGrouper.KeywordGrouperItem In KeywordGroup
                Dim keywordstring As String = k.Key
                ' A trailing "#" is removed from the displayed key only; the Tag still holds the
                ' unchanged KeywordItem.
                If keywordstring.EndsWith("#") Then
                    keywordstring = keywordstring.Substring(0, keywordstring.Length - 1)
                End If
                itm = Me._keywordsListView.Items.Add(keywordstring)
                ' The flowcell sub-item is added only when the flowcell column exists, so that
                ' sub-items line up with their headers.
                If KeywordGroup.ContainsFlowcellSpecificKeywords Then
                    itm.SubItems.Add(k.FlowCell)
                End If
                itm.SubItems.Add(k.Value)
                itm.Tag = k.KeywordItem
            Next
            Me._keywordsListView.AllowColumnReorder = True
            Me._keywordsListView.Sorting = SortOrder.None
            For Each column As ColumnHeader In Me._keywordsListView.Columns
                ' In WinForms, a width of -2 autosizes the column to its heading. The empty
                ' trailing column is then forced back to zero so it stays hidden.
                column.Width = -2
            Next
            Me._keywordsListView.Columns(Me._keywordsListView.Columns.Count - 1).Width = 0

            ' Try to set the focus back to the same item that was previously selected.  If
            ' the previous item is no longer available then choose the item with the same text.
            Me._keywordsListView.SelectedItems.Clear()
            Dim kwLVItem As ListViewItem
            For Each kwLVItem In Me._keywordsListView.Items
                ' This compares references, so it only matches if the grouper handed back the same
                ' KeywordItem object that was previously selected.
                If kwLVItem.Tag Is savedSelected Then
                    Me._keywordsListView.SelectedItems.Clear()
                    kwLVItem.Selected = True
                    Exit For
                End If
            Next
            If Me._keywordsListView.SelectedItems.Count <= 0 Then
                For Each kwLVItem In Me._keywordsListView.Items
                    ' This is the fallback when the reference is gone: a case-insensitive match on
                    ' the displayed text.
                    If String.Compare(kwLVItem.Text, savedSelectedText, True) = 0 Then
                        Me._keywordsListView.SelectedItems.Clear()
                        kwLVItem.Selected = True
                        Exit For
                    End If
                Next
            End If

            ' At least one item has to be selected. If nothing is selected, select the first item.
            If Me._keywordsListView.SelectedItems.Count = 0 And Me._keywordsListView.Items.Count > 0 Then
                Me._keywordsListView.Items(0).Selected = True
            End If
        Finally
            Me._keywordsListView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Saves _data and returns True only if no exception occurred. Returning False is what makes
    ''' the loop in Ask4FileNameAndSaveResultFile prompt again. If the target matches the current
    ''' result file name, ignoring case, the data is saved to _data.FileName and the recent-file
    ''' list is left unchanged; any other path is saved to and added to the recent files.
    ''' </summary>
    Private Function SaveResultFileAs(ByVal resultFile As String) As Boolean
        Dim result As Boolean = False
        Try

            If String.Compare(_data.ResultFileInformation.ResultFileFullName, resultFile, True) = 0 Then
                _data.SaveResultFileAs(_data.FileName)
            Else
                _data.SaveResultFileAs(resultFile)
                [Global].mainForm_gb.AddRecentFile(resultFile)
            End If
            result = True
        Catch ex As FileIOException
            ' Locked-file, access and full-disk errors get a plain warning; every other
            ' FileIOException type, and any other exception, opens the exception dialog.
            Select Case ex.Type
                Case FileIOExceptionType.FileLocked
                    MyMessageBox.Show(MessageResourceId.FileLocked_OnSave, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case FileIOExceptionType.UnauthorizedAccess
                    MyMessageBox.Show(MessageResourceId.UnauthorizedFileAccess, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case FileIOExceptionType.StorageMediaFullOrDamaged
                    MyMessageBox.Show(MessageResourceId.DiskFull_OnSave, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case Else
                    ExceptionDialogBox.ShowDialog(Me, ex)
            End Select
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
        Return result
    End Function

    ' exports the metadata and saves a backup of the resultfile
    Private Sub PerformDataExportAndBackup()
        Dim exportedClipFileName As String = ""
        Try
            If InstalledAddonPackages.GxpPackagedInstalled Then
                If S200Settings.ExportEnabled Then
                    exportedClipFileName = GxPUtilities.PerformExportOfMetaData(_data, S200Settings.ExportFormat)
                End If
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

        Try
            If InstalledAddonPackages.GxpPackagedInstalled Then
                If S200Settings.ResultFileBackupEnabled Then
                    GxPUtilities.BackupResultFileAndMetaDataFile(_data.FileName, exportedClipFileName)
                End If
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prompts for a file name and saves, repeating until a save succeeds or the user cancels. With
    ''' GxP and an active audit trail, the audit trail dialog comes first, and cancelling it aborts
    ''' the whole save.
    ''' </summary>
    Public Function Ask4FileNameAndSaveResultFile() As Boolean
        Try
            Dim resultFileFullName As String = Nothing
            If InstalledAddonPackages.GxpPackagedInstalled AndAlso _data.AuditTrail.Activated Then
                ' if this is the first save an audit trail entry must be made so that there will be a new version
                If AuditTrailDialogBox.DoModal(Me, _data.AuditTrail, True) = DialogResult.Cancel Then
                    Return False
                End If
            End If
            Do
                If InstalledAddonPackages.GxpPackagedInstalled Then
                    If _data.IsPublishedRun Then
                        ' For a published run, any trailing _V<n> is removed and the unsaved audit
                        ' trail version is appended. For example, "D:\runs\assay_V3.blr" with
                        ' unsaved version 4 gives "D:\runs\assay_V4.blr".
                        resultFileFullName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_data.FileName), System.IO.Path.GetFileNameWithoutExtension(_data.FileName))
                        resultFileFullName = Regex.Replace(resultFileFullName, "_V\d+\z", "", RegexOptions.IgnoreCase)
                        resultFileFullName = resultFileFullName & "_V" & _data.AuditTrail.UnsavedAuditTrail.Version & ".blr"
                    Else
                        ' version in existing resultfile is used as default
                        Dim RE As New Regex("_V(?<version>\d+)\z", RegexOptions.IgnoreCase)
                        Try
                            resultFileFullName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_data.FileName), System.IO.Path.GetFileNameWithoutExtension(_data.FileName))
                            Dim FileVersionNumber As Integer = CInt(RE.Match(resultFileFullName).Groups("version").Value)
                            resultFileFullName = RE.Replace(resultFileFullName, "")
                            resultFileFullName = resultFileFullName & "_V" & (FileVersionNumber + 1).ToString & ".blr"
                        Catch
                            resultFileFullName = resultFileFullName & "_V2.blr"
                        End Try
                    End If
                Else
                    ' Without the GxP package, the current file name is offered unchanged.
                    resultFileFullName = _data.FileName
                End If
                Dim res As DialogResult = [Global].DisplaySaveResultFileDialog(Me, resultFileFullName)
                If res = DialogResult.OK Then
                    Dim resultFile As New System.IO.FileInfo(resultFileFullName)
                    ' The directory of the name held in resultFileFullName after an OK is stored
                    ' as the default result file directory.
                    S200Settings.ResultFileDirectory = resultFile.DirectoryName
                Else
                    Return False
                End If
            Loop Until SaveResultFileAs(resultFileFullName)

            If InstalledAddonPackages.GxpPackagedInstalled Then
                PerformDataExportAndBackup()
            End If
            ' Assigning the property its current value makes its setter run again after the save.
            Me.ActiveCycleWindow = _activeCycleWindow

            Return True
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
        ' Reached only when an exception was caught above.
        Return False
    End Function

    ''' <summary>
    ''' Falls back to Save As when there is no current file name, when _data.AllowSave is False, or
    ''' when GxP is installed and the final save has been done. Otherwise it may show the audit
    ''' trail dialog, then saves under the existing name.
    ''' </summary>
    Public Function SaveResultFile() As Boolean
        If (_data.ResultFileInformation.ResultFileFullName Is Nothing) OrElse (_data.ResultFileInformation.ResultFileFullName.Length = 0) _
                     OrElse Not _data.AllowSave _
                    OrElse (InstalledAddonPackages.GxpPackagedInstalled AndAlso _data.FinalSaveHasBeenPerformed) _
            Then
            Return Ask4FileNameAndSaveResultFile()
        End If
        If (InstalledAddonPackages.GxpPackagedInstalled And _data.AuditTrail.Activated) AndAlso _
            AuditTrailDialogBox.DoModal(Me, _data.AuditTrail, True) = DialogResult.Cancel Then
            Return False
        End If
        Return SaveResultFileAs(_data.ResultFileInformation.ResultFileFullName)
    End Function

    ''' <summary>
    ''' Writes auto-scale settings to axes 0, 2 and 3; axis 1 is not in the list. Each property
    ''' write applies to the axis currently chosen by AxisId. Axis 0 gets a minimum of 0, and axes 2
    ''' and 3 get -1000000. When enableAutoScale is False, only AxisAutoScale is left as it was and
    ''' the limits are still written.
    ''' </summary>
    Private Sub SetupAutoScaleParametersForRun(ByVal enableAutoScale As Boolean)
        With _sensorgramBChart
            For Each i As Short In New Short() {0, 2, 3}
                .AxisId = i
                If enableAutoScale Then
                    .AxisAutoScale = 2
                End If
                If i = 0 OrElse i = 1 Then
                    .AxisAutoMin = 0
                Else
                    .AxisAutoMin = -1000000.0F
                End If
                .AxisAutoMax = 1000000.0F
                .AxisAutoMinInc = 50
                .AxisAutoInc = 0.2F
            Next
            ' AxisId is reset to 0 so later chart property writes target axis 0.
            .AxisId = 0
        End With
    End Sub

    ''' <summary>
    ''' Readies the chart for a new cycle. If the reference line is visible, it is hidden, and the
    ''' UI is refreshed before the form is selected.
    ''' </summary>
    Private Sub PrepareChartForNewCycle()
        _sensorgramBChart.LabelId = 1

        SetupAutoScaleParametersForRun(True)
        If _referenceLine.Visible Then
            _referenceLine.Visible = False
            UpdateUserInterface()
            [Select]()
        End If
    End Sub

    'Log service level with Usagelog
    Private Shared Sub LogServiceModeLevelAtCycleStart()
        Select Case StateManager.Instance.ServiceModeLevel
            Case ServiceModeLevels.User
                UsageLog.LogUsage("ServiceMode-User-Cycle", LogClass.USAGE, LogType.COUNT)
                UsageLog.LogUsage("ServiceMode-User-Cycle", LogClass.USAGE, LogType.TIME)
            Case ServiceModeLevels.Advanced
                UsageLog.LogUsage("ServiceMode-Advanced-Cycle", LogClass.USAGE, LogType.COUNT)
                UsageLog.LogUsage("ServiceMode-Advanced-Cycle", LogClass.USAGE, LogType.TIME)
            Case ServiceModeLevels.Service
                UsageLog.LogUsage("ServiceMode-Service-Cycle", LogClass.USAGE, LogType.COUNT)
                UsageLog.LogUsage("ServiceMode-Service-Cycle", LogClass.USAGE, LogType.TIME)
            Case ServiceModeLevels.Internal
                UsageLog.LogUsage("ServiceMode-Internal-Cycle", LogClass.USAGE, LogType.COUNT)
                UsageLog.LogUsage("ServiceMode-Internal-Cycle", LogClass.USAGE, LogType.TIME)
        End Select
    End Sub

    ' information that is usually stored in seperate stream is stored in .dmp file if resultfile is copied to old format
    Private Sub ExportDumpFile()
        Try
            If Not _data.GetDataReader().AppDataStreams.ContainsKey(AppDataStreams.ConfigurationDump) Then
                Exit Sub
            End If
            Dim data As String = _data.GetDataReader().AppDataStreams(AppDataStreams.ConfigurationDump).StreamData
            Dim resultFileFullName As String = _data.ResultFileInformation.ResultFileFullName
            Dim resultFile As New System.IO.FileInfo(resultFileFullName)
            resultFileFullName = resultFileFullName.Substring(0, resultFileFullName.Length - resultFile.Extension.Length)
            resultFileFullName &= ".dmp"
            Dim sw As New System.IO.StreamWriter(resultFileFullName, False, System.Text.Encoding.GetEncoding(1252))
            Try
                sw.Write(data)
            Finally
                sw.Close()
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the report point table, formatted with the current culture's number format, next to
    ''' the result file. It uses the same base name with an ".rpt" extension, overwriting any
    ''' existing file in Windows-1252 encoding.
    ''' </summary>
    Private Sub AutoExportReportPointFile()
        Try
            Dim data As System.Text.StringBuilder = _data.GetReportPointTable(Globalization.NumberFormatInfo.CurrentInfo)
            Dim resultFileFullName As String = _data.ResultFileInformation.ResultFileFullName
            Dim resultFile As New System.IO.FileInfo(resultFileFullName)
            resultFileFullName = resultFileFullName.Substring(0, resultFileFullName.Length - resultFile.Extension.Length)
            resultFileFullName &= ".rpt"
            'Avoid "wrong" linebreaks in editor footnotes....
            data.Replace(vbLf, vbCrLf)
            Dim sw As New System.IO.StreamWriter(resultFileFullName, False, System.Text.Encoding.GetEncoding(1252))
            Try
                sw.Write(data.ToString)
            Finally
                sw.Close()
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Adding is allowed either when editing during a run is permitted or when the instrument's
    ''' MethodState is IDLE or lower in enum order. The dialog receives the reference line's x
    ''' position if the line is visible, otherwise the last x of the active curve.
    ''' </summary>
    Private Sub AddReportPoint()
        If (Me.AllowEditResultsDuringRun OrElse InstrumentManager.Instance.InstrumentState.MethodState <= MethodState.IDLE) Then
            Dim xPos As Double
            If _referenceLine.Visible Then
                xPos = _referenceLine.CurrentX
            Else
                xPos = Me._activeCurve.BDataCurve.GetLastX
            End If
            If ReportPointDialogBox.DoModal(Me, _data, CType(_toolStripCurveComboBox.SelectedItem, CurveItem), Me.AllowEditResultsDuringRun, xPos) = DialogResult.OK Then
                ' On OK, the table, markers, chart and UI are refreshed in that order, so the
                ' markers are drawn from the updated data before the chart repaints.
                Me.UpdateReportPointTable()
                Me.UpdateReportPointMarkers()
                Me._sensorgramBChart.Refresh()
                Me.UpdateUserInterface()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Editing requires exactly one selected report point and the same run-state rule as adding.
    ''' Unlike add and delete, the dialog is owned by the MDI parent.
    ''' </summary>
    Private Sub EditReportPoint()
        If Me._reportPointListView.SelectedItems.Count = 1 Then
            If (Me.AllowEditResultsDuringRun OrElse InstrumentManager.Instance.InstrumentState.MethodState <= MethodState.IDLE) Then
                If ReportPointDialogBox.DoModal(Me.MdiParent, _data, CType(Me._reportPointListView.SelectedItems(0).Tag, ReportPointItem), Me.AllowEditResultsDuringRun) = DialogResult.OK Then
                    Me.UpdateReportPointTable()
                    Me.UpdateReportPointMarkers()
                    Me._sensorgramBChart.Refresh()
                    Me.UpdateUserInterface()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deleting uses the same selection and run-state checks as editing, and the same refresh
    ''' sequence follows a confirmed deletion.
    ''' </summary>
    Private Sub DeleteReportPoint()
        If Me._reportPointListView.SelectedItems.Count = 1 Then
            If (Me.AllowEditResultsDuringRun OrElse InstrumentManager.Instance.InstrumentState.MethodState <= MethodState.IDLE) Then
                If DeleteReportPointDialogBox.DoModal(Me, _data, CType(Me._reportPointListView.SelectedItems(0).Tag, ReportPointItem)) = DialogResult.OK Then
                    Me.UpdateReportPointTable()
                    Me.UpdateReportPointMarkers()
                    Me._sensorgramBChart.Refresh()
                    Me.UpdateUserInterface()
                End If
            End If
        End If
    End Sub
    'Never change the sheetnames if you should wish to change them -
    'they are used by client software to distinguish different sheets.
    Friend Shared Sub ExportToExcel(ByVal fileName As String, ByVal data As DataManager)
        Dim workBook As New ExcelWorkBook
        workBook = New ExcelWorkBook
        With workBook
            FilePropertiesDialogBox.ExportToExcel(data, .CreateWorkSheet("File properties"))
            If InstalledAddonPackages.GxpPackagedInstalled AndAlso data.AuditTrail.Exists Then
                AuditTrailDialogBox.ExportToExcel(data, .CreateWorkSheet("Audit trail"))
            End If
            .CreateWorkSheet("Report points").InsertTabSeparatedText(data.GetReportPointTable(_excludedKeywords, _renamedKeywords, Globalization.NumberFormatInfo.CurrentInfo).ToString())
            .Save(fileName)
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Detaches this form from the main window when it stops being the active MDI child. The
    ''' toolstrip is removed from the main panel, the event-log popup is closed, and the combo box
    ''' and main toolbar handlers are unhooked so the main toolbar no longer drives this form.
    ''' </summary>
    Private Sub RemoveToolstripAndEventHandlers()
        [Global].mainForm_gb._toolStripPanel.Controls.Remove(_toolStrip)
        _thisMdiFormIsActive = False
        EventLogForm.ClosePopup()
        RemoveHandler _cycleToolStripComboBox.SelectedIndexChanged, AddressOf Me._cycleToolStripComboBox_SelectedIndexChanged
        RemoveHandler _toolStripCurveComboBox.SelectedIndexChanged, AddressOf Me._toolStripCurveComboBox_SelectedIndexChanged
        RemoveHandler [Global].mainForm_gb.ReferenceLineToolbarButton_Click, AddressOf Me._referenceLineMenuItem_Click
        RemoveHandler [Global].mainForm_gb.AddReportPointToolbarButton_Click, AddressOf Me._addReportPointMenuItem_Click
        [Global].mainForm_gb.ReferenceLineToolbarButton.Enabled = False
        _referenceLine.Active = False
    End Sub

#End Region

#Region "Toolstrip eventhandlers"
    ''' <summary>
    ''' The reference check avoids reassigning ActiveCycleWindow when the combo box already shows
    ''' the active window.
    ''' </summary>
    Private Sub _cycleToolStripComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _activeCycleWindow IsNot _cycleToolStripComboBox.SelectedItem Then
            ' update and redraw curves from selected cyclewindow
            ActiveCycleWindow = CType(_cycleToolStripComboBox.SelectedItem, WindowItem)
        End If
    End Sub

    ''' <summary>
    ''' Records the curve the user picked in _lastUserActivatedCurve, in addition to making it
    ''' active.
    ''' </summary>
    Private Sub _toolStripCurveComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _activeCurve IsNot _toolStripCurveComboBox.SelectedItem Then
            ActiveCurve = CType(_toolStripCurveComboBox.SelectedItem, CurveItem)
            _lastUserActivatedCurve = ActiveCurve
        End If
    End Sub
#End Region

#Region "Bchart eventhandlers"
    ''' <summary>
    ''' Only activateMode 1 is handled. The first SensorgramCurve whose ChartCurveId equals the
    ''' event's curve id becomes the active curve and is recorded as user-activated.
    ''' </summary>
    Private Sub _sensorgramBChart_ActivateCrv(ByVal sender As Object, ByVal e As AxBchartLib._DBchartEvents_ActivateCrvEvent) Handles _sensorgramBChart.ActivateCrv
        Try
            If e.activateMode = 1 Then
                ' update and redraw curves from selected cyclewindow
                For Each curve As SensorgramCurve In _sensorgramArray
                    If curve.ChartCurveId = e.nCrvId Then
                        If _activeCurve IsNot curve.Curve Then
                            ActiveCurve = curve.Curve
                            _lastUserActivatedCurve = ActiveCurve
                        End If
                        Exit Sub
                    End If
                Next
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

#Region "Eventlog eventhandlers"
    ''' <summary>
    ''' Delegates to the menu handler so the button and the menu item toggle the same popup and
    ''' check state.
    ''' </summary>
    Private Sub _eventLogToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _eventLogToolStripButton.Click
        Try
            _eventLogMenuItem_Click(sender, e)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the event-log popup. When opening, it is placed at the bottom-right corner of the
    ''' main toolstrip panel in screen coordinates. A closed handler is attached so both check marks
    ''' clear if the popup closes on its own.
    ''' </summary>
    Private Sub _eventLogMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _eventLogMenuItem.Click
        Try
            If EventLogForm.IsVisible() Then
                EventLogForm.ClosePopup()
                _eventLogToolStripButton.Checked = False
                _eventLogMenuItem.Checked = False
            Else
                Dim rect As Rectangle = [Global].mainForm_gb._toolStripPanel.RectangleToScreen(New Rectangle([Global].mainForm_gb._toolStripPanel.Location, [Global].mainForm_gb._toolStripPanel.Size))
                Dim popupLocation As New Point(rect.Right, rect.Bottom)
                Dim popup As EventLogForm = EventLogForm.Popup(Me, popupLocation, _data, ActiveCycleWindow.Cycle)
                AddHandler popup.EventLogPopupClosed, AddressOf _eventLogForm_EventLogPopupClosed
                _eventLogToolStripButton.Checked = True
                _eventLogMenuItem.Checked = True
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each Popup call adds a new handler, so it is removed here to stop a later popup from
    ''' triggering it twice.
    ''' </summary>
    Private Sub _eventLogForm_EventLogPopupClosed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim closedForm As EventLogForm = CType(sender, EventLogForm)
            RemoveHandler closedForm.EventLogPopupClosed, AddressOf _eventLogForm_EventLogPopupClosed
            _eventLogToolStripButton.Checked = False
            _eventLogMenuItem.Checked = False
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

#Region "Save menu eventhandlers"
    Private Sub _saveMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _saveMenuItem.Click
        Try
            ' The Boolean result is ignored; failures are reported inside the save methods.
            SaveResultFile()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _saveAsMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _saveAsMenuItem.Click
        Try
            Ask4FileNameAndSaveResultFile()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

#Region "Splitter eventhandlers"
    ''' <summary>
    ''' Stores the split position as a fraction of the client height; for example, a position of 300
    ''' in a 600-pixel-high client gives 0.5. The height check avoids dividing by zero when the
    ''' client area has no height.
    ''' </summary>
    Private Sub _splitter_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles _splitter.SplitterMoved
        Try
            If Me.ClientSize.Height > 0 Then
                _graphHeightPercent = CSng(_splitter.SplitPosition) / CSng(Me.ClientSize.Height)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

End Class
