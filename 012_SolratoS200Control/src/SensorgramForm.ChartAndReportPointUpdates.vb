' Derives dip-subtracted curves from the stored dip curves, keeps the sensorgram chart's axis
' scaling, lock-scale checkbox, event markers and event labels in step with the data, and refills
' the report point list. AddSubtractedDips groups each cycle's dip curves by diode row, orders
' them by the dip time parsed from their names, and passes each adjacent pair to
' CreateDipSubtractedCurve, which writes the difference back through the data modifier.
' UpdateChartScale rescales the visible axes and, when auto-scaling is on, rebuilds the event
' markers and labels through UpdateEventMarkers and RemoveEventLabels. UpdateReportPointTable
' reads the report points of the active cycle window, narrowed by the overlay mode, and rebuilds
' columns, rows and the selection. Shared state includes _data, _sensorgramBChart,
' _activeCycleWindow, _eventLabels and _eventMarkerCurveId.
#Region "Imports"

Imports BchartLib
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Framework

#End Region 'Imports

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any existing curve with "SDT" in its name stops the whole pass. Subtracted curves get that
    ''' prefix from CreateDipSubtractedCurve, so they are created only once per data set.
    ''' </summary>
    Private Sub AddSubtractedDips()
        For Each curve As CurveItem In _data.GetDataReader().GetCurves(New DataSelection())
            If curve.CurveName.Contains("SDT") Then
                Return
            End If
        Next

        For Each cycle As CycleItem In _data.Cycles

            ' Keyed by diode row, so dips are only ever paired with dips from the same row and the
            ' same cycle.
            Dim curvesByDiode As New Dictionary(Of Integer, List(Of CurveItem))
            For Each curve As CurveItem In _data.GetDataReader().GetCurves(New DataSelection(cycle.Name))
                If curve.CurveName.Contains("Dip") Then
                    If Not curvesByDiode.ContainsKey(curve.DiodeRow) Then
                        curvesByDiode.Add(curve.DiodeRow, New List(Of CurveItem))
                    End If
                    curvesByDiode(curve.DiodeRow).Add(curve)
                End If
            Next
            For Each diodeRow As Integer In curvesByDiode.Keys
                Dim curves As List(Of CurveItem) = curvesByDiode(diodeRow)
                Dim dipTimes As New List(Of Double)
                For Each curve As CurveItem In curves
                    ' The dip time is the text between "Dip Time=" and " Fc=". A name holding "Dip
                    ' Time=" must also contain " Fc=" after it, or the Substring length turns
                    ' negative and throws.
                    If curve.CurveName.Contains("Dip Time=") Then
                        Dim indexStart As Integer = curve.CurveName.IndexOf("Dip Time=") + "Dip Time=".Length
                        Dim dipTimeText As String = curve.CurveName.Substring(indexStart, curve.CurveName.IndexOf(" Fc=") - indexStart)

                        Dim dipTime As Double = 0.0
                        If Double.TryParse(dipTimeText, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, dipTime) Then
                            dipTimes.Add(dipTime)
                        End If
                    End If
                Next

                ' dipTimes is paired with curves by position. If any time failed to parse, the
                ' positions no longer line up, so the whole row is skipped.
                If dipTimes.Count = curves.Count Then


                    ' A sorted copy is kept so that dipTimes still matches curves by index.
                    ' Example: times [30, 10, 20] sort to [10, 20, 30], giving the pairs (10, 20)
                    ' and (20, 30).
                    Dim orderedDips As New List(Of Double)(dipTimes)
                    orderedDips.Sort()

                    For nextDipIndex As Integer = 1 To orderedDips.Count - 1
                        Dim curveIndex1 As Integer = -1
                        Dim curveIndex2 As Integer = -1
                        ' The scan searches for the original positions of the two neighbouring
                        ' sorted times. Once both are found, the guard stops further matches, so
                        ' the first match wins. For the pair (10, 20) above, curveIndex1 = 1 and
                        ' curveIndex2 = 2.
                        For index As Integer = 0 To dipTimes.Count - 1 Step 1
                            If (curveIndex1 = -1 Or curveIndex2 = -1) And _
                            nextDipIndex < orderedDips.Count And _
                            index < dipTimes.Count Then
                                If orderedDips(nextDipIndex - 1) = dipTimes(index) Then
                                    curveIndex1 = index
                                End If
                                If orderedDips(nextDipIndex) = dipTimes(index) Then
                                    curveIndex2 = index
                                End If
                            End If
                        Next

                        ' curve1 holds the earlier dip, so the result is the later dip minus the
                        ' earlier one. The earlier dip time goes into the new curve's name.
                        If curveIndex1 <> -1 And curveIndex2 <> -1 Then
                            CreateDipSubtractedCurve(curves(curveIndex1), curves(curveIndex2), _
                            cycle.CycleNumber, dipTimes(curveIndex1), "SDT", " Fc=")
                        End If
                    Next

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Nothing is created unless both curves have the same number of points, because the
    ''' subtraction runs point by point.
    ''' </summary>
    Private Sub CreateDipSubtractedCurve(ByVal curve1 As CurveItem, ByVal curve2 As CurveItem, _
    ByVal cycleNumber As Integer, ByVal timeCurve1 As Double, ByVal subtractedDipId As String, _
    ByVal insertBeforeString As String)
        If curve1.BDataCurve.NumberOfPoints = curve2.BDataCurve.NumberOfPoints Then
            ' Create result X,Y arrays.
            Dim dataX1(curve1.BDataCurve.NumberOfPoints - 1) As Single
            Dim dataY1(curve1.BDataCurve.NumberOfPoints - 1) As Single
            Dim dataY2(curve2.BDataCurve.NumberOfPoints - 1) As Single
            Dim qShiftArray(curve1.BDataCurve.NumberOfPoints - 1) As Int32

            ' Get X,Y arrays from the original curves
            curve1.BDataCurve.GetArrays(False, dataX1, dataY1)
            ' The same X buffer is passed to both reads. The X values kept are the ones written
            ' last, and xOffset later reads from them.
            curve2.BDataCurve.GetArrays(False, dataX1, dataY2)

            For index As Integer = 0 To curve1.BDataCurve.NumberOfPoints - 1 Step 1
                ' dataY1 is reused to hold the result, curve2 minus curve1. The quality-shift
                ' array is all zeros, and QualityDataAvailable is set to False below.
                dataY1(index) = dataY2(index) - dataY1(index)
                qShiftArray(index) = 0
            Next index

            ' Example: curve2 name "Dip Time=20.0 Fc=2", timeCurve1 10 and cycle 3. The insert
            ' gives "Dip Time=20.0-10.0 Fc=2". Cutting after "Dip Time" leaves "=20.0-10.0 Fc=2",
            ' and the final name is "SDT=20.0-10.0 Fc=2-3".
            Dim dipCurveName As String = curve2.CurveName
            dipCurveName = dipCurveName.Insert(curve2.CurveName.IndexOf(insertBeforeString), "-" & timeCurve1.ToString("0.0"))
            Dim dipCurveNameIndexStart As Integer = dipCurveName.IndexOf("Dip Time") + "Dip Time".Length
            dipCurveName = dipCurveName.Substring(dipCurveNameIndexStart, dipCurveName.Length - dipCurveNameIndexStart)
            dipCurveName = subtractedDipId & dipCurveName & "-" & cycleNumber.ToString()

            Dim newCurveProperties As CurveProperties = New CurveProperties
            newCurveProperties.CurveClass = curve1.BDataCurve.CurveClass
            newCurveProperties.CurveName = dipCurveName
            newCurveProperties.CurveType = curve1.BDataCurve.CurveType
            ' With DeltaX fixed at 1000, the rate below is Round(1000 / 1000) = 1.
            newCurveProperties.DeltaX = 1000
            newCurveProperties.DiodeRow = curve1.DiodeRow
            newCurveProperties.FlowCell = curve1.FlowCell
            newCurveProperties.Hidden = curve1.BDataCurve.Hidden
            ' The length cap equals the point count, so the new curve holds exactly the subtracted
            ' data.
            newCurveProperties.MaxCurveLength = curve1.BDataCurve.NumberOfPoints
            newCurveProperties.MaxQShifts = 1000
            newCurveProperties.MeanCalculation = 0
            newCurveProperties.QualityDataAvailable = False
            newCurveProperties.rgbColor = curve1.BDataCurve.CurveColorAsWin32
            If newCurveProperties.DeltaX > 0 Then
                newCurveProperties.SamplingRate = CInt(System.Math.Round(1000 / newCurveProperties.DeltaX, MidpointRounding.AwayFromZero))
            Else
                newCurveProperties.SamplingRate = 0
            End If
            newCurveProperties.Spot = curve1.Spot
            newCurveProperties.WindowId = curve1.Window.WindowNumber
            newCurveProperties.xAxisLabel = curve1.BDataCurve.XLabel
            newCurveProperties.xAxisUnit = curve1.BDataCurve.XUnit
            ' The first X value is scaled by 1000 and rounded away from zero. For example, 12.3456
            ' becomes 12346.
            newCurveProperties.xOffset = CInt(System.Math.Round(1000 * dataX1(0), MidpointRounding.AwayFromZero))
            newCurveProperties.yAxisLabel = curve1.BDataCurve.YLabel
            newCurveProperties.yAxisUnit = curve1.BDataCurve.YUnit

            ' The curve is created in the cycle and window of curve1 and then filled in a separate
            ' call. reportPointWasCalculated receives the modifier's answer but is not read
            ' afterwards.
            Dim curve As CurveItem = _data.GetDataModifier().CreateCurve(cycleNumber, curve1.Window.WindowNumber, newCurveProperties)

            Dim reportPointWasCalculated As Boolean = False
            Dim curveDataPackage As New InstrumentManagement.RunData.CurveDataPackage(0, dataY1, qShiftArray)
            _data.GetDataModifier().AddCurveData(curve, curveDataPackage.Data, reportPointWasCalculated)
        End If
    End Sub

    ''' <summary>
    ''' The checkbox shows locked when axis 0 is on a user scale (AxisAutoScale = 0). It shows
    ''' indeterminate when visible axis 2 or 3 disagrees with axis 0. The chart is left with AxisId
    ''' set to 3.
    ''' </summary>
    Private Sub UpdateLockScaleState()
        Dim enableLockScale As Boolean = True
        Dim lockScale As Boolean

        Dim chart As AxBchartLib.AxBchart = _sensorgramBChart
        chart.AxisId = 0S
        lockScale = chart.AxisAutoScale = 0

        ' Look for differences in user/automatic scale setting.
        For Each axisId As Short In New Short() {2, 3}
            chart.AxisId = axisId
            If chart.AxisVisible Then
                If ((chart.AxisAutoScale = 0) AndAlso (Not lockScale)) OrElse _
                ((chart.AxisAutoScale <> 0) AndAlso (lockScale)) Then
                    enableLockScale = False
                End If
            End If
        Next axisId

        ' _updatingUserInterface is raised only while the checkbox is set. The Finally clears it
        ' even if setting the state throws.
        Try
            _updatingUserInterface = True
            If Not enableLockScale Then
                _lockScaleCheckBox.CheckState = CheckState.Indeterminate
            Else
                _lockScaleCheckBox.Checked = lockScale
            End If
        Finally
            _updatingUserInterface = False
        End Try
    End Sub

    ''' <summary>
    ''' Matching is by reference, not by name. Nothing is returned when no SensorgramCurve wraps the
    ''' given curve.
    ''' </summary>
    Private Function GetBoundSensorgramCurve(ByVal curve As CurveItem) As SensorgramCurve
        For Each sensorgramCurve As SensorgramCurve In _sensorgramArray
            If sensorgramCurve.Curve Is curve Then
                Return sensorgramCurve
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when there are no cycles, so callers comparing against it get False rather
    ''' than an exception.
    ''' </summary>
    Private Function GetLastCycle() As CycleItem
        If _data.Cycles.Count <= 0 Then
            Return Nothing
        Else
            Return _data.Cycles.Item(_data.Cycles.Count - 1)
        End If
    End Function

    Private Sub UpdateChartScale()
        Dim lastCycleIsActive As Boolean = False
        Dim chart As AxBchartLib.AxBchart
        chart = _sensorgramBChart
        Try
            ' When MethodState is above IDLE and the active window shows the last cycle, every
            ' auto-scaled axis is fitted to its curves instead of getting the fixed
            ' adjustments below. _activeCycleWindow must be set for this test.
            If InstrumentManager.Instance.InstrumentState.MethodState > MethodState.IDLE AndAlso _activeCycleWindow.Cycle Is GetLastCycle() Then
                lastCycleIsActive = True
                SetupAutoScaleParametersForRun(False)
            End If
            ' Redraw is suspended while the axes change and always restored in the Finally.
            chart.AutoRedraw = False
            ' This test reads whichever axis is currently selected on the chart, because AxisId
            ' has not been set yet in this method.
            If Not chart.AxisAutoScale = 0 Then
                RemoveEventLabels()
            End If

            Dim axisId As Short
            ' Axis 0 and axes 2 and 3 are handled. Hidden axes are left untouched.
            For Each axisId In New Short() {0, 2, 3}
                chart.AxisId = axisId
                If chart.AxisVisible Then
                    If Not chart.AxisAutoScale = 0 Then

                        If lastCycleIsActive Then
                            cAxisAdjustScale2FitCrvs(chart.lChart, axisId, -1)
                        Else
                            ' Outside a live run on the last cycle, axis 0 gets a different fixed
                            ' adjustment value from the other axes.
                            If axisId = 0 Then
                                cAxisAdjustScale(chart.lChart, axisId, 16)
                            Else
                                cAxisAdjustScale(chart.lChart, axisId, 24)
                            End If
                        End If


                        ' After fitting, the axis is put into auto-scale mode 2 and its zoom
                        ' history is dropped. An undo-zoom can then no longer return to a scale
                        ' from before the refit.
                        chart.AxisAutoScale = 2
                        cZoomDeleteStack(chart.lChart)


                    Else
                        ' User-scaled axes only get their auto-scale parameters set up when no
                        ' live run is showing on the last cycle. During such a run,
                        ' SetupAutoScaleParametersForRun has already been called.
                        If Not lastCycleIsActive Then
                            cAxisSetupAutoScale4Crvs(chart.lChart, axisId, _
                             2.0, 10 ^ -4, -1)
                        End If
                    End If
                End If
            Next axisId

            ' The loop leaves AxisId at 3, so axis 3's auto-scale state decides whether the event
            ' markers are rebuilt. AxisId is then reset to 0.
            If chart.AxisAutoScale <> 0 Then
                UpdateEventMarkers()
            End If
            chart.AxisId = 0S
        Finally
            chart.AutoRedraw = True
        End Try
    End Sub

    Private Sub UpdateReportPointMarkers()
        For Each sensorgramCurve As SensorgramCurve In _sensorgramArray
            sensorgramCurve.UpdateReportPointMarkersAndLabels()
        Next
    End Sub

    ''' <summary>
    ''' Every label point tracked in _eventLabels is removed from the chart, and the list is emptied
    ''' so later calls do not remove them twice.
    ''' </summary>
    Private Sub RemoveEventLabels()
        For Each bcPointItem As bcPointItem In _eventLabels
            cPointRemove(_sensorgramBChart.lChart, bcPointItem)
        Next
        _eventLabels.Clear()
    End Sub

    ''' <summary>
    ''' The marker curve is deleted and recreated on each call, so no stale markers survive a cycle
    ''' change. A negative id means there is no curve to delete or configure. Any exception is shown
    ''' in a dialog instead of propagating.
    ''' </summary>
    Private Sub UpdateEventMarkers()
        Try
            If _eventMarkerCurveId >= 0 Then
                cCrvDelete(_sensorgramBChart.lChart, _eventMarkerCurveId)
            End If


            _eventMarkerCurveId = cCrvCreate(_sensorgramBChart.lChart, "Event", -1, 0, 5, 0, ColorTranslator.ToWin32(Color.Black))
            If _eventMarkerCurveId >= 0 Then
                cCrvSetMarker(_sensorgramBChart.lChart, _eventMarkerCurveId, _
                8, 20, ColorTranslator.ToWin32(Color.Black))
                cCrvMapToAxis(_sensorgramBChart.lChart, _eventMarkerCurveId, _
                0, _eventMarkerVirtualScaleId)
            End If
            cCrvShow(_sensorgramBChart.lChart, _eventMarkerCurveId, CInt(S200Settings.ShowEventMarkers))


            ' With no cycles, the method exits leaving an empty marker curve. Past this point
            ' ActiveCycleWindow.Cycle must be set.
            If _data.Cycles.Count <= 0 Then
                Exit Sub
            End If
            Dim reader As DataReader = _data.GetDataReader()
            Dim selection As New DataSelection(ActiveCycleWindow.Cycle.Name)
            Dim eventData As ArrayList = reader.GetCycleEvents(selection)
            For Each eventItem As CycleEventItem In eventData
                ' Markers are skipped for events at time zero, and labels below are skipped for
                ' times not above zero. An event at a negative time therefore gets a marker but no
                ' label.
                If Not eventItem.Time = 0.0 AndAlso CycleEventFormatter.IsEventVisible(eventItem.EventId) Then
                    cCrvXYAdd(_sensorgramBChart.lChart, _eventMarkerCurveId, _
                    eventItem.Time, 0.0)
                End If
            Next eventItem
            ' Old labels are cleared even when labels are turned off, so switching the setting off
            ' hides them on the next update.
            RemoveEventLabels()
            If S200Settings.ShowEventLabels Then
                Dim bcPointStyle As New bcPointStyleClass
                bcPointStyle.MarkerStyle = psMarkerStyle.MARKERSTYLE_NONE
                For Each eventItem As CycleEventItem In eventData
                    If CycleEventFormatter.IsEventVisible(eventItem.EventId) AndAlso eventItem.Time > 0.0F Then
                        Dim newEventPoint As New bcPointItem
                        newEventPoint.x = eventItem.Time
                        newEventPoint.y = 0
                        newEventPoint.LabelOrientation = piLabelOrientation.TEXT_VERTICAL_CENTER
                        newEventPoint.LabelPlacement = piLabelPlacement.LABEL_IN_CENTER_OF_CURVE_BASE
                        newEventPoint.LabelVisible = True
                        With newEventPoint.Data
                            .Style = bcPointStyle
                            .Label = CycleEventFormatter.FormatEvent(eventItem.EventId, eventItem.Parameters)
                        End With
                        ' Each label is kept in _eventLabels so RemoveEventLabels can take it off
                        ' the chart later. Its Y axis is the same virtual scale used by the marker
                        ' curve.
                        cPointAdd(_sensorgramBChart.lChart, newEventPoint)
                        newEventPoint.YAxisId = _eventMarkerVirtualScaleId
                        _eventLabels.Add(newEventPoint)

                    End If
                Next eventItem
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)

        End Try
    End Sub

    Private Sub UpdateReportPointTable()
        ' The early return needs at least one cycle. _activeCycleWindow must be set before this is
        ' reached.
        If _data.Cycles.Count <= 0 Then Return
        ' While the delayed-update timer runs, the refresh is not done now. Restarting the timer
        ' pushes its due time back, so bursts of calls collapse into one later update.
        If _delayedReportPointUpdateTimer.Enabled Then
            _delayedReportPointUpdateTimer.Stop()
            _delayedReportPointUpdateTimer.Start()
            Return
        End If

        Dim reader As DataReader = _data.GetDataReader()
        Dim selection As New DataSelection( _
         Me._activeCycleWindow.Cycle.Name, Me._activeCycleWindow.WindowNumber)

        ' With no active curve, the overlay mode is ignored and the selection covers the whole
        ' cycle window. In the same-type mode, curves are matched on CurveClass.
        If Not _activeCurve Is Nothing Then
            Select Case _overlayMode
                Case SensorgramOverlayMode.ShowAllCurves
                    ' Nothing do to, selection contains all curves

                Case SensorgramOverlayMode.ShowCurvesOfSameType
                    For Each sgramCurve As SensorgramCurve In _sensorgramArray
                        If sgramCurve.Curve.BDataCurve.CurveClass = _activeCurve.BDataCurve.CurveClass Then
                            selection.AddCurve(sgramCurve.Curve.Name)
                        End If
                    Next

                Case SensorgramOverlayMode.ShowOnlyActiveCurve
                    selection.AddCurve(_activeCurve.Name)
            End Select
        End If
        Dim reportPoints As ArrayList = reader.GetReportPoints(selection)

        ' The selected report point is remembered before Clear() so it can be reselected after the
        ' rebuild.
        Dim selectedReportPoint As ReportPointItem = Nothing
        If _reportPointListView.SelectedItems.Count > 0 Then
            selectedReportPoint = CType(_reportPointListView.SelectedItems(0).Tag, ReportPointItem)
        End If

        Me._reportPointListView.BeginUpdate()
        Me._reportPointListView.Clear()
        With Me._reportPointListView.Columns
            Dim columnHeader As ColumnHeader
            Dim index As Integer
            ' One column is added per configured report point parameter, with numeric parameters
            ' right-aligned. A trailing blank column follows, and its width is forced to zero
            ' further down.
            For index = 0 To _reportPointNameResourceIds_st.GetUpperBound(0)
                columnHeader = .Add(_reportPointNames_st(index), -1, HorizontalAlignment.Left)
                Select Case _reportPointNameResourceIds_st(index)
                    Case _
                        StringTable.StringResourceId.ReportPointParameterFc, _
                        StringTable.StringResourceId.ReportPointParameterWindow, _
                        StringTable.StringResourceId.ReportPointParameterAbsResp, _
                        StringTable.StringResourceId.ReportPointParameterRelResp, _
                        StringTable.StringResourceId.ReportPointParameterSd, _
                        StringTable.StringResourceId.ReportPointParameterSlope, _
                        StringTable.StringResourceId.ReportPointParameterLRSd
                        columnHeader.TextAlign = HorizontalAlignment.Right
                    Case Else
                        ' Nothing to configure
                End Select
            Next index
            .Add(" ", 0, HorizontalAlignment.Left)
        End With

        With Me._reportPointListView.Items
            Dim value As String
            Dim listViewItem As ListViewItem = Nothing

            For Each reportPoint As ReportPointItem In reportPoints
                ' columnIndex starts at -1 so that the first parameter becomes the row's item text
                ' and all later ones become subitems. The column order therefore follows
                ' _reportPointNameResourceIds_st.
                Dim columnIndex As Integer = -1
                For Each resourceId As StringTable.StringResourceId In _reportPointNameResourceIds_st
                    Select Case resourceId
                        Case StringTable.StringResourceId.ReportPointParameterFc
                            value = reportPoint.Curve.FlowCell.ToString()
                            ' A flow cell of "0" or an empty value falls back to the reference
                            ' curve name, as shown for reference-subtracted curves.
                            If value = "" OrElse value = "0" Then
                                value = reportPoint.Curve.ReferenceCurveName
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterTime
                            value = Format(reportPoint.Time, "0.0#")

                        Case StringTable.StringResourceId.ReportPointParameterWindow
                            value = reportPoint.Window.ToString()

                        Case StringTable.StringResourceId.ReportPointParameterAbsResp
                            If reportPoint.IsValid Then
                                value = Format(reportPoint.AbsoluteResponse, "0.0")
                            Else
                                value = "#NA"
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterRelResp
                            If reportPoint.IsRelativeResponseValid Then
                                value = Format(reportPoint.RelativeResponse, "0.0")
                            ElseIf reportPoint.IsBaseline Then
                                value = "0.0"
                            Else
                                value = "#NA"
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterSd
                            If reportPoint.IsValid Then
                                value = Format(reportPoint.SD, "0.00")
                            Else
                                value = "#NA"
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterSlope
                            If reportPoint.IsValid Then
                                value = Format(reportPoint.Slope, "0.00")
                            Else
                                value = "#NA"
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterLRSd
                            If reportPoint.IsValid Then
                                value = Format(reportPoint.LRSD, "0.00")
                            Else
                                value = "#NA"
                            End If

                        Case StringTable.StringResourceId.ReportPointParameterBaseline
                            value = CType(IIf(reportPoint.IsBaseline, "Yes", "No"), String)

                        Case StringTable.StringResourceId.ReportPointParameterId
                            value = reportPoint.Name

                        ' A parameter id without a formatter shows "##", so the row still has one
                        ' cell per column.
                        Case Else
                            value = "##"
                    End Select

                    If columnIndex = -1 Then
                        listViewItem = .Add(value)
                        listViewItem.Tag = reportPoint
                    Else
                        listViewItem.SubItems.Add(value)
                    End If
                    columnIndex += 1
                Next resourceId
            Next reportPoint
        End With

        Me._reportPointListView.AllowColumnReorder = True
        Dim column As ColumnHeader
        For Each column In Me._reportPointListView.Columns
            ' -2 is the WinForms value that auto-sizes a column. The last, padding column is then
            ' collapsed to zero width.
            column.Width = -2
        Next column
        Me._reportPointListView.Columns(Me._reportPointListView.Columns.Count - 1).Width = 0

        ' Fix to restore the selection of the report point.
        If reportPoints.Contains(selectedReportPoint) Then
            For Each item As ListViewItem In Me._reportPointListView.Items
                If item.Tag Is selectedReportPoint Then
                    Me._reportPointListView.SelectedItems.Clear()
                    item.Selected = True
                    Exit For
                End If
            Next
        ElseIf selectedReportPoint IsNot Nothing Then
            For Each item As ListViewItem In Me._reportPointListView.Items
                Dim currentReportPoint As ReportPointItem = CType(item.Tag, ReportPointItem)
                If currentReportPoint.Name.Equals(selectedReportPoint.Name) Then
                    item.Selected = True
                    Exit For
                End If
            Next
        End If
        Me._reportPointListView.EndUpdate()

        ' This hack makes sure that at least one ReportPoint row is highlighted
        ' in DeltaControl and Method Run Setup.
        If Me._reportPointListView.SelectedItems.Count = 0 And Me._reportPointListView.Items.Count > 0 Then
            Dim form As SensorgramForm = TryCast(mainForm_gb.ActiveMdiChild, SensorgramForm)
            If form IsNot Nothing AndAlso form.Equals(Me) Then
                Me._reportPointListView.Items(0).Selected = True
            End If
        End If
    End Sub

End Class
