' Builds the printed report content for a sensorgram window and handles overlay display, wizard
' launching and export-path selection for the form. PrepareReportSection is the centre of the
' file. For a window other than the one on screen, it uses PreparePrintingChart and
' PrepareEventMarkersInPrintingChart to fill the shared _printingBchart. For the current window,
' it reuses _sensorgramBChart as it is. It then fills report-point and event-log table rows,
' renders the chart to an enhanced metafile, and clears the printing chart so the next section
' starts empty. Overlay-mode changes go through ChangeOverlayMode, which stores the mode before
' UpdateOverlayPlot reads it.
Imports System.ComponentModel
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms.ReportControl
Imports BchartLib

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form

#Region " Fields "

#End Region

#Region " Properties "

#End Region

#Region " Print report "

    ''' <summary>
    ''' Fills one report section for a cycle window. The printingCurrentWindow flag picks the source
    ''' chart: when True, markers and scaling already on screen are printed. When False, the
    ''' off-screen chart is built, sized, marked and scaled here, then emptied at the end.
    ''' </summary>
    Public Sub PrepareReportSection(ByVal e As PrepareReportSectionEventArgs, ByVal cycleWindow As WindowItem, ByVal includeEvenLog As Boolean, ByVal printingCurrentWindow As Boolean)

        ' Maps curve name to the id of its hidden report-point marker curve. The keys ignore case,
        ' so a name given in any casing finds the same id.
        Dim reportPointCurveIds As New System.Collections.Hashtable(StringComparer.InvariantCultureIgnoreCase)

        Dim chartId As Integer
        ' Stays Nothing when printing the current window. Later steps test it to decide whether to
        ' add event markers and to clean up afterwards.
        Dim bcharChartForReportPoint As AxBchartLib.AxBchart = Nothing

        If Not printingCurrentWindow Then
            'in case of current window, report point markers are already in sensorgram chart
            chartId = PreparePrintingChart(cycleWindow, reportPointCurveIds)
            bcharChartForReportPoint = _printingBchart

            'poor performance so get it only when needed
            Dim g As Graphics = Me.CreateGraphics()
            Dim ChartW As Integer = e.GetVariableProperty("Chart", VariableProperties.VariableWidth)
            Dim ChartH As Integer = e.GetVariableProperty("Chart", VariableProperties.VariableHeight)
            ' Converts the report variable size into pixels. DPI divided by 2.54 gives dots per
            ' cm, and the variable divided by 100 gives cm. For example, at 96 DPI with ChartW
            ' 1500: 37.795 × 15 = 566.9, which is floored to 566.
            _printingBchart.Width = CInt(System.Math.Floor(g.DpiX / 2.54 * (ChartW / 100)))
            _printingBchart.Height = CInt(System.Math.Floor(g.DpiY / 2.54 * (ChartH / 100)))
        Else
            'saving is pointing to the visualized chart
            chartId = _sensorgramBChart.lChart
        End If

        ' Another window prints every report point of that window. The current window prints only
        ' those of the curves selected under the active overlay mode.
        Dim reportPoints As ICollection
        If Not printingCurrentWindow Then
            ' printingCurrentWindow uses selection set on sensorgramChart,when in print current window mode then returns overlayed RP  else print all RP s
            reportPoints = _data.GetDataReader().GetReportPoints(New DataSelection(cycleWindow.Cycle.Name, cycleWindow.WindowNumber))
        Else
            Dim selection As New DataSelection(_activeCycleWindow.Cycle.Name, _activeCycleWindow.WindowNumber)
            If _activeCurve IsNot Nothing Then
                ' ShowAllCurves adds no curve names to the selection. ShowCurvesOfSameType adds
                ' every on-screen curve whose class matches the active curve's class.
                ' ShowOnlyActiveCurve adds the active curve alone. With no active curve, nothing
                ' is added either.
                Select Case _overlayMode
                    Case SensorgramOverlayMode.ShowAllCurves
                    Case SensorgramOverlayMode.ShowCurvesOfSameType
                        For Each overlayCurve As SensorgramCurve In _sensorgramArray
                            If overlayCurve.Curve.BDataCurve.CurveClass = _activeCurve.BDataCurve.CurveClass Then
                                selection.AddCurve(overlayCurve.Curve.Name)
                            End If
                        Next
                    Case SensorgramOverlayMode.ShowOnlyActiveCurve
                        selection.AddCurve(_activeCurve.Name)
                End Select
            End If
            reportPoints = _data.GetDataReader().GetReportPoints(selection)
        End If

        ' Adds one "Report Point Table" row per report point. Numeric columns use fixed formats,
        ' for example a time of 12.345 prints as "12.35" with "0.0#".
        For Each ReportPoint As ReportPointItem In reportPoints
            Dim TableRow As TableRowItem
            TableRow = e.TableRows.AddTableRow()
            TableRow.SetColumnVariable("TableName", "Report Point Table")
            TableRow.SetColumnVariable("RPT.Id", ReportPoint.Name)
            TableRow.SetColumnVariable("RPT.Time", Format(ReportPoint.Time, "0.0#"))
            TableRow.SetColumnVariable("RPT.Window", ReportPoint.Window.ToString())
            TableRow.SetColumnVariable("RPT.Baseline", CStr(IIf(ReportPoint.IsBaseline, "Yes", "No")))

            ' An empty or "0" flow cell means the curve has no flow-cell number. The reference
            ' curve name is shown instead.
            If ReportPoint.Curve.FlowCell.ToString() = "" OrElse ReportPoint.Curve.FlowCell.ToString() = "0" Then
                TableRow.SetColumnVariable("RPT.Fc", ReportPoint.Curve.ReferenceCurveName)
            Else
                TableRow.SetColumnVariable("RPT.Fc", ReportPoint.Curve.FlowCell.ToString())
            End If

            ' Invalid points print "#NA" in all four measurement columns rather than a number.
            If ReportPoint.IsValid Then
                TableRow.SetColumnVariable("RPT.AbsResp", Format(ReportPoint.AbsoluteResponse, "0.0"))
                TableRow.SetColumnVariable("RPT.Slope", Format(ReportPoint.Slope, "0.00"))
                TableRow.SetColumnVariable("RPT.SD", Format(ReportPoint.SD, "0.00"))
                TableRow.SetColumnVariable("RPT.LRSD", Format(ReportPoint.LRSD, "0.00"))
            Else
                TableRow.SetColumnVariable("RPT.AbsResp", "#NA")
                TableRow.SetColumnVariable("RPT.Slope", "#NA")
                TableRow.SetColumnVariable("RPT.SD", "#NA")
                TableRow.SetColumnVariable("RPT.LRSD", "#NA")
            End If

            ' A valid relative response wins. Otherwise a baseline point shows "0.0", and any
            ' other point shows "#NA".
            If ReportPoint.IsRelativeResponseValid Then
                TableRow.SetColumnVariable("RPT.RelResp", Format(ReportPoint.RelativeResponse, "0.0"))
            ElseIf ReportPoint.IsBaseline Then
                TableRow.SetColumnVariable("RPT.RelResp", "0.0")
            Else
                TableRow.SetColumnVariable("RPT.RelResp", "#NA")
            End If

            ' Markers and labels go only into the freshly built printing chart. The on-screen
            ' chart already shows its own.
            If Not printingCurrentWindow Then
                ' printingCurrentWindow uses existing RP marker in the visual chart
                Dim rpPoint As ThreePointPlotValues = ReportPoint.GetTriPlotValues()

                If S200Settings.ShowReportPointMarkers Then
                    ' Each report point adds three XY points to its curve's hidden marker curve:
                    ' left, centre and right.
                    BChart5.cCrvXYAdd(bcharChartForReportPoint.lChart, CInt(reportPointCurveIds(ReportPoint.Curve.Name)), rpPoint.xLeft, rpPoint.yLeft)
                    BChart5.cCrvXYAdd(bcharChartForReportPoint.lChart, CInt(reportPointCurveIds(ReportPoint.Curve.Name)), rpPoint.x, rpPoint.y)
                    BChart5.cCrvXYAdd(bcharChartForReportPoint.lChart, CInt(reportPointCurveIds(ReportPoint.Curve.Name)), rpPoint.xRight, rpPoint.yRight)
                End If

                '## show report point label ##'
                If S200Settings.ShowReportPointLabels Then
                    Dim PointItem As bcPointItem
                    PointItem = New bcPointItemClass()
                    PointItem.x = CSng(rpPoint.x)
                    PointItem.y = CSng(rpPoint.y)
                    PointItem.LabelOrientation = piLabelOrientation.TEXT_VERTICAL_CENTER
                    PointItem.LabelPlacement = piLabelPlacement.LABEL_IN_CENTER_OF_CURVE_BASE
                    ' The value -1 is the COM/VB True value, which turns the label on.
                    PointItem.LabelVisible = -1
                    Dim Style As bcPointStyle
                    Style = New bcPointStyleClass()
                    Style.MarkerStyle = psMarkerStyle.MARKERSTYLE_NONE
                    PointItem.Data.Style = Style
                    PointItem.Data.Label = ReportPoint.Name
                    ' The label is a point item with no marker, so only the report-point name text
                    ' is drawn.
                    BChart5.cPointAdd(bcharChartForReportPoint.lChart, PointItem)
                End If
            End If
        Next

        'Get keywords for report
        PrepareKeywordsReportSection(e, cycleWindow, printingCurrentWindow)

        'events
        If includeEvenLog Then
            ' Event-log rows come from the cycle's events. Only those the formatter marks visible
            ' are listed, with time formatted like "0.0".
            For Each CycleEvent As CycleEventItem In cycleWindow.Cycle.CycleEvents
                If CycleEventFormatter.IsEventVisible(CycleEvent.EventId) Then
                    Dim TableRow As TableRowItem
                    TableRow = e.TableRows.AddTableRow()
                    TableRow.SetColumnVariable("TableName", "Event Log")
                    TableRow.SetColumnVariable("EventLog.Time", CycleEvent.Time.ToString("0.0"))
                    TableRow.SetColumnVariable("EventLog.Information", CycleEventFormatter.FormatEvent(CycleEvent.EventId, CycleEvent.Parameters))
                End If
            Next
        End If

        ' -1 means no event-marker curve was created. The cleanup step below tests for a
        ' non-negative id before deleting it.
        Dim eventMarkerCurveId As Integer = -1
        If bcharChartForReportPoint IsNot Nothing Then
            '## show event markers, only if we create a  new chart###'
            eventMarkerCurveId = PrepareEventMarkersInPrintingChart(cycleWindow.Cycle.CycleEvents)
        End If

        '## adjust all axis ##'
        If _lockScaleCheckBox.Checked Then
            ' AxisId selects which axis the Axis* properties refer to. Both charts are switched to
            ' the same axis before copying, so axes 0, 2 and 3 of the printout match the on-screen
            ' scale and grid.
            For Each axisId As Short In New Short() {0, 2, 3}
                _printingBchart.AxisId = axisId
                _sensorgramBChart.AxisId = axisId

                _printingBchart.AxisMin = _sensorgramBChart.AxisMin
                _printingBchart.AxisMax = _sensorgramBChart.AxisMax
                _printingBchart.AxisMajor = _sensorgramBChart.AxisMajor
                _printingBchart.AxisMinor = _sensorgramBChart.AxisMinor

                _printingBchart.AxisMajorGrid = _sensorgramBChart.AxisMajorGrid
                _printingBchart.AxisMinorGrid = _sensorgramBChart.AxisMinorGrid
            Next
        Else
            ' Without a locked scale, the off-screen chart is autoscaled. Axis 0 gets one
            ' adjustment flag value and the other axes another. The current window keeps its
            ' on-screen scale.
            If Not printingCurrentWindow Then
                'no need to rescale it if we show current window, it was already scaled in the sensorgram
                For Each axisId As Short In New Short() {0, 2, 3}
                    If axisId = 0 Then
                        BChart5.cAxisAdjustScale(chartId, axisId, 16)
                    Else
                        'adjust Y axis
                        BChart5.cAxisAdjustScale(chartId, axisId, 24)
                    End If
                Next
            End If
        End If

        ' Leaves the printing chart's axis selector on axis 0 after the loop changed it.
        _printingBchart.AxisId = 0

        Dim MetafileHandle As IntPtr
        Dim pageReferenceDC As ReferenceDC = e.GetReferenceDC()

        ' Renders the chart into an in-memory EMF against the report's reference device context.
        ' The size is the unconverted report variable size, not the pixel size set above.
        MetafileHandle = BChart5.cChartCreateMemEMF(chartId, pageReferenceDC.DC, e.GetVariableProperty("Chart", VariableProperties.VariableWidth), e.GetVariableProperty("Chart", VariableProperties.VariableHeight))
        pageReferenceDC = Nothing
        Dim ChartMetafile As System.Drawing.Imaging.Metafile
        ' Passing True makes the Metafile object own the EMF handle and delete it when disposed.
        ChartMetafile = New System.Drawing.Imaging.Metafile(MetafileHandle, True)
        e.Variables.SetVariable("Chart", ChartMetafile)

        e.Variables.SetVariable("CycleNumber", cycleWindow.Cycle.Name)

        ' Runs after the metafile is captured. It empties curves and points from the off-screen
        ' chart so the next window's section does not inherit this one's data.
        If bcharChartForReportPoint IsNot Nothing Then
            'clean if we don't need the printing chart
            If eventMarkerCurveId >= 0 Then
                BChart5.cCrvDelete(bcharChartForReportPoint.lChart, eventMarkerCurveId)
            End If

            BChart5.cCrvDeleteAll(bcharChartForReportPoint.lChart) 'remove curve so only curve from this window can be printed,event markers curve is removed with this too
            BChart5.cPointRemoveAll(bcharChartForReportPoint.lChart) 'remove RP
            bcharChartForReportPoint = Nothing
        End If

    End Sub

    ''' <summary>
    '''  Prepare the sensorgram for other printing
    ''' </summary>
    ''' <param name="cycleWindow"></param>
    ''' <param name="reportPointCurveIds"></param>
    ''' <returns>the chartId</returns>
    ''' <remarks></remarks>
    Private Function PreparePrintingChart(ByVal cycleWindow As WindowItem, ByRef reportPointCurveIds As System.Collections.Hashtable) As Integer
        _printingBchart.LabelId = 1
        _printingBchart.LabelText = cycleWindow.SensorgramCaption
        _printingBchart.LegendVisible = _sensorgramBChart.LegendVisible
        _printingBchart.LegendPos = _sensorgramBChart.LegendPos

        Dim printingSensorgramArray As New ArrayList()

        For Each curve As CurveItem In cycleWindow.Curves
            Dim printingCurve As SensorgramCurve
            printingCurve = New SensorgramCurve(curve, cycleWindow, _data, _printingBchart)
            ' Constructing SensorgramCurve with _printingBchart is what draws the curve into the
            ' printing chart. The list only holds the objects.
            printingSensorgramArray.Add(printingCurve) 'this list is built here only because SensorgramCurve class do not exist when metafile are read, metafile add only the chart objects, they do not add the control state

            If S200Settings.ShowReportPointMarkers Then
                ' add invisible curve to store RP
                Dim rpCurveId As Integer = 0
                ' Only a non-negative id is treated as a created curve. The marker style and axis
                ' mapping are applied only in that case.
                rpCurveId = BChart5.cCrvCreate(_printingBchart.lChart, "RPoint", -1, 0, 5, 0, QBColor(0))
                If rpCurveId >= 0 Then
                    BChart5.cCrvSetMarker(_printingBchart.lChart, rpCurveId, CShort(bcCurveAttributes.csmCross), 20, QBColor(0))

                    If curve.BDataCurve.DisplayOverlay Then
                        ' Overlay curves are drawn on axis 3, so their report-point markers are
                        ' mapped to the same axis to line up with them.
                        BChart5.cCrvMapToAxis(_printingBchart.lChart, rpCurveId, 0, 3) 'csatOverlay
                    End If
                    ' Hashtable.Add throws on a duplicate key, so two curves whose names differ
                    ' only in case would fail here.
                    reportPointCurveIds.Add(curve.Name, rpCurveId)
                End If
            End If
        Next

        Return _printingBchart.lChart
    End Function

    ''' <summary>
    '''  Add events &amp; labels (if visible events) and return the id of the event marker curve
    ''' </summary>
    ''' <param name="cycleEvents"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PrepareEventMarkersInPrintingChart(ByVal cycleEvents As CycleEventItemCollection) As Integer
        Dim chartId As Integer = _printingBchart.lChart

        'add an invisible curve that will store the event markerand corresponding lables
        Dim curveId As Integer
        curveId = BChart5.cCrvCreate(chartId, "Event", -1, 0, 5, 0, ColorTranslator.ToWin32(Color.Black))
        If curveId >= 0 Then
            BChart5.cCrvSetMarker(_printingBchart.lChart, curveId, CShort(bcCurveAttributes.csmUpTriangle), 20, ColorTranslator.ToWin32(Color.Black))
            BChart5.cCrvMapToAxis(_printingBchart.lChart, curveId, 0, _printingEventMarkerVirtualScaleId)
        End If

        ' Visibility follows the setting. CInt(True) is -1 and CInt(False) is 0.
        BChart5.cCrvShow(_printingBchart.lChart, curveId, CInt(S200Settings.ShowEventMarkers))

        '## show event markers ##'
        For Each CycleEvent As CycleEventItem In cycleEvents
            ' Markers skip events at time 0 and events the formatter hides. Each marker is placed
            ' at y 0 on the event scale.
            If CycleEvent.Time <> 0 AndAlso CycleEventFormatter.IsEventVisible(CycleEvent.EventId) Then
                BChart5.cCrvXYAdd(_printingBchart.lChart, curveId, CycleEvent.Time, 0)
            End If
        Next

        '## show event label if wanted ##'
        If S200Settings.ShowEventLabels Then
            Dim EventStyle As bcPointStyle
            EventStyle = New bcPointStyleClass()
            EventStyle.MarkerStyle = psMarkerStyle.MARKERSTYLE_NONE

            ' Labels require a strictly positive time, so an event at time 0 gets neither a marker
            ' nor a label.
            For Each CycleEvent As CycleEventItem In cycleEvents
                If CycleEventFormatter.IsEventVisible(CycleEvent.EventId) AndAlso CycleEvent.Time > 0 Then
                    Dim PointItem As bcPointItem
                    PointItem = New bcPointItemClass()
                    PointItem.x = CSng(CycleEvent.Time)
                    PointItem.y = 0
                    PointItem.LabelOrientation = piLabelOrientation.TEXT_VERTICAL_CENTER
                    PointItem.LabelPlacement = piLabelPlacement.LABEL_IN_CENTER_OF_CURVE_BASE
                    PointItem.LabelVisible = -1

                    ' All labels share one style object with no marker, so only the formatted
                    ' event text is drawn.
                    PointItem.Data.Style = EventStyle
                    PointItem.Data.Label = CycleEventFormatter.FormatEvent(CycleEvent.EventId, CycleEvent.Parameters)
                    BChart5.cPointAdd(_printingBchart.lChart, PointItem)
                    PointItem.YAxisId = CType(_printingEventMarkerVirtualScaleId, piAxisId)
                End If
            Next
        End If

        Return curveId
    End Function

    Public Sub DefineMDLMethodPrintSection(ByVal report As ReportConfiguration)
        ' Registers a single "MDL-method" section titled with the method's title.
        report.AddReportSection("MDL-method", _data.Method.Title, Nothing, True)
    End Sub

    ''' <summary>
    ''' Reuses the caller's WizardService or creates one on first use. Returning it lets the caller
    ''' pass the same instance to the next Define...PrintSections call.
    ''' </summary>
    Public Function DefineWizardTemplatePrintSections(ByVal report As ReportConfiguration, ByVal currentWizardService As WizardService) As WizardService
        If currentWizardService Is Nothing Then
            currentWizardService = New WizardService(_data)
        End If
        currentWizardService.DefineTemplatePrintSections(report)
        Return currentWizardService
    End Function

    Public Function DefineWizardResultsPrintSections(ByVal report As ReportConfiguration, ByVal currentWizardService As WizardService) As WizardService

        If currentWizardService Is Nothing Then
            currentWizardService = New WizardService(_data)
        End If
        currentWizardService.DefineResultsPrintSections(report)
        Return currentWizardService

    End Function

