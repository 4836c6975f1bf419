''' <summary>
''' A curve of a sensorgram window: its data (BDataCurve) with report points, area points and
''' keywords. Flow cell, spot and diode come from the curve's keywords.
''' </summary>
Public Class CurveItemBase
    Protected _window As WindowItemBase
    Protected _bDataCurve As BDataCurve
    Protected Friend _areaPoints As AreaPointItemCollectionBase
    Protected Friend _reportPoints As ReportPointItemCollectionBase
    Protected Friend _keywords As KeywordItemCollectionBase

    Public Sub New(ByVal parentWindow As WindowItemBase)
        _window = parentWindow
    End Sub

    Public ReadOnly Property BDataCurve() As BDataCurve
        Get
            Return _bDataCurve
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _bDataCurve.Name
        End Get
    End Property

    Private Function KeywordValue(ByVal key As String) As String
        If _keywords Is Nothing OrElse Not _keywords.ContainsKey(key) Then Return ""
        Return CType(_keywords(key), KeywordItemBase).Value
    End Function

    ''' <summary>The value of the Flowcell system keyword ("" when the curve has none).</summary>
    Public ReadOnly Property FlowCell() As String
        Get
            Return KeywordValue(SystemKeywords.Flowcell.ToString())
        End Get
    End Property

    ''' <summary>The value of the curve's Spot keyword ("" when the curve has none).</summary>
    Public ReadOnly Property Spot() As String
        Get
            Return KeywordValue("Spot")
        End Get
    End Property

    ''' <summary>The value of the Diode system keyword (0 when the curve has none).</summary>
    Public ReadOnly Property DiodeRow() As Integer
        Get
            Return CInt(Val(KeywordValue(SystemKeywords.Diode.ToString())))
        End Get
    End Property

    ''' <summary>
    ''' Recalculates every report point in time order; each point after a baseline point gets its
    ''' response relative to the latest valid baseline before it.
    ''' </summary>
    Public Sub CalculateReportPoints()
        Dim points As New List(Of ReportPointItemBase)
        For Each point As ReportPointItemBase In _reportPoints
            points.Add(point)
        Next
        points.Sort(Function(a, b) a.Time.CompareTo(b.Time))
        Dim baselineDefined As Boolean = False
        Dim baseline As Double
        For Each point As ReportPointItemBase In points
            If point.CalculateReportPoint(baselineDefined, baseline) AndAlso point.IsBaseline Then
                baselineDefined = True
                baseline = point.AbsoluteResponse
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links the curve into a sensorgram chart (BChart5): a chart curve (on the right Y axis 3
    ''' for overlay curves, colour -1 drawn black) that gets the curve's points, and while the
    ''' program is idle those added since, until the chart curve or the data curve is gone.
    ''' Returns the chart curve id, or the chart's negative error code.
    ''' </summary>
    Public Function CreateLinkedBChartCurve(ByVal chartId As Integer, ByVal curveName As String, ByVal displayOnRightXAxis As Boolean, ByVal color As Integer, ByVal lineWidth As Integer, ByVal showQualityData As Boolean, ByVal lineStyle As Integer) As Integer
        Dim id As Integer = cCrvCreate(chartId, curveName, -1, 0, lineStyle, lineWidth, If(color = -1, 0, color))
        If id < 0 Then Return id
        If displayOnRightXAxis Then cCrvMapToAxis(chartId, id, 0, 3)
        Dim handle As Integer = _bDataCurve.BDataCurveHandle
        Dim link As EventHandler = Nothing
        link = Sub(sender As Object, e As EventArgs)
                   Dim shown As Integer = cCrvGetNoPts(chartId, id)
                   Dim count As Integer = dCrvGetNoPts(handle)
                   If shown < 0 OrElse count < 0 Then
                       RemoveHandler Application.Idle, link
                       Return
                   End If
                   Dim x, y As Double
                   For i As Integer = shown To count - 1
                       dCrvGetPt(handle, i, x, y)
                       cCrvXYAdd(chartId, id, x, y)
                   Next
               End Sub
        link(Nothing, EventArgs.Empty)
        AddHandler Application.Idle, link
        Return id
    End Function

    ''' <summary>Shows the curve in a sensorgram chart; see CreateLinkedBChartCurve.</summary>
    Public Function DisplayInChart(ByVal chartId As Integer, ByVal curveName As String, ByVal displayOnRightXAxis As Boolean, ByVal color As Integer, ByVal lineWidth As Integer, ByVal showQualityData As Boolean, ByVal lineStyle As Integer, ByVal displayRpt As Boolean, ByVal displayRptId As Boolean) As Integer
        Return CreateLinkedBChartCurve(chartId, curveName, displayOnRightXAxis, color, lineWidth, showQualityData, lineStyle)
    End Function
End Class
