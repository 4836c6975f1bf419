' Wraps one data curve as a set of chart curves on an AxBChart control. The constructor creates
' three chart curves: the linked sensorgram curve, a report point marker curve and an area point
' marker curve. Visible shows or hides all three together. MakeActiveInChart selects the
' sensorgram curve and writes its axis labels. UpdateReportPointMarkersAndLabels rebuilds the
' markers and text labels from the DataManager. Dispose deletes the curves and labels and clears
' the chart reference, so no other member may be called after it.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.SharedModules
Imports System.Collections
Imports Solrato.Framework
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.ApplicationManagement
Imports Solrato.S200.PublishedProceduresManagement
Imports AxBchartLib

#Region " Class SensorgramCurve "

Public Class SensorgramCurve : Implements IDisposable
    Private _curve As CurveItem
    Private _cycleWindow As WindowItem
    Private _data As DataManager
    Private _sensorgramBChart As AxBChart
    ''' <summary>
    ''' Ids start at -1. If cCrvCreate returns a negative id, the report and area curves skip marker
    ''' setup and never receive points.
    ''' </summary>
    Private _sensorgramCurveId As Integer = -1
    Private _reportPointCurveId As Integer = -1
    Private _areaPointCurveId As Integer = -1
    ''' <summary>
    ''' Keeps every label point added to the chart, so the next refresh or Dispose can remove it
    ''' again.
    ''' </summary>
    Private _reportPointLabelArray As New ArrayList
    ''' <summary>
    ''' All report point labels share this one style object, so setting its Visible in the Visible
    ''' setter shows or hides every label at once.
    ''' </summary>
    Private _reportPointLabelStyle As BchartLib.bcPointStyle = New BchartLib.bcPointStyleClass()
    Private _visible As Boolean = True


    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            ' Returning early when the value is unchanged avoids repeating the chart show calls.
            If Value = _visible Then Exit Property

            _visible = Value

            cCrvShow(_sensorgramBChart.lChart, _sensorgramCurveId, _visible)
            cCrvShow(_sensorgramBChart.lChart, _reportPointCurveId, _visible)
            ' Area markers need both visibility and a service mode level of Internal or higher,
            ' matching the check the constructor makes.
            cCrvShow(_sensorgramBChart.lChart, _areaPointCurveId, _visible AndAlso _
                                                            StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal)
            _reportPointLabelStyle.Visible = _visible

        End Set
    End Property

    Public ReadOnly Property Curve() As CurveItem
        Get
            Return _curve
        End Get
    End Property

    Public ReadOnly Property ChartCurveId() As Integer
        Get
            Return _sensorgramCurveId
        End Get
    End Property

#Region " Constructor "
    Public Sub New(ByVal curve As CurveItem, _
                   ByVal window As WindowItem, _
                   ByVal data As DataManager, _
                   ByVal sensorgramBChart As AxBChart)
        _curve = curve
        _cycleWindow = window
        _data = data
        _sensorgramBChart = sensorgramBChart
        ' The curve item creates its own chart curve and returns the id that is later used to
        ' activate, show and delete it.
        _sensorgramCurveId = _curve.CreateLinkedBChartCurve(_sensorgramBChart.lChart)

        _reportPointCurveId = cCrvCreate(_sensorgramBChart.lChart, "RPoint", -1, 0, 5, 0, QBColor(0))
        If _reportPointCurveId >= 0 Then
            cCrvSetMarker(_sensorgramBChart.lChart, _reportPointCurveId, -32766, 20, QBColor(0))
            ' With overlay display the marker curve is remapped with cCrvMapToAxis; otherwise it
            ' keeps the axis it was created with.
            If _curve.BDataCurve.DisplayOverlay Then
                cCrvMapToAxis(_sensorgramBChart.lChart, _reportPointCurveId, 0, 3)
            End If
        End If

        _areaPointCurveId = cCrvCreate(_sensorgramBChart.lChart, "APoint", -1, 0, 5, 0, QBColor(0))
        If _areaPointCurveId >= 0 Then
            cCrvSetMarker(_sensorgramBChart.lChart, _areaPointCurveId, 16386, 20, QBColor(0))
            If _curve.BDataCurve.DisplayOverlay Then
                cCrvMapToAxis(_sensorgramBChart.lChart, _areaPointCurveId, 0, 3)
            End If
            ' Area markers start hidden unless the service mode is Internal or higher; the Visible
            ' setter checks this again on each change.
            cCrvShow(_sensorgramBChart.lChart, _areaPointCurveId, StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal)
        End If

        ' The label style is set up once here, and every label created later refers to it.
        _reportPointLabelStyle.MarkerStyle = CType(0, BchartLib.psMarkerStyle)
    End Sub
