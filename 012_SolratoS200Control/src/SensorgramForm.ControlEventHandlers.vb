' Handles the sensorgram window's events: menu commands, chart events, report point list actions
' and notifications from the result data object. Each handler wraps its work in Try/Catch and
' shows any exception in a dialog, so no error leaves the event. Most handlers that change the
' chart or data then call UpdateUserInterface, which keeps menu and checkbox state in step with
' them. The _updatingUserInterface flag stops the lock-scale checkbox handler from acting while
' that refresh sets the box. Chart properties such as AxisMax act on whichever axis AxisId last
' selected, so AxisId must be set before them.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.SharedModules

Partial Public Class SensorgramForm
  Inherits System.Windows.Forms.Form

#Region "properties"

#End Region

  ''' <summary>
  ''' Stores the splitter position as a fraction of the client width, so the report point table can
  ''' keep its share when the form is resized; for example, a split at 300 px in a 1200 px client
  ''' area gives 0.25. A zero width, such as when the form is minimized, is skipped so that no
  ''' Infinity or NaN is stored.
  ''' </summary>
  Private Sub _splitter2_SplitterMoved(ByVal sender As Object, ByVal e As SplitterEventArgs) Handles _splitter2.SplitterMoved
    Try
      If ClientSize.Width > 0 Then
        _reportPointTableWidthPercent = CSng(_splitter2.SplitPosition) / CSng(ClientSize.Width)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _sensorgramMarkersMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _sensorgramMarkersMenuItem.Click
    Try
      SensorgramMarkersDialogBox.ShowDialog(Me)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' Autoscales every visible axis. AutoRedraw is off for the whole batch so the chart does not
  ''' redraw after each axis change, and the Finally block turns it back on even if a step fails.
  ''' Event labels are removed before rescaling and rebuilt by UpdateEventMarkers afterwards, so
  ''' they are placed on the new scales.
  ''' </summary>
  Private Sub _adjustScaleMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _adjustScaleMenuItem.Click
    Try
      With _sensorgramBChart
        Dim format As Short
        Dim mode As Integer

        Try
          .AutoRedraw = False

          RemoveEventLabels()
          ' Set X and Y axis scaling to automatic
          For Each axis As Short In New Short() {BChart.CONST_AXIS_YL, BChart.CONST_AXIS_X, BChart.CONST_AXIS_YR}
            ' AxisId selects which axis the following AxisVisible read and the adjust calls refer
            ' to.
            .AxisId = axis
            If .AxisVisible = True Then
              ' The right Y axis is adjusted with the MEDIA flag, while the left Y and X axes use
              ' QUANTITY; both flag sets include UPDATE.
              If axis = BChart.CONST_AXIS_YR Then
                mode = BChart.CONST_ADJUST_UPDATE Or BChart.CONST_ADJUST_MEDIA
              Else
                mode = BChart.CONST_ADJUST_UPDATE Or BChart.CONST_ADJUST_QUANTITY
              End If
              ' Axes whose tick labels are time-formatted also get the MANY and NICE flags. If the
              ' format query does not succeed, the plain mode is used.
              If BChart5.cTickGetLabelFormat(.lChart, axis, format) = BChart.LIB_STA_SUCCESS AndAlso format = BChart.CONST_SCALE_TIME Then
                BChart5.cAxisAdjustScale(.lChart, axis, mode Or BChart.CONST_ADJUST_MANY Or BChart.CONST_ADJUST_NICE)
              Else
                ' Adjust scale
                BChart5.cAxisAdjustScale(.lChart, axis, mode)
              End If
            End If
          Next

          ' Give the software chance to do its updating 
          UpdateEventMarkers()
          ' Remove undo items from stack
          BChart5.cZoomDeleteStack(.lChart)
          ' Runs before AutoRedraw is restored, so the interface update is part of the same batch.
          UpdateUserInterface()
        Finally
          .AutoRedraw = True
        End Try
      End With
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' Restores the scale most recently pushed onto the chart's zoom stack. The adjust and scale
  ''' commands empty that stack, so this goes back no further than the last of those commands.
  ''' </summary>
  Private Sub _unzoomMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _unzoomMenuItem.Click
    Try
      BChart5.cZoomPopScale(_sensorgramBChart.lChart)
      UpdateUserInterface()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' The zoom stack is cleared after the dialog, so unzoom cannot bring back scales from before the
  ''' user's manual settings.
  ''' </summary>
  Private Sub _scaleMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _scaleMenuItem.Click
    Try
      ScaleDialogBox.DoModal(mainForm_gb, _sensorgramBChart, _data, ActiveCycleWindow)
      BChart5.cZoomDeleteStack(_sensorgramBChart.lChart)
      UpdateUserInterface()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' Edits the sensorgram title, which the chart holds as label 1. The early return matters because
  ''' the chart double-click handler calls this method directly, bypassing the menu item's enabled
  ''' state.
  ''' </summary>
  Private Sub _titleMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _titleMenuItem.Click
    Try
      If (_activeCycleWindow Is Nothing) OrElse Not _titleMenuItem.Enabled Then
        Return
      End If
      _sensorgramBChart.LabelId = 1
      Dim title As String = _sensorgramBChart.LabelText
      If SensorgramTitleDialogBox.DoModal(Me, title) = True Then
        ' LabelId is selected again before writing, so the new text goes to label 1 whatever label
        ' is selected at that point.
        _sensorgramBChart.LabelId = 1
        _sensorgramBChart.LabelText = title
        _sensorgramBChart.Refresh()
        ' Stores the caption in the result data for this cycle and window number, so it is kept
        ' beyond the chart's display.
        _data.GetDataModifier.SetSensorgramCaption(_activeCycleWindow.Cycle, _activeCycleWindow.WindowNumber, title)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' Opens the method stored in the result file, and beeps if there is none. A method form already
  ''' open for the same result file is reused. If that form has unsaved edits, the user chooses: Yes
  ''' closes it without questions and falls through to open a fresh copy, and No just shows the
  ''' edited form.
  ''' </summary>
  Private Sub _mdlMethodMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _mdlMethodMenuItem.Click
    Try
      If Not _data.Method.IsAvailable Then
        Beep()
        Exit Sub
      End If

      ' Check if the method has been opened from this result file
      Dim methodForms As ArrayList = mainForm_gb.GetMethodForms
      ' The loop continues after a Yes, so any further form for the same file is checked in the
      ' same way.
      For Each existingForm As MethodForm In methodForms
        If existingForm.IsMemberOfResultFile(_data.ResultFileInformation.ResultFileFullName) Then
          If existingForm.Dirty Then
            Select Case MyMessageBox.Show(OneParameterMessageResourceId.RevertToMethodInResultFile, _
                                          _data.ResultFileInformation.ResultFileName, _
                                          MessageBoxButtons.YesNo, _
                                          MessageBoxIcon.Question)

              Case DialogResult.Yes
                existingForm.CloseWithoutQuestions()
              Case DialogResult.No
                existingForm.Show()
                Exit Sub
            End Select
          Else
            existingForm.Show()
            Exit Sub
          End If
        End If
      Next

      ' Reached only when no form for this file was shown. The form gets the result file path, the
      ' method title and the method text.
      Dim form As New MethodForm
      form.Show(mainForm_gb, _data.ResultFileInformation.ResultFileFullName, _
                _data.Method.Title, _
                _data.Method.Method)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ''' <summary>
  ''' Follows the same reuse-or-revert pattern as the method command, but uses the wizard
  ''' application data stream and beeps when that stream is absent.
  ''' </summary>
  Private Sub _wizardMDLMethodMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _wizardMDLMethodMenuItem.Click
    Try
      If Not _data.GetDataReader.AppDataStreams.ContainsKey(AppDataStreams.Wizard) Then
        Beep()
        Exit Sub
      End If

      ' Check if the method has been opened from this result file
      Dim methodForms As ArrayList = mainForm_gb.GetMethodForms
      For Each existingForm As MethodForm In methodForms
        If existingForm.IsMemberOfResultFile(_data.ResultFileInformation.ResultFileFullName) Then
          If existingForm.Dirty Then
            Select Case MyMessageBox.Show(OneParameterMessageResourceId.RevertToMethodInResultFile, _
                                          _data.ResultFileInformation.ResultFileName, _
                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question)

              Case DialogResult.Yes
                existingForm.CloseWithoutQuestions()
              Case DialogResult.No
                existingForm.Show()
                Exit Sub
            End Select
          Else
            existingForm.Show()
            Exit Sub
          End If
        End If
      Next

      ' The key was checked at the top, so this lookup finds the stream.
      Dim mdl As String = _data.GetDataReader.AppDataStreams(AppDataStreams.Wizard).StreamData

      Dim form As New MethodForm
      ' The title is the result file name with a suffix; for example, run1 gives "run1:Wizard
      ' Method".
      form.Show(mainForm_gb, _data.ResultFileInformation.ResultFileFullName, _
                _data.ResultFileInformation.ResultFileName & ":Wizard Method", mdl)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _referenceLineMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _referenceLineMenuItem.Click
    Try
      ' Toggles the reference line, then MyBase.Select returns focus to the form itself after the
      ' menu click.
      _referenceLine.Visible = Not _referenceLine.Visible
      UpdateUserInterface()
      MyBase.Select()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _baselineMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _baselineMenuItem.Click
    Try
      ' Toggles only the baseline part of the reference line; its own visibility is left as it is.
      _referenceLine.BaselineVisible = Not _referenceLine.BaselineVisible
      UpdateUserInterface()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub

  ' ===========================================
  ' 2. Sensorgram BChart eventlisteners
  ' ===========================================
  Private Sub _sensorgramBChart_DlgBoxShow(ByVal sender As System.Object, ByVal e As AxBchartLib._DBchartEvents_DlgBoxShowEvent) Handles _sensorgramBChart.DlgBoxShow
    Try
      ' For chart dialog codes 1, 2 and 7, the application's scale dialog is shown instead, and
      ' bCancel stops the chart from opening its own. Other codes pass through to the chart
      ' unchanged.
      Select Case e.nDlgBox
        Case 1, 2, 7
          ScaleDialogBox.DoModal(mainForm_gb, _sensorgramBChart, _data, ActiveCycleWindow)
          e.bCancel = True
      End Select
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _sensorgramBChart_MouseDblClk(ByVal sender As System.Object, ByVal e As AxBchartLib._DBchartEvents_MouseDblClkEvent) Handles _sensorgramBChart.MouseDblClk
    Try
      ' Hit-tests the double-click position. Object 101 opens the title editor, and the current
      ' scale is first pushed onto the zoom stack, so unzoom can return to it.
      Dim object_nr As Integer = BChart5.cPt2Obj(_sensorgramBChart.lChart, e.x, e.y)

      If object_nr = 101 Then
        BChart5.cZoomPushScale(_sensorgramBChart.lChart)
        ' The title handler ignores its sender and event arguments, so Nothing is passed for both.
        _titleMenuItem_Click(Nothing, Nothing)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _sensorgramBChart_ScaleChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _sensorgramBChart.ScaleChange
    Try
      With _sensorgramBChart
        ' If user has manually set an axis max value of 0 set it back to automatic with stepsize of 1
        .AxisId = BChart.CONST_AXIS_X
        ' An X range narrower than 1 is widened to whole numbers around it; for example, a min of
        ' 2.3 and a max of 2.8 become 2 and 3. Max is rounded up and min rounded down, so the
        ' original range stays inside the new one.
        If .AxisMax - .AxisMin < 1 Then
          .AxisMax = CSng(System.Math.Ceiling(.AxisMax))
          .AxisMin = CSng(System.Math.Floor(.AxisMin))
          .AxisMinor = -1
          .AxisMajor = -1
          ' The range is changed while the X axis is selected. Only after that is the left Y axis selected.
          .AxisId = BChart.CONST_AXIS_YL
        End If

        UpdateUserInterface()
      End With
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _sensorgramBChart_Zoom(ByVal sender As Object, ByVal e As AxBchartLib._DBchartEvents_ZoomEvent) Handles _sensorgramBChart.Zoom
    ' Zooming changes which menu actions apply, such as unzoom, so the interface is refreshed.
    Try
      ' Do update action.
      UpdateUserInterface()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _lockScaleCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _lockScaleCheckBox.CheckedChanged
    Try
      ' Ignores changes made by UpdateUserInterface itself and the indeterminate state, so only
      ' user clicks change the chart.
      If _updatingUserInterface = True Then
        Return
      End If
      If _lockScaleCheckBox.CheckState = CheckState.Indeterminate Then
        Return
      End If

      With _sensorgramBChart
        ' Checked sets AxisAutoScale to 0 on all three axes. Unchecked sets it to 2 only on axes
        ' that are 0, so an axis with any other nonzero mode keeps that mode.
        For Each axis As Short In New Short() {BChart.CONST_AXIS_X, BChart.CONST_AXIS_YL, BChart.CONST_AXIS_YR}
          .AxisId = axis
          If _lockScaleCheckBox.Checked Then
            .AxisAutoScale = 0
          ElseIf .AxisAutoScale = 0 Then
            .AxisAutoScale = 2
          End If
        Next
      End With
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ' ===========================================
  ' 3. Overlay eventlisteners
  ' ===========================================
  Private Sub _showOnlyCurrentCurveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _showOnlyCurrentCurveMenuItem.Click
    Try
      ' The three overlay commands differ only in the mode passed to ChangeOverlayMode, and they
      ' report errors through ExceptionManager rather than ExceptionDialogBox.
      ChangeOverlayMode(SensorgramOverlayMode.ShowOnlyActiveCurve)
    Catch ex As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _showCurvesOfSameTypeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _showCurvesOfSameTypeMenuItem.Click
    Try
      ChangeOverlayMode(SensorgramOverlayMode.ShowCurvesOfSameType)
    Catch ex As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _showAllCurvesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _showAllCurvesMenuItem.Click
    Try
      ChangeOverlayMode(SensorgramOverlayMode.ShowAllCurves)
    Catch ex As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
  '===========================================
  ' 4. Wizard results
  '===========================================
  Private Sub _wizardResultsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _wizardResultsMenuItem.Click
    Try
      ' Shows the wizard results; errors go to ExceptionManager as in the overlay handlers.
      DisplayWizardResults()
    Catch ex As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _resultFileEnvironmentMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _resultFileEnvironmentMenuItem.Click
    Try
      ' Builds one "key = value" line per environment variable under a header line. With no
      ' variables, the message shows only the header. Both the message and any error dialog are
      ' owned by the main form.
      Dim txt As New StringBuilder
      txt.Append("Result file environment variables:")
      For Each variable As EnvironmentVariableItem In _data.EnvironmentVariables
        txt.Append(vbCrLf)
        txt.Append(variable.Key)
        txt.Append(" = ")
        txt.Append(variable.Value)
      Next
      MessageDialogBox.MessageBox(mainForm_gb, txt.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(mainForm_gb, ex)
    End Try
  End Sub
  Private Sub _resultFileBioconfMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _resultFileBioconfMenuItem.Click
    Try
      If _data.AppDataStreams.ContainsKey("Bioconf") Then
        Dim bioconfXml As String
        bioconfXml = _data.AppDataStreams("Bioconf").StreamData

        ' Line feeds become CRLF pairs so that the Windows dialog text shows the XML on separate
        ' lines.
        bioconfXml = bioconfXml.Replace(vbLf, vbCrLf)

        Dim dlg As New InfoDialogBox("Bioconf Values", "The content of Bioconf when run was started:", bioconfXml)
        dlg.ShowDialog()
      Else
        MessageDialogBox.MessageBox(mainForm_gb, "No bioconf values in result file", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(mainForm_gb, ex)
    End Try
  End Sub
  Private Sub _runDataManager_DisplayMessage(ByVal sender As System.Object, ByVal e As Solrato.Data.ControlDataManagement.DisplayMessageEventArgs) Handles _runDataManager.DisplayMessage
    Try
      ' The run data manager asks the user through this event, and the chosen button is written
      ' back into the event arguments for it to read.
      e.ReturnValue = MessageDialogBox.MessageBox(Me, e.Message, e.Buttons, e.Icon)
    Catch ex As Exception
      Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
  ' ===========================================
  ' 5. Notebook eventlisteners
  ' ===========================================
  Private Sub _notebookMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _notebookMenuItem.Click
    Try
      ' Only an OK result writes the notebook back through the data modifier, using the text as
      ' the dialog left it; any other result leaves the stored notebook unchanged.
      Dim text As String = _data.GetDataReader.ResultFileInformation.Notebook
      If NotebookDialogBox.DoModal(MdiParent, text) = DialogResult.OK Then
        _data.GetDataModifier.SetNotebook(text)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(MdiParent, ex)
    End Try
  End Sub
  Private Sub _auditTrailMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _auditTrailMenuItem.Click
    Try
      ' Opened here with False, while the audit trail request below passes True and checks the
      ' result.
      AuditTrailDialogBox.DoModal(MdiParent, _data.AuditTrail, False)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(MdiParent, ex)
    End Try
  End Sub
  ' ===========================================
  ' 6. Report point eventlisteners
  ' ===========================================
  Private Sub _reportPointListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reportPointListView.SelectedIndexChanged
    Try
      If _reportPointListView.SelectedItems.Count > 0 Then
        ' The first selected item's Tag holds its ReportPointItem. Selecting it makes that point's
        ' curve active, even when curves are not overlaid, and moves the reference line to the
        ' point's time.
        Dim reportPoint As ReportPointItem = CType(_reportPointListView.SelectedItems(0).Tag, ReportPointItem)

        ' Report point go to the appropriate curve also if the curves are not overlayed.
        If ActiveCurve Is reportPoint.Curve = False Then
          ActiveCurve = reportPoint.Curve
        End If

        _referenceLine.MoveToX(reportPoint.Time)
      End If

      ' Runs even when nothing is selected, so the commands that depend on a selection are updated
      ' too.
      UpdateUserInterface()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _reportPointListView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reportPointListView.DoubleClick
    Try
      EditReportPoint()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(MdiParent, ex)
    End Try
  End Sub
  Private Sub _reportPointListView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _reportPointListView.KeyDown
    Try
      ' The Delete key removes the selected report point, the same as the delete menu commands.
      If e.KeyCode = Keys.Delete Then
        DeleteReportPoint()
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _addReportPointMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _addReportPointMenuItem.Click, _addReportPointContextMenuItem.Click
    Try
      ' Handles both the main menu item and the context menu item.
      AddReportPoint()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  ' ===========================================
  ' 7. Audittrail ask / save etc.
  ' ===========================================
  Private Sub _data_AskForAuditTrailChanges(ByVal sender As Object, ByVal e As Solrato.Data.ControlDataManagement.AskForAuditTrailEventArgs) Handles _data.AskForAuditTrailChanges
    Try
      ' Cancels the pending data operation unless the user confirms the audit trail dialog with
      ' OK.
      If AuditTrailDialogBox.DoModal(Me, _data.AuditTrail, True) <> DialogResult.OK Then
        e.Cancel = True
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _data_Saved(ByVal sender As Object, ByVal e As Solrato.Data.ControlDataManagement.SavedEventArgs) Handles _data.Saved
    Try
      ' Handled lets only one handler process a save: an event already handled is skipped, and
      ' this one marks it handled at the end.
      If e.Handled Then Return
      ' Automatic exports run only on the final save: the dump file only when its setting is on
      ' and the dump stream exists, and the report point file when its own setting is on. The
      ' caption is refreshed on every save.
      If e.IsFinalSave Then
        ' Dump DAT-file if needed
        If S200Settings.InternalAutoSaveDumpFiles AndAlso _data.AppDataStreams.ContainsKey(AppDataStreams.Dump) Then
          ExportDumpFile()
        End If
        If S200Settings.InternalAutoSaveReportPointFiles Then
          AutoExportReportPointFile()
        End If
      End If
      SetWindowCaption()
      e.Handled = True
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _editReportPointMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _editReportPointMenuItem.Click, _editReportPointContextMenuItem.Click
    Try
      EditReportPoint()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _deleteReportPointMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deleteReportPointMenuItem.Click, _deleteReportPointContextMenuItem.Click
    Try
      DeleteReportPoint()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _reportPointContextMenu_Opened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reportPointContextMenu.Opened
    Try
      ' Context items copy the enabled state that UpdateUserInterface set on the main menu items,
      ' so both menus offer the same actions.
      _addReportPointContextMenuItem.Enabled = _addReportPointMenuItem.Enabled
      _editReportPointContextMenuItem.Enabled = _editReportPointMenuItem.Enabled
      _deleteReportPointContextMenuItem.Enabled = _deleteReportPointMenuItem.Enabled
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _filePropertiesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _filePropertiesMenuItem.Click
    Try
      FilePropertiesDialogBox.DoModal(Me, _data)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _closeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeMenuItem.Click
    Try
      Close()
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _dumpDataMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _dumpDataMenuItem.Click
    Try
      ' Beeps when the result file holds no dump stream; otherwise the dump text opens in a
      ' MethodForm through its two-argument Show.
      If Not _data.GetDataReader.AppDataStreams.ContainsKey(AppDataStreams.Dump) Then
        Beep()
        Exit Sub
      End If

      Dim dumpfile As String = _data.GetDataReader.AppDataStreams(AppDataStreams.Dump).StreamData

      Dim form As New MethodForm
      form.Show(mainForm_gb, dumpfile)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
  Private Sub _exportReportPointTableMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _exportReportPointTableMenuItem.Click
    Dim path As String = ""
    Try
      ' An empty path means the user cancelled the file dialog, and then nothing is written.
      path = GetExportSaveFilePath(".rpt", "Report Point Files (*.rpt)|*.rpt")
      If Not String.IsNullOrEmpty(path) Then
        Dim txt As StringBuilder = _data.GetReportPointTable(_excludedKeywords, _renamedKeywords, System.Globalization.NumberFormatInfo.CurrentInfo)
        ' The table comes with line feeds only, and is converted to CRLF line breaks before it is
        ' written.
        txt.Replace(vbLf, vbCrLf)

        Try
          ' Any failure while creating or writing the file shows a save-failed message and ends
          ' the command. Other errors reach the outer handler.
          Using sw As StreamWriter = File.CreateText(path)
            sw.Write(txt.ToString)
          End Using
        Catch
          MyMessageBox.Show(MessageResourceId.FailedToSaveReportPointTable, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Exit Sub
        End Try
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(Me, ex)
    End Try
  End Sub
End Class