#End Region

#Region " Overlay  "

    ''' <summary>
    ''' Exposes the form's _closed flag to callers outside the form.
    ''' </summary>
    Public Function IsClosed() As Boolean
        Return _closed
    End Function

#End Region

#Region " Change overlay mode           "

    ''' <summary>
    ''' Applies the current overlay mode to every on-screen curve. It then refreshes scale,
    ''' report-point table and keyword table in that order, and reports any failure in the exception
    ''' dialog.
    ''' </summary>
    Private Sub UpdateOverlayPlot()
        Try
            ' Without an active curve there is nothing to compare against, so the display is left
            ' as it is.
            If _activeCurve Is Nothing Then Return

            'curve update can be expensive(ex:ranging)so delay update on user clic
            If _delayedCurveUpdateTimer.Enabled Then
                'keep waiting
                _delayedCurveUpdateTimer.Stop()
                ' While the delay timer runs, each new call restarts it. A burst of user clicks
                ' thus leads to one expensive update after the last click.
                _delayedCurveUpdateTimer.Start()
                Return
            End If

            Dim activeSensorgramCurve As SensorgramCurve = GetBoundSensorgramCurve(_activeCurve)

            '## set display of overlayed curves ##'
            For Each overlayCurve As SensorgramCurve In _sensorgramArray
                Select Case _overlayMode
                    Case SensorgramOverlayMode.ShowAllCurves
                        overlayCurve.Visible = True
                    Case SensorgramOverlayMode.ShowCurvesOfSameType
                        ' Visibility is computed for each curve, so curves hidden by an earlier
                        ' mode become visible again when the new mode selects them.
                        overlayCurve.Visible = (overlayCurve.Curve.BDataCurve.CurveClass = activeSensorgramCurve.Curve.BDataCurve.CurveClass)
                    Case SensorgramOverlayMode.ShowOnlyActiveCurve
                        overlayCurve.Visible = (overlayCurve Is activeSensorgramCurve)
                End Select
            Next

            UpdateChartScale()

            UpdateReportPointTable()

            UpdateKeywordTable()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the mode in both fields before redrawing, because UpdateOverlayPlot reads
    ''' _overlayMode. The user interface is refreshed last.
    ''' </summary>
    Private Sub ChangeOverlayMode(ByVal overlayMode As SensorgramOverlayMode)
        _overlayMode = overlayMode
        _overlayMode_st = overlayMode
        UpdateOverlayPlot()
        UpdateUserInterface()
    End Sub