#End Region

    Public Sub MakeActiveInChart()
        Try
            With _sensorgramBChart
                ' Each axis text is written by first selecting a LabelId and then assigning
                ' LabelText, so each pair of lines must stay in that order.
                .ActiveCrv = _sensorgramCurveId

                ' Set x axis label and unit
                .LabelId = 6
                .LabelText = Curve.BDataCurve.XLabel
                .LabelId = 7
                .LabelText = Curve.BDataCurve.XUnit

                'Set y axis label and unit depending on curve's display overlay
                If Curve.BDataCurve.DisplayOverlay Then
                    ' use primary y axis
                    .LabelId = 4
                    .LabelText = Curve.BDataCurve.YLabel
                    .LabelId = 2
                    .LabelText = Curve.BDataCurve.YUnit
                Else
                    ' use secondary y axis
                    .LabelId = 3
                    .LabelText = Curve.BDataCurve.YLabel
                    .LabelId = 0
                    .LabelText = Curve.BDataCurve.YUnit
                End If
            End With
        Catch ex As Exception
            ' Errors are shown in a dialog and not passed on, so the caller continues even if the
            ' chart update stopped partway.
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Public Sub UpdateReportPointMarkersAndLabels()
        Try
            Dim readData As DataReader = _data.GetDataReader
            ' Report points are looked up by cycle name, window number and curve name.
            Dim curveDataId As New DataSelection(_cycleWindow.Cycle.Name, _cycleWindow.WindowNumber, _curve.CurveName)
            Dim rPointArray As ArrayList
            rPointArray = readData.GetReportPoints(curveDataId)

            'remove all points
            If _reportPointCurveId >= 0 Then
                ' Markers are cleared whatever the settings say, so turning ShowReportPointMarkers
                ' off removes old markers on the next refresh.
                cCrvClear(_sensorgramBChart.lChart, _reportPointCurveId)
            End If

            If S200Settings.ShowReportPointMarkers AndAlso _reportPointCurveId >= 0 Then
                For Each report As ReportPointItem In rPointArray
                    Dim plotPoints As ThreePointPlotValues = report.GetTriPlotValues

                    ' Each report adds three points in the order left, centre, right; two reports
                    ' give six marker points.
                    cCrvXYAdd(_sensorgramBChart.lChart, _reportPointCurveId, plotPoints.xLeft, plotPoints.yLeft)
                    cCrvXYAdd(_sensorgramBChart.lChart, _reportPointCurveId, plotPoints.x, plotPoints.y)
                    cCrvXYAdd(_sensorgramBChart.lChart, _reportPointCurveId, plotPoints.xRight, plotPoints.yRight)

                Next
            End If
            Dim curvePointLabel As BchartLib.bcPointItem
            ' Old labels are removed before the setting is checked, so turning labels off also
            ' clears the existing ones.
            For Each curvePointLabel In _reportPointLabelArray
                cPointRemove(_sensorgramBChart.lChart, curvePointLabel)
            Next
            _reportPointLabelArray.Clear()
            If S200Settings.ShowReportPointLabels Then
                For Each report As ReportPointItem In rPointArray
                    Dim plotPoints As ThreePointPlotValues = report.GetTriPlotValues

                    'Add labels
                    Dim rPointPoint As New BchartLib.bcPointItem
                    ' A label is anchored only at the centre point of its report.
                    rPointPoint.x = plotPoints.x
                    rPointPoint.y = plotPoints.y
                    rPointPoint.LabelOrientation = CType(270, BchartLib.piLabelOrientation)
                    rPointPoint.LabelPlacement = CType(1, BchartLib.piLabelPlacement)
                    rPointPoint.LabelVisible = True
                    With rPointPoint.Data
                        .Style = _reportPointLabelStyle
                        .Label = report.Name
                    End With
                    cPointAdd(_sensorgramBChart.lChart, rPointPoint)
                    ' The label is kept in the list so the next refresh or Dispose can remove it.
                    _reportPointLabelArray.Add(rPointPoint)
                Next
            End If

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(mainForm_gb, exp)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Take this object off the finalization queue, and prevent
        '   finalization code for this object from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    Private _disposed As Boolean
    ''' <summary>
    ''' The disposing flag is not read; the chart curves and labels are released either way, and
    ''' _disposed makes any repeat call do nothing.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            cCrvDelete(_sensorgramBChart.lChart, _sensorgramCurveId)
            cCrvDelete(_sensorgramBChart.lChart, _reportPointCurveId)
            cCrvDelete(_sensorgramBChart.lChart, _areaPointCurveId)
            Dim curvePointLabel As BchartLib.bcPointItem
            For Each curvePointLabel In _reportPointLabelArray
                cPointRemove(_sensorgramBChart.lChart, curvePointLabel)
            Next
            _reportPointLabelStyle = Nothing
            ' Once the chart reference is cleared, Visible, MakeActiveInChart and
            ' UpdateReportPointMarkersAndLabels would fail on it.
            _sensorgramBChart = Nothing
            _disposed = True
        End If
    End Sub

End Class
#End Region
