' Binds a loaded result file (the DataManager in _data) to the sensorgram chart, the cycle and
' curve combo boxes, and the form's menus and toolbar buttons. Initialize stores the data manager,
' fills the combo boxes and selects the first cycle window. Setting ActiveCycleWindow rebuilds the
' SensorgramCurve list and then refreshes markers, the curve combo, the overlay and the UI, while
' setting ActiveCurve decides whether the overlay needs a redraw. UpdateUserInterface recomputes
' enabled, visible and checked states from the instrument method state, service mode level, GxP
' add-on and file save flags. These members share _data, _activeCycleWindow, _activeCurve,
' _sensorgramArray and _overlayMode, so the order of the update calls matters.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.SharedModules

Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
Imports Solrato.Windows.Forms.ReportControl

Imports log4net
#End Region

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form

#Region " Member Variables "

#End Region

    ''' <summary>
    ''' Window number this form shows during a run; UpdateUserInterface enables the Close menu item
    ''' only while it is negative.
    ''' </summary>
    Public Property WindowIdDuringRun() As Integer
        Get
            Return _windowIdDuringRun
        End Get
        Set(ByVal value As Integer)
            ' Assigning -1 also drops the run data manager. Other negative values keep it,
            ' although they still enable Close.
            If value = -1 Then
                _runDataManager = Nothing
            End If
            _windowIdDuringRun = value
        End Set
    End Property

    ''' <summary>
    ''' When true, adding, editing and deleting report points and editing the title stay enabled
    ''' above MethodState IDLE. The Add Report Point toolbar button is also shown only while this is
    ''' true.
    ''' </summary>
    Public Property AllowEditResultsDuringRun() As Boolean
        Get
            Return _allowEditResultsDuringRun
        End Get
        Set(ByVal value As Boolean)
            _allowEditResultsDuringRun = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved lazily and cached in _createdByMethodOrTemplate, starting from Unknown. A missing
    ''' template stream returns None without caching it. An unavailable template, or a
    ''' TemplateFileType not handled below, leaves Unknown, so the wizard is read again on the next
    ''' call; UpdateUserInterface reads this twice per refresh.
    ''' </summary>
    Public ReadOnly Property CreatedByMethodOrTemplate() As CreatedFromMethodOrTemplate
        Get
            If _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.Unknown Then
                If Not _data.AppDataStreams.ContainsKey(AppDataStreams.WizardTemplate) Then
                    Return CreatedFromMethodOrTemplate.None
                End If
                Try
                    Dim wizard As New WizardService(_data)
                    If wizard.IsTemplateAvailabe() Then
                        Select Case wizard.WizardDefinition.TemplateFileType
                            Case TemplateFileTypes.Method
                                _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.Method
                            Case TemplateFileTypes.None
                                _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.None
                            Case TemplateFileTypes.WizardTemplate
                                _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.Template
                        End Select
                    End If
                Catch ex As Exception
                    ' Any failure while reading the wizard definition is cached as None, which
                    ' keeps the method and template menu items hidden.
                    _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.None
                End Try
            End If
            Return _createdByMethodOrTemplate
        End Get
    End Property

    ''' <summary>
    ''' Example: with title T and file title F on a file that cannot be saved, the caption becomes
    ''' "T : F: Read Only". A title of "Sensorgram" or an empty title falls back to the file title
    ''' alone.
    ''' </summary>
    Private Sub SetWindowCaption()
        Dim readOnlyText As String = ""
        If Not _data.AllowSave Then
            readOnlyText = ": Read Only"
        End If
        If _activeCycleWindow IsNot Nothing AndAlso _activeCycleWindow.SensorgramTitle <> "Sensorgram" AndAlso _activeCycleWindow.SensorgramTitle <> "" Then
            Text = _activeCycleWindow.SensorgramTitle & " : " & S200Utils.GetFileTitle(_data.FileName) & readOnlyText
            Return
        End If
        Text = S200Utils.GetFileTitle(_data.FileName) & readOnlyText
    End Sub

    ''' <summary>
    ''' Setting this always updates the caption and discards the previous window's curves. The
    ''' rebuild and refresh steps run only when the file has at least one cycle.
    ''' </summary>
    Public Property ActiveCycleWindow() As WindowItem
        Get
            Return _activeCycleWindow
        End Get
        Set(ByVal value As WindowItem)
            _activeCycleWindow = value
            SetWindowCaption()

            Dim sensorgram As SensorgramCurve
            Dim curveList As ArrayList

            ' The old SensorgramCurve objects are disposed and the list is cleared, so the chart
            ' keeps only the curves of the new window.
            For Each sensorgram In _sensorgramArray
                sensorgram.Dispose()
            Next
            _sensorgramArray.Clear()

            If _data.Cycles.Count > 0 Then
                ' Takes the curves of the new window's cycle and window number; each one is
                ' wrapped in a SensorgramCurve bound to the chart, with its report point markers
                ' set up before it is stored.
                curveList = _data.GetDataReader().GetCurves(New DataSelection(value.Cycle.Name, value.WindowNumber))
                For Each curve As CurveItem In curveList
                    sensorgram = New SensorgramCurve(curve, value, _data, _sensorgramBChart)
                    sensorgram.UpdateReportPointMarkersAndLabels()
                    _sensorgramArray.Add(sensorgram)
                Next

                _sensorgramBChart.LabelId = 1
                _sensorgramBChart.LabelText = value.SensorgramCaption

                ' Order matters here: UpdateCurveComboBox picks the active curve from the freshly
                ' built list, and only then are the overlay and the menu states recomputed.
                EventLogForm.UpdateEventLog(Me, _data, value.Cycle)
                UpdateEventMarkers()
                UpdateCurveComboBox()
                UpdateOverlayPlot()
                UpdateUserInterface()
            End If
        End Set
    End Property

    Public ReadOnly Property ReferenceLine() As ReferenceLine
        Get
            Return _referenceLine
        End Get
    End Property

    Public ReadOnly Property ResultFile() As DataManager
        Get
            Return _data
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when the same curve is assigned again. A redraw happens when moving from no
    ''' curve, always in ShowOnlyActiveCurve, and in ShowCurvesOfSameType only when the CurveClass
    ''' changes. ShowAllCurves keeps the first rule only.
    ''' </summary>
    Private Property ActiveCurve() As CurveItem
        Get
            Return _activeCurve
        End Get
        Set(ByVal value As CurveItem)
            If _activeCurve IsNot value Then
                Dim updatePlot As Boolean = False
                If _activeCurve Is Nothing Then
                    updatePlot = True
                End If

                Select Case _overlayMode
                    Case SensorgramOverlayMode.ShowCurvesOfSameType
                        ' Example: in ShowCurvesOfSameType, switching between two curves that
                        ' share a CurveClass leaves updatePlot False. Only the highlighted curve
                        ' and the reference line change.
                        updatePlot = _activeCurve Is Nothing OrElse Not (value.BDataCurve.CurveClass = _activeCurve.BDataCurve.CurveClass)
                    Case SensorgramOverlayMode.ShowOnlyActiveCurve
                        updatePlot = True
                    Case SensorgramOverlayMode.ShowAllCurves
                End Select

                _activeCurve = value
                ' The combo box belongs to the shared MDI tool strip, so it is synced only while
                ' this form is the active child.
                If _thisMdiFormIsActive Then
                    _toolStripCurveComboBox.SelectedItem = _activeCurve
                End If

                ' The reference line follows the SensorgramCurve bound to the new curve. It
                ' receives Nothing when no bound curve is found.
                Dim boundCurve As SensorgramCurve = GetBoundSensorgramCurve(_activeCurve)
                _referenceLine.ActiveCurve = boundCurve
                If boundCurve IsNot Nothing Then
                    boundCurve.MakeActiveInChart()
                End If

                If updatePlot Then
                    UpdateOverlayPlot()
                    UpdateUserInterface()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Registers a reference on the data manager, fills the combo boxes and selects window 0 of
    ''' cycle 0. Any failure, such as a file without cycles or windows, leaves no active window, but
    ''' chart setup still runs afterwards.
    ''' </summary>
    Public Sub Initialize(ByVal data As DataManager)
        _data = data
        Text = S200Utils.GetFileTitle(_data.FileName)
        ResultFileReferenceCounter.AddReference(data)

        Try
            ' Subtracted dips are added only at Internal service level, and only for a form not
            ' created for a run. The run overload sets _runDataManager before calling this method.
            If StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal And _runDataManager Is Nothing Then
                AddSubtractedDips()
            End If
            UpdateCycleComboBox()
            UpdateCurveComboBox()
            ActiveCycleWindow = data.Cycles(0).Windows(0)
        Catch ex As Exception
            _activeCycleWindow = Nothing
        End Try

        BChart5.cChartMaskErrMsgStatus(_sensorgramBChart.lChart, 2, 0)

        With _sensorgramBChart
            .AutoZoom = True
            ' Turns on automatic scaling for axes 0, 2 and 3 before the chart scale is
            ' recalculated.
            For Each axisId As Short In New Short() {0, 2, 3}
                .AxisId = axisId
                .AxisAutoScale = 2
            Next
            UpdateChartScale()
        End With
    End Sub

    ''' <summary>
    ''' Used for a window that opens during a run. It stores the window number and run data manager
    ''' before the common Initialize, sets a caption of the form "title: file", and then handles e
    ''' as a NewWindow event.
    ''' </summary>
    Public Sub Initialize(ByVal e As NewWindowEventArgs, ByVal data As DataManager)
        _windowIdDuringRun = e.Window.WindowNumber
        _runDataManager = data
        Initialize(data)
        PrepareChartForNewCycle()
        Text = e.Window.SensorgramTitle & ": " & S200Utils.GetFileTitle(data.FileName)
        _runDataManager_NewWindow(Me, e)
    End Sub

    ''' <summary>
    ''' A parameterless overload, not an override of Form.OnLocationChanged(EventArgs), so callers
    ''' must invoke it explicitly to move the reference line window along.
    ''' </summary>
    Public Overloads Sub OnLocationChanged()
        ReferenceLineForm.UpdatePosition(_referenceLine)
    End Sub

    ''' <summary>
    ''' Returns at once unless this MDI child is active and not closed. Exceptions are shown in a
    ''' dialog instead of being passed to the caller.
    ''' </summary>
    Public Sub UpdateUserInterface()
        Try
            If Not _thisMdiFormIsActive Then
                Return
            End If
            If _closed Then
                Return
            End If

            Dim currentInstrumentState As InstrumentState = InstrumentManager.Instance.InstrumentState
            ' A GxP user with exactly User access counts as restricted, which hides the template
            ' and method menu items further down.
            Dim gxpRestrictedUser As Boolean = InstalledAddonPackages.GxpPackagedInstalled AndAlso CurrentUserAccessLevel.HaveExacltyRequiredAccessLevel(SolratoUserAccessLevels.User)

            CycleEventFormatter.Settings.ServiceModeLevel = CInt(StateManager.Instance.ServiceModeLevel)

            UpdateLockScaleState()

            If _data Is Nothing Then
                _closeMenuItem.Enabled = False
                _saveMenuItem.Enabled = False
                _saveAsMenuItem.Enabled = False
                [Global].mainForm_gb.SaveToolbarButton.Enabled = False
                _auditTrailMenuItem.Enabled = False
                _exportReportPointTableMenuItem.Enabled = False
                _exportToExcelMenuItem.Enabled = False
                _exportToXMLMenuItem.Enabled = False
            Else
                _closeMenuItem.Enabled = _windowIdDuringRun < 0
                ' Example: with the GxP add-on installed and the final save already done, Save is
                ' disabled even if AllowSave is true, while Save As still follows AllowSaveAs.
                _saveMenuItem.Enabled = (_data.AllowSave OrElse _data.AllowSaveAs) AndAlso (Not InstalledAddonPackages.GxpPackagedInstalled OrElse Not _data.FinalSaveHasBeenPerformed)
                _saveAsMenuItem.Enabled = _data.AllowSaveAs
                [Global].mainForm_gb.SaveToolbarButton.Enabled = _saveMenuItem.Enabled OrElse _saveAsMenuItem.Enabled
                _auditTrailMenuItem.Enabled = _data.AuditTrail.Exists
                ' Exports are offered only while MethodState is IDLE or lower.
                _exportReportPointTableMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
                _exportToExcelMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
                _exportToXMLMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
            End If
            _auditTrailMenuItem.Visible = InstalledAddonPackages.GxpPackagedInstalled

            Dim reportPointSelected As Boolean = _reportPointListView.SelectedItems.Count > 0
            ' Above MethodState IDLE, adding, editing and deleting report points and editing the
            ' title need AllowEditResultsDuringRun. Adding and the title also need an active
            ' cycle window; editing and deleting need a selected row.
            _addReportPointMenuItem.Enabled = (AllowEditResultsDuringRun OrElse currentInstrumentState.MethodState <= MethodState.IDLE) AndAlso _activeCycleWindow IsNot Nothing
            ' The main form's toolbar buttons are shared by all MDI children, so they are set from
            ' this form's state whenever it refreshes.
            [Global].mainForm_gb.AddReportPointToolbarButton.Enabled = _addReportPointMenuItem.Enabled
            _editReportPointMenuItem.Enabled = reportPointSelected AndAlso (AllowEditResultsDuringRun OrElse Not (currentInstrumentState.MethodState > MethodState.IDLE))
            _deleteReportPointMenuItem.Enabled = reportPointSelected AndAlso (AllowEditResultsDuringRun OrElse Not (currentInstrumentState.MethodState > MethodState.IDLE))
            If [Global].mainForm_gb.AddReportPointToolbarButton.Visible <> AllowEditResultsDuringRun Then
                [Global].mainForm_gb.AddReportPointToolbarButton.Visible = AllowEditResultsDuringRun
            End If

            _viewPopupMenuItem.Enabled = True
            ' Unzoom is enabled only while the chart's zoom stack holds at least one earlier zoom
            ' level.
            _unzoomMenuItem.Enabled = BChart5.cZoomGetStackSize(_sensorgramBChart.lChart) > 0
            _titleMenuItem.Enabled = _activeCycleWindow IsNot Nothing AndAlso (AllowEditResultsDuringRun OrElse Not (currentInstrumentState.MethodState > MethodState.IDLE))
            _referenceLineMenuItem.Checked = _referenceLine.Visible
            [Global].mainForm_gb.ReferenceLineToolbarButton.Checked = _referenceLine.Visible
            ' The baseline option can be toggled only while the reference line is shown.
            _baselineMenuItem.Enabled = _referenceLine.Visible
            _baselineMenuItem.Checked = _referenceLine.BaselineVisible
            _showOnlyCurrentCurveMenuItem.Checked = _overlayMode = SensorgramOverlayMode.ShowOnlyActiveCurve
            _showCurvesOfSameTypeMenuItem.Checked = _overlayMode = SensorgramOverlayMode.ShowCurvesOfSameType
            _showAllCurvesMenuItem.Checked = _overlayMode = SensorgramOverlayMode.ShowAllCurves
            _eventLogMenuItem.Enabled = _activeCycleWindow IsNot Nothing
            _eventLogToolStripButton.Enabled = _eventLogMenuItem.Enabled

            _mdlMethodMenuItem.Visible = _data.Method.IsAvailable AndAlso Not (StateManager.Instance.ServiceModeLevel < ServiceModeLevels.Advanced)
            _mdlMethodMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
            _wizardMDLMethodMenuItem.Visible = StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal
            _wizardMDLMethodMenuItem.Enabled = _data.GetDataReader().AppDataStreams.ContainsKey(AppDataStreams.Wizard) AndAlso Not (currentInstrumentState.MethodState > MethodState.IDLE)
            _notebookMenuItem.Enabled = True
            ' Reading CreatedByMethodOrTemplate may open the wizard definition the first time, as
            ' described on that property.
            _wizardTemplateMenuItem.Visible = CreatedByMethodOrTemplate = CreatedFromMethodOrTemplate.Template AndAlso Not gxpRestrictedUser
            _wizardTemplateMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
            _methodMenuItem.Visible = CreatedByMethodOrTemplate = CreatedFromMethodOrTemplate.Method AndAlso Not gxpRestrictedUser
            _methodMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
            _wizardResultsMenuItem.Visible = _data.AppDataStreams.ContainsKey(AppDataStreams.WizardResults)
            _wizardResultsMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
            _separatorAfterWizardResultsMenuItem.Visible = _data.AppDataStreams.ContainsKey(AppDataStreams.WizardResults)
            _viewCurrentToolResultToolStripMenuItem.Visible = currentInstrumentState.MethodState >= MethodState.RUN AndAlso StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Advanced AndAlso [Global].controlSoftwareServices_gb IsNot Nothing

            Dim serviceLevel As ServiceModeLevels = StateManager.Instance.ServiceModeLevel
            ' With service mode None, neither the service menu caption nor the dip, dump,
            ' environment and Bioconf items are touched.
            If StateManager.Instance.ServiceModeLevel <> ServiceModeLevels.None Then
                Dim menuText As String = _servicePopupMenuItem.Text
                ' A trailing level digit from an earlier refresh is removed, and the current
                ' level's integer value is appended unless the level is User. Example: a caption
                ' "Service3" at User level becomes "Service".
                If menuText.EndsWith("2") OrElse menuText.EndsWith("3") OrElse menuText.EndsWith("4") Then
                    menuText = menuText.Substring(0, menuText.Length - 1)
                End If
                If serviceLevel <> ServiceModeLevels.User Then
                    menuText &= CInt(serviceLevel).ToString()
                End If
                _servicePopupMenuItem.Text = menuText

                _viewResultFileDipsMenuItem.Visible = _data.AppDataStreams.ContainsKey(AppDataStreams.Dip) AndAlso Not (serviceLevel < ServiceModeLevels.Advanced)
                _viewResultFileDipsMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
                _dumpDataMenuItem.Visible = _data.AppDataStreams.ContainsKey(AppDataStreams.Dump) AndAlso Not (serviceLevel < ServiceModeLevels.Advanced)
                _dumpDataMenuItem.Enabled = currentInstrumentState.MethodState <= MethodState.IDLE
                _resultFileEnvironmentMenuItem.Visible = serviceLevel >= ServiceModeLevels.Internal
                _resultFileBioconfMenuItem.Visible = serviceLevel >= ServiceModeLevels.Advanced
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches only the top-level main menu items, the chart and the report point list; submenu
    ''' items keep the states set by UpdateUserInterface.
    ''' </summary>
    Public Sub EnableUserInterface(ByVal enable As Boolean)
        Try
            For Each menuItem As ToolStripMenuItem In _mainMenu.Items
                menuItem.Enabled = enable
            Next
            _sensorgramBChart.Enabled = enable
            _reportPointListView.Enabled = enable
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the report point table, markers, event markers and keyword table, then repaints the
    ''' chart once at the end.
    ''' </summary>
    Public Sub UpdateAll()
        UpdateReportPointTable()
        UpdateReportPointMarkers()
        UpdateEventMarkers()
        UpdateKeywordTable()
        _sensorgramBChart.Refresh()
    End Sub

    ''' <summary>
    ''' Refills only for the active MDI child, and skips the refill when the combo's Tag already
    ''' refers to this form's data manager. The active window is reselected by reference while items
    ''' are added.
    ''' </summary>
    Public Sub UpdateCycleComboBox()
        Dim reader As DataReader
        If _thisMdiFormIsActive AndAlso _data IsNot _cycleToolStripComboBox.Tag Then
            _cycleToolStripComboBox.BeginUpdate()
            With _cycleToolStripComboBox.Items
                .Clear()
                reader = _data.GetDataReader()
                For Each cycleWindow As WindowItem In reader.GetWindows(New DataSelection())
                    .Add(cycleWindow)
                    If _activeCycleWindow IsNot Nothing AndAlso cycleWindow Is _activeCycleWindow Then
                        _cycleToolStripComboBox.SelectedItem = _activeCycleWindow
                    End If
                Next
            End With
            _cycleToolStripComboBox.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Resets _activeCurve so that the ActiveCurve assignment at the end counts as a change from no
    ''' curve and always redraws the overlay. It returns early, leaving the combo as it was, when
    ''' the file has no cycles.
    ''' </summary>
    Public Sub UpdateCurveComboBox()
        Dim curves As ArrayList
        Dim curveToActivate As CurveItem
        Dim insertIndex As Integer

        If _thisMdiFormIsActive Then
            Try
                If _data.Cycles.Count <= 0 Then
                    Return
                End If

                curves = _data.GetDataReader().GetCurves(New DataSelection(_activeCycleWindow.Cycle.Name, _activeCycleWindow.WindowNumber))
                curveToActivate = Nothing
                _activeCurve = Nothing

                _toolStripCurveComboBox.BeginUpdate()
                _toolStripCurveComboBox.Items.Clear()
                With _toolStripCurveComboBox.Items
                    For Each curve As CurveItem In curves
                        ' Insertion sort by CurveName using String.Compare. Example: reading
                        ' "Fc2", "Fc1", "Fc3" gives insert positions 0, 0 and 2, which yields Fc1,
                        ' Fc2, Fc3. Equal names go after the existing entry.
                        insertIndex = 0
                        For Each existingCurve As CurveItem In _toolStripCurveComboBox.Items
                            If String.Compare(curve.CurveName, existingCurve.CurveName) < 0 Then
                                Exit For
                            End If
                            insertIndex += 1
                        Next
                        .Insert(insertIndex, curve)
                        ' First choice is the curve whose name matches the one the user last
                        ' activated, so the selection survives a change of window.
                        If _lastUserActivatedCurve IsNot Nothing AndAlso _lastUserActivatedCurve.CurveName = curve.CurveName Then
                            curveToActivate = curve
                        End If
                    Next
                End With
                _toolStripCurveComboBox.EndUpdate()

                ' Second choice is the first curve, in reader order rather than sorted order, with
                ' the same CurveClass as the last user-activated curve. The final fallback is the
                ' first curve returned by the reader.
                If curveToActivate Is Nothing AndAlso _lastUserActivatedCurve IsNot Nothing Then
                    For Each curve As CurveItem In curves
                        If _lastUserActivatedCurve.BDataCurve.CurveClass = curve.BDataCurve.CurveClass Then
                            curveToActivate = curve
                            Exit For
                        End If
                    Next
                End If

                If curveToActivate Is Nothing AndAlso curves.Count > 0 Then
                    curveToActivate = CType(curves(0), CurveItem)
                End If

                ActiveCurve = curveToActivate
            Catch ex As Exception
                ExceptionDialogBox.ShowDialog(Me, ex)
            End Try
        End If
    End Sub

    Public Sub CloseWithoutQuestions()
        ' The flag is set before Close so that it is already true while the form is closing.
        _closeWithoutQuestions = True
        Close()
    End Sub

    ''' <summary>
    ''' Returns True when nothing changed or the user answers No. Yes returns the result of
    ''' SaveResultFile, and Cancel or any other answer returns False so the caller can stop closing.
    ''' </summary>
    Public Function QuerySave() As Boolean
        Dim result As DialogResult = DialogResult.Yes
        If _data.IsDirty Then
            result = MyMessageBox.Show(OneParameterMessageResourceId.ResultFileQuerySave, S200Utils.GetFileTitle(_data.FileName), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Select Case result
                Case DialogResult.No
                Case DialogResult.Yes
                    Return SaveResultFile()
                Case Else
                    Return False
            End Select
        End If
        Return True
    End Function

#Region " Report Windows specific "

    ''' <summary>
    ''' Adds one "Keyword Table" row per grouped keyword. When the current window is printed, the
    ''' keyword selection follows the overlay mode. ShowCurvesOfSameType adds the displayed curves
    ''' with the active curve's CurveClass, ShowOnlyActiveCurve adds just the active curve, and
    ''' ShowAllCurves adds no curve filter.
    ''' </summary>
    Private Sub PrepareKeywordsReportSection(ByVal e As PrepareReportSectionEventArgs, ByVal cycleWindow As WindowItem, ByVal printingCurrentWindow As Boolean)

        Dim tableRow As TableRowItem

        Dim keywordDataSelection As New DataSelection(cycleWindow.Cycle.Name, cycleWindow.WindowNumber)

        If printingCurrentWindow Then
            Select Case _overlayMode
                Case SensorgramOverlayMode.ShowCurvesOfSameType
                    For Each sensorgram As SensorgramCurve In _sensorgramArray
                        If sensorgram.Curve.BDataCurve.CurveClass = _activeCurve.BDataCurve.CurveClass Then
                            keywordDataSelection.AddCurve(sensorgram.Curve.Name)
                        End If
                    Next
                Case SensorgramOverlayMode.ShowOnlyActiveCurve
                    keywordDataSelection.AddCurve(_activeCurve.Name)
            End Select
        End If

        ' we need to group Ligand/Analyte data in different columns
        Dim nrOfFlowCells As Integer = _data.GetDataReader.GetCurves(keywordDataSelection).Count
        ' Only the count of curves in the same selection is passed to KeywordGrouper as the number
        ' of flow cells, so it matches the curves whose keywords are listed.
        Dim keywordList As ArrayList = _data.GetDataReader.GetKeywords(keywordDataSelection)
        Dim filteredKeywordList As New ArrayList
        ' ChartModeEnum and AnalysisDataVersion are always dropped, TcomValue is kept only at
        ' Internal service level, and every other keyword is kept.
        For Each keyword As KeywordItem In keywordList
            Select Case keyword.Key
                Case SystemKeywords.ChartModeEnum.ToString, SystemKeywords.AnalysisDataVersion.ToString
                    ' these keywords should not appear in the Report
                Case SystemKeywords.TcomValue.ToString
                    ' only for engineering purpose
                    If StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal Then
                        filteredKeywordList.Add(keyword)

                    End If
                Case Else
                    filteredKeywordList.Add(keyword)
            End Select
        Next

        Dim keywordGrouper As New KeywordGrouper(filteredKeywordList, nrOfFlowCells)

        For Each keywordGrouperItem As KeywordGrouper.KeywordGrouperItem In keywordGrouper

            ' cut delimiter out of displayed keyword
            Dim displayedKeyword As String = keywordGrouperItem.Key
            ' Example: a grouped key "Temperature#" is displayed as "Temperature". Keys without a
            ' trailing "#" are shown unchanged.
            If displayedKeyword.EndsWith("#") Then
                displayedKeyword = displayedKeyword.Substring(0, displayedKeyword.Length - 1)
            End If

            tableRow = e.TableRows.AddTableRow


            tableRow.SetColumnVariable("TableName", "Keyword Table")
            tableRow.SetColumnVariable("KeywordTable.Name", displayedKeyword)

            ' The flow cell column is filled only when the grouper reports flow-cell-specific
            ' keywords, so reports without them leave KeywordTable.Fc unset.
            If keywordGrouper.ContainsFlowcellSpecificKeywords Then
                tableRow.SetColumnVariable("KeywordTable.Fc", keywordGrouperItem.FlowCell)
            End If

            tableRow.SetColumnVariable("KeywordTable.Value", keywordGrouperItem.Value)

        Next

    End Sub

#End Region

End Class