#End Region

    ''' <summary>
    ''' Shows wizard results only when the service reports results available. The Finally block
    ''' covers both a normal return and an exception.
    ''' </summary>
    Friend Sub DisplayWizardResults()
        Try
            Dim resultsWizardService As New WizardService(_data)
            Try
                If resultsWizardService.IsResultsAvailable() Then
                    resultsWizardService.WizardState = WizardService.WizardStates.InShowWizardResults
                    resultsWizardService.Wizard.ShowWizardResults(resultsWizardService.WizardDefinition, resultsWizardService)
                End If
            Finally
                ' A service still in the show-results state when the dialog exits is marked closed
                ' early and set to Closed.
                If resultsWizardService.WizardState = WizardService.WizardStates.InShowWizardResults Then
                    resultsWizardService.WizardCloseReason = WizardCloseReason.ClosedEarly
                    resultsWizardService.WizardState = WizardService.WizardStates.Closed
                End If
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub WizardTemplateOrMethodMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _wizardTemplateMenuItem.Click, _methodMenuItem.Click
        Try
            ' String.Equals here is an exact, case-sensitive comparison. Any other component name
            ' stops before a wizard service is created.
            If Not String.Equals(_data.EnvironmentVariables(EnvironmentVariableKeys.SystemComponentName).Value.ToString(), "Solrato S200 Control Software") Then
                ControlSoftware.MessageBox("This template is created by a other version of the software and cannot be opened", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim templateWizardService As New WizardService(_data)
            Try
                ' Mirrors DisplayWizardResults. If the state is still InStartWizard after
                ' StartWizard returns or throws, the Finally block marks the service closed early.
                If templateWizardService.IsTemplateAvailabe() Then
                    templateWizardService.WizardState = WizardService.WizardStates.InStartWizard
                    templateWizardService.Wizard.StartWizard(WizardMode.Edit, templateWizardService.WizardDefinition, templateWizardService)
                End If
            Finally
                If templateWizardService.WizardState = WizardService.WizardStates.InStartWizard Then
                    templateWizardService.WizardCloseReason = WizardCloseReason.ClosedEarly
                    templateWizardService.WizardState = WizardService.WizardStates.Closed
                End If
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Get the file path for export file
    ''' </summary>
    ''' <param name="saveDialogDefaultExt"></param>
    ''' <param name="saveDialogFilter"></param>
    ''' <returns>the export file path or empty string if user cancels</returns>
    Private Function GetExportSaveFilePath(ByVal saveDialogDefaultExt As String, ByVal saveDialogFilter As String) As String
        ' The Using block disposes the dialog on both the OK and the cancel path.
        Using saveDialog As New SaveFileDialog()
            Dim dialogApi As New SaveFileDialogAPI()

            '## configure the savedialog ##'
            If InstalledAddonPackages.GxpPackagedInstalled Then
                'For Addon users, avoid any unnecessary file operation
                ' 1- do not let dialogs test path (otherwise file is created when checking path)
                ' 2- let B210 check that a file is not overwritten (rather than using file copy)
                saveDialog.CheckPathExists = False
                ' With the add-on installed, the path check and test-file creation are turned off.
                ' Overwrite protection is left to the validation handler below.
                dialogApi.NoTestFileCreate = True
            Else
                'non GxP customer, let dialogs do basic check (check for existing path but no file write test)
                saveDialog.CheckPathExists = True
            End If
            saveDialog.DefaultExt = saveDialogDefaultExt
            saveDialog.Filter = saveDialogFilter
            ' Suggests the data file name with its extension swapped. For example, "run.dat" with
            ' default ".csv" becomes "run.csv". Replace changes every occurrence of the extension
            ' text, not only the last.
            saveDialog.FileName = _data.FileName.Replace(Path.GetExtension(_data.FileName), saveDialogDefaultExt)
            saveDialog.InitialDirectory = Environment.CurrentDirectory

            'handle B210 GxP security checks
            Dim dialogValidation As CancelEventHandler = Sub(okSender As Object, okEventArgs As CancelEventArgs)
                                                             ' Runs when the user confirms. With the add-on
                                                             ' installed, an existing target file blocks the
                                                             ' choice.
                                                             If InstalledAddonPackages.GxpPackagedInstalled AndAlso File.Exists(CType(okSender, SaveFileDialog).FileName) Then
                                                                 'current file exist => cancel overwrite, GxP does not allow to remove already exported file that may be already signed
                                                                 MyMessageBox.Show(Me, MessageResourceId.CannotOverwriteExistingExportFile, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                                 ' Cancelling the event keeps the dialog open so the
                                                                 ' user can choose another name.
                                                                 okEventArgs.Cancel = True
                                                             End If
                                                         End Sub

            'show dialog (will use B210 security if needed)
            If dialogApi.ShowAPIDialogIfNecessary(Me, saveDialog, dialogValidation) = DialogResult.OK Then
                Dim filePath As String = saveDialog.FileName
                ' Appends the default extension when the chosen name lacks it. For example,
                ' "report" becomes "report.csv". EndsWith here is case-sensitive, so "REPORT.CSV"
                ' would become "REPORT.CSV.csv".
                If Not filePath.EndsWith(saveDialogDefaultExt) Then
                    filePath &= saveDialogDefaultExt
                End If
                Return filePath
            Else
                ' An empty string is the cancel signal callers are expected to test for.
                Return String.Empty
            End If
        End Using
    End Function

End Class
