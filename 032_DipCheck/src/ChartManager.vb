Imports AxBchartLib

''' <summary>
''' Draws curves of the detector view in a chart: the data of one number (a row or a pixel, got
''' through the delegate) or of the read options' selections, an interval averaged point by point.
''' The curve names start with the prefix; the tooltip names the curve last activated.
''' </summary>
Public Class ChartManager

    ''' <summary>
    ''' The values of row or pixel number (1-based), or Nothing when there is no such number.
    ''' </summary>
    Public Delegate Function GetXYCurveData(ByVal number As Integer) As String()

    Private _prefix As String
    Private WithEvents _chart As AxBchart
    Private _toolTip As ToolTip
    Private _yAxisMax As Integer
    Private _getData As GetXYCurveData
    ''' <summary>
    ''' Keyed by the chart's CurveId.
    ''' </summary>
    Private _curves As New Hashtable

    <CLSCompliant(False)> _
    Public Sub New(ByVal prefix As String, ByVal chart As AxBchart, ByVal toolTip As ToolTip, _
                   ByVal yAxisMax As Integer, ByVal getDataDelegate As GetXYCurveData)
        _prefix = prefix
        _chart = chart
        _toolTip = toolTip
        _yAxisMax = yAxisMax
        _getData = getDataDelegate
    End Sub

    ''' <summary>
    ''' Data that is missing or empty is not drawn.
    ''' </summary>
    Protected Overridable Function CanDisplay(ByVal data() As String) As Boolean
        Return data IsNot Nothing AndAlso data.Length > 0
    End Function

    Public Sub Clear()
        For Each curve As XYCurve In _curves.Values
            curve.Dispose()
        Next
        _curves.Clear()
        _chart.Refresh()
    End Sub

    Public Sub UpdateSingle(ByVal number As Integer, ByVal autoScale As Boolean)
        Clear()
        AddCurve(_prefix & number, _getData(number))
        Rescale(autoScale)
    End Sub

    Public Sub UpdateMultiple(ByVal selections As List(Of CurveSelection), ByVal autoScale As Boolean)
        Clear()
        For Each selection As CurveSelection In selections
            If selection.Averaged Then
                AddCurve(_prefix & selection.Lower & "-" & selection.Upper, Average(selection.Lower, selection.Upper))
            Else
                AddCurve(_prefix & selection.Lower, _getData(selection.Lower))
            End If
        Next
        Rescale(autoScale)
    End Sub

    ''' <summary>
    ''' Fits the y axis to the curves.
    ''' </summary>
    Public Sub AdjustScale()
        BChart5.cAxisAdjustScale(_chart.lChart, BChartAxisId.Y, 18)
        _chart.Refresh()
    End Sub

    ''' <summary>
    ''' Puts the y axis back to 0 to the maximum given at construction.
    ''' </summary>
    Public Sub ResetYScale()
        _chart.AxisId = BChartAxisId.Y
        _chart.AxisMin = 0
        _chart.AxisMax = _yAxisMax
        _chart.Refresh()
    End Sub

    ''' <summary>
    ''' Point x is value index + 1.
    ''' </summary>
    Private Sub AddCurve(ByVal name As String, ByVal data() As String)
        If Not CanDisplay(data) Then Return
        Dim curve As New XYCurve(_chart.lChart, name, BChartLineStyles.InsideFrame, 0, [Global].Colors((_curves.Count + 1) Mod [Global].Colors.Length))
        _curves.Add(curve.CurveId, curve)
        For i As Integer = 0 To data.GetUpperBound(0)
            curve.AddXY(i + 1, CDbl(data(i)))
        Next
    End Sub

    ''' <summary>
    ''' The mean of each value over the numbers lower to upper that can be displayed; Nothing when
    ''' none can.
    ''' </summary>
    Private Function Average(ByVal lower As Integer, ByVal upper As Integer) As String()
        Dim sums() As Double = Nothing
        Dim count As Integer = 0
        For number As Integer = lower To upper
            Dim data() As String = _getData(number)
            If CanDisplay(data) Then
                If sums Is Nothing Then ReDim sums(data.GetUpperBound(0))
                For i As Integer = 0 To Math.Min(sums.GetUpperBound(0), data.GetUpperBound(0))
                    sums(i) += CDbl(data(i))
                Next
                count += 1
            End If
        Next
        If count = 0 Then Return Nothing
        Return sums.Select(Function(sum) (sum / count).ToString()).ToArray()
    End Function

    Private Sub Rescale(ByVal autoScale As Boolean)
        BChart5.cAxisAdjustScale(_chart.lChart, BChartAxisId.X, 18)
        If autoScale Then
            AdjustScale()
        Else
            ResetYScale()
        End If
    End Sub

    Private Sub _chart_ActivateCrv(ByVal sender As Object, ByVal e As _DBchartEvents_ActivateCrvEvent) Handles _chart.ActivateCrv
        If _curves.ContainsKey(e.nCrvId) Then
            _toolTip.SetToolTip(_chart, CType(_curves(e.nCrvId), XYCurve).Name)
        End If
    End Sub
End Class
