' Stands in for the module BChart5, the declarations of the native chart library. Each function
' takes the lChart handle of an AxBchartLib.AxBchart and works on that chart's curves, axes,
' point labels, cursors and zoom stack. Results: 0 (or an id, a count, a handle) on success, a
' negative error code otherwise (the codes of DipCheck's ChartExceptionType).

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports AxBchartLib
Imports BchartLib

Public Module BChart5

    Public Enum BCurveType
        BEZIER_CURVE = 1
        REGRESSION_CURVE = 2
    End Enum

    Public Const kBcSuccess As Integer = 0
    Public Const KBcAxisAdjustScaleFlagExtendIfSame As Integer = 1
    Public Const KBcAxisAdjustScaleFlagSetGoodScale As Integer = 2
    Public Const KBcAxisAdjustScaleFlagSetTolerantScale As Integer = 4
    Public Const KBcAxisAdjustScaleFlagDontDoggleMinor As Integer = 32
    Public Const KBcTickLabelSciShort As Integer = 1

    Private Const ErrSecondParameter As Integer = -2
    Private Const ErrThirdParameter As Integer = -3
    Private Const ErrFourthParameter As Integer = -4
    Private Const ErrInvalidChart As Integer = -10
    Private Const ErrAxisId As Integer = -11
    Private Const ErrMinGreaterThanMax As Integer = -14
    Private Const ErrCurveNotFound As Integer = -33
    Private Const ErrCurveIsEmpty As Integer = -34
    Private Const ErrObjectNotFound As Integer = -38
    Private Const ErrEmptyObject As Integer = -41
    Private Const ErrCurveIsFull As Integer = -42
    Private Const ErrInvalidCurvePoint As Integer = -46
    Private Const ErrInvalidCurveType As Integer = -47
    Private Const ErrExpressionSyntax As Integer = -51
    Private Const ErrParsing As Integer = -57
    Private Const ErrInvalidCursorId As Integer = -28
    Private Const ErrPointItemInUse As Integer = -62

#Region " Lookup "

    Private Function Find(ByVal lChart As Integer, ByRef chart As AxBchart) As Integer
        chart = AxBchart.FromHandle(lChart)
        Return If(chart Is Nothing, ErrInvalidChart, 0)
    End Function

    Private Function Find(ByVal lChart As Integer, ByVal nCrv As Integer, ByRef chart As AxBchart, ByRef curve As ChartCurve) As Integer
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Return If(chart.Curves.TryGetValue(nCrv, curve), 0, ErrCurveNotFound)
    End Function

    Private Function FindAxis(ByVal lChart As Integer, ByVal nAxis As Integer, ByRef chart As AxBchart, ByRef axis As ChartAxis) As Integer
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Return If(chart.Axes.TryGetValue(nAxis, axis), 0, ErrAxisId)
    End Function

    Private Function FindCursor(ByVal lChart As Integer, ByVal nCursor As Integer, ByRef chart As AxBchart, ByRef cursor As ChartCursor) As Integer
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Return If(chart.ChartCursors.TryGetValue(nCursor, cursor), 0, ErrInvalidCursorId)
    End Function

#End Region

#Region " Curves "

    ''' <summary>An XY curve; nMaxPts &lt;= 0 means no limit on its points.</summary>
    Public Function cCrvCreate(ByVal lChart As Integer, ByVal szName As String, ByVal nMaxPts As Integer, ByVal lFlags As Integer,
                               ByVal nLineStyle As Integer, ByVal nLineWidth As Integer, ByVal lColor As Integer) As Integer
        Return AddCurve(lChart, New ChartCurve With {.Kind = CurveKind.XY, .Name = szName, .MaxPoints = nMaxPts,
                                                     .LineStyle = nLineStyle, .LineWidth = nLineWidth, .Color = lColor})
    End Function

    ''' <summary>A curve of Y values only: point i lies at X = i * dDeltaX.</summary>
    Public Function cCrvVCreate(ByVal lChart As Integer, ByVal szName As String, ByVal dDeltaX As Double,
                                ByVal nLineStyle As Integer, ByVal nLineWidth As Integer, ByVal lColor As Integer) As Integer
        Return AddCurve(lChart, New ChartCurve With {.Kind = CurveKind.V, .Name = szName, .DeltaX = dDeltaX,
                                                     .LineStyle = nLineStyle, .LineWidth = nLineWidth, .Color = lColor})
    End Function

    ''' <summary>y = f(x) over dMinX..dMaxX (over the X axis when the range is empty).</summary>
    Public Function cCrvExprCreate(ByVal lChart As Integer, ByVal szName As String, ByVal szExpression As String, ByVal dMinX As Double, ByVal dMaxX As Double,
                                   ByVal nLineStyle As Integer, ByVal nLineWidth As Integer, ByVal lColor As Integer) As Integer
        Return AddCurve(lChart, New ChartCurve With {.Kind = CurveKind.Expression, .Name = szName, .Expression = szExpression, .X0 = dMinX, .XMax = dMaxX,
                                                     .LineStyle = nLineStyle, .LineWidth = nLineWidth, .Color = lColor})
    End Function

    ''' <summary>Solves dy/dx = f(x, y) from dX0 to dXMax; szParameters holds "name=value" pairs
    ''' (separated by ; or ,) for the expression, y0 the start value (default 0).</summary>
    Public Function cCrvODECreate(ByVal lChart As Integer, ByVal szName As String, ByVal szExpression As String, ByVal szParameters As String,
                                  ByVal dX0 As Double, ByVal dXMax As Double,
                                  ByVal nLineStyle As Integer, ByVal nLineWidth As Integer, ByVal lColor As Integer) As Integer
        Return AddCurve(lChart, New ChartCurve With {.Kind = CurveKind.ODE, .Name = szName, .Expression = szExpression, .Parameters = szParameters,
                                                     .X0 = dX0, .XMax = dXMax, .LineStyle = nLineStyle, .LineWidth = nLineWidth, .Color = lColor})
    End Function

    Private Function AddCurve(ByVal lChart As Integer, ByVal curve As ChartCurve) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        If curve.Kind = CurveKind.Expression OrElse curve.Kind = CurveKind.ODE Then
            Dim e As Integer = Calculate(chart, curve)
            If e <> 0 Then Return e
        End If
        Dim id As Integer = chart.NextCurveId
        chart.NextCurveId += 1
        chart.Curves(id) = curve
        chart.Redraw()
        Return id
    End Function

    ''' <summary>Fills an expression or ODE curve at its X values (those of XTemplate when set).</summary>
    Private Function Calculate(ByVal chart As AxBchart, ByVal curve As ChartCurve) As Integer
        Dim xs As New List(Of Double)
        Dim template As ChartCurve = Nothing
        If curve.XTemplate > 0 AndAlso chart.Curves.TryGetValue(curve.XTemplate, template) Then
            xs.AddRange(template.X)
        Else
            Dim low As Double = curve.X0, high As Double = curve.XMax
            If Not high > low Then
                low = chart.Axes(curve.XAxis).Min
                high = chart.Axes(curve.XAxis).Max
            End If
            For i As Integer = 0 To 100
                xs.Add(low + (high - low) * i / 100)
            Next
        End If
        Try
            Dim values As Dictionary(Of String, Double) = ChartExpression.ParseParameters(curve.Parameters)
            Dim ys As New List(Of Double)
            If curve.Kind = CurveKind.Expression Then
                For Each x As Double In xs
                    values("x") = x
                    ys.Add(ChartExpression.Evaluate(curve.Expression, values))
                Next
            ElseIf xs.Count > 0 Then
                Dim y As Double = If(values.ContainsKey("y0"), values("y0"), 0.0)
                ys.Add(y)
                For i As Integer = 1 To xs.Count - 1
                    y = RungeKuttaStep(curve.Expression, values, xs(i - 1), y, xs(i) - xs(i - 1))
                    ys.Add(y)
                Next
            End If
            curve.X.Clear()
            curve.Y.Clear()
            curve.X.AddRange(xs)
            curve.Y.AddRange(ys)
            Return 0
        Catch ex As FormatException
            Return ErrExpressionSyntax
        End Try
    End Function

    Private Function RungeKuttaStep(ByVal expression As String, ByVal values As Dictionary(Of String, Double), ByVal x As Double, ByVal y As Double, ByVal h As Double) As Double
        Dim f As Func(Of Double, Double, Double) =
            Function(xi As Double, yi As Double)
                values("x") = xi
                values("y") = yi
                Return ChartExpression.Evaluate(expression, values)
            End Function
        Dim k1 As Double = f(x, y)
        Dim k2 As Double = f(x + h / 2, y + h / 2 * k1)
        Dim k3 As Double = f(x + h / 2, y + h / 2 * k2)
        Dim k4 As Double = f(x + h, y + h * k3)
        Return y + h / 6 * (k1 + 2 * k2 + 2 * k3 + k4)
    End Function

    ''' <summary>Recalculates an expression or ODE curve at the X values of another curve.</summary>
    Public Function cCrvUseXValuesFromCrv(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nTemplateCrv As Integer) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.Kind <> CurveKind.Expression AndAlso curve.Kind <> CurveKind.ODE Then Return ErrInvalidCurveType
        If Not chart.Curves.ContainsKey(nTemplateCrv) Then Return ErrCurveNotFound
        curve.XTemplate = nTemplateCrv
        e = Calculate(chart, curve)
        chart.Redraw()
        Return e
    End Function

    Public Function cCrvSetName(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal szName As String) As Integer
        Return Change(lChart, nCrv, Sub(c) c.Name = szName)
    End Function

    Public Function cCrvShow(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal bShow As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c) c.Visible = bShow <> 0)
    End Function

    ''' <summary>A disabled curve is drawn grey and cannot be clicked.</summary>
    Public Function cCrvEnable(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal bEnable As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c) c.Enabled = bEnable <> 0)
    End Function

    Public Function cCrvShowInLegend(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal bShow As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c) c.InLegend = bShow <> 0)
    End Function

    ''' <summary>Line style 0 solid, 1 dash, 2 dot, 3 dash-dot, 4 dash-dot-dot, 5 none, 6 solid.</summary>
    Public Function cCrvSetAttr(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nLineStyle As Integer, ByVal nLineWidth As Integer, ByVal lColor As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c)
                                        c.LineStyle = nLineStyle
                                        c.LineWidth = nLineWidth
                                        c.Color = lColor
                                    End Sub)
    End Function

    ''' <summary>The low byte of nStyle picks the shape (0 none); the high bits are kept with it.</summary>
    Public Function cCrvSetMarker(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nStyle As Integer, ByVal nSize As Integer, ByVal lColor As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c)
                                        c.MarkerStyle = nStyle
                                        c.MarkerSize = nSize
                                        c.MarkerColor = lColor
                                    End Sub)
    End Function

    Public Function cCrvMapToAxis(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nXAxis As Integer, ByVal nYAxis As Integer) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If Not chart.Axes.ContainsKey(nXAxis) OrElse Not chart.Axes.ContainsKey(nYAxis) Then Return ErrAxisId
        curve.XAxis = nXAxis
        curve.YAxis = nYAxis
        chart.Redraw()
        Return 0
    End Function

    Private Function Change(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal action As Action(Of ChartCurve)) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        action(curve)
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>The number of points, or an error code.</summary>
    Public Function cCrvGetNoPts(ByVal lChart As Integer, ByVal nCrv As Integer) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        Return If(e <> 0, e, curve.X.Count)
    End Function

    Public Function cCrvGetXY(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nIndex As Integer, ByRef x As Double, ByRef y As Double) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If nIndex < 0 OrElse nIndex >= curve.X.Count Then Return ErrInvalidCurvePoint
        x = curve.X(nIndex)
        y = curve.Y(nIndex)
        Return 0
    End Function

    ''' <summary>The point of the curve nearest to (dX, dY) on screen, if within 10 pixels.</summary>
    Public Function cCrvGetPtFromXY(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal dX As Double, ByVal dY As Double,
                                    ByRef nIndex As Integer, ByRef x As Double, ByRef y As Double) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.X.Count = 0 Then Return ErrCurveIsEmpty
        Dim plot As Rectangle = chart.PlotArea(chart.ClientRectangle)
        Dim px As Single = chart.ToPixelX(curve.XAxis, dX, plot), py As Single = chart.ToPixelY(curve.YAxis, dY, plot)
        Dim best As Integer = -1, bestDistance As Double = 10.0
        For i As Integer = 0 To curve.X.Count - 1
            Dim d As Double = Math.Sqrt((chart.ToPixelX(curve.XAxis, curve.X(i), plot) - px) ^ 2 + (chart.ToPixelY(curve.YAxis, curve.Y(i), plot) - py) ^ 2)
            If d <= bestDistance Then
                bestDistance = d
                best = i
            End If
        Next
        If best < 0 Then Return ErrObjectNotFound
        nIndex = best
        x = curve.X(best)
        y = curve.Y(best)
        Return 0
    End Function

    Public Function cCrvXYAdd(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal x As Double, ByVal y As Double) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.Kind <> CurveKind.XY Then Return ErrInvalidCurveType
        If curve.MaxPoints > 0 AndAlso curve.X.Count >= curve.MaxPoints Then Return ErrCurveIsFull
        chart.AddPoint(curve, x, y)
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>Replaces the curve's points with nPts values read from the two buffers
    ''' (nDataType 1: Single, 2: Double).</summary>
    Public Function cCrvXYSetArrays(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal nDataType As Integer, ByVal nPts As Integer,
                                    ByVal pX As IntPtr, ByVal pY As IntPtr) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.Kind <> CurveKind.XY Then Return ErrInvalidCurveType
        If nDataType <> 1 AndAlso nDataType <> 2 Then Return ErrThirdParameter
        If nPts < 0 Then Return ErrFourthParameter
        If curve.MaxPoints > 0 AndAlso nPts > curve.MaxPoints Then Return ErrCurveIsFull
        Dim xs(nPts - 1) As Double, ys(nPts - 1) As Double
        If nDataType = 2 Then
            Marshal.Copy(pX, xs, 0, nPts)
            Marshal.Copy(pY, ys, 0, nPts)
        Else
            Dim xSingles(nPts - 1) As Single, ySingles(nPts - 1) As Single
            Marshal.Copy(pX, xSingles, 0, nPts)
            Marshal.Copy(pY, ySingles, 0, nPts)
            For i As Integer = 0 To nPts - 1
                xs(i) = xSingles(i)
                ys(i) = ySingles(i)
            Next
        End If
        curve.X.Clear()
        curve.Y.Clear()
        For i As Integer = 0 To nPts - 1
            chart.AddPoint(curve, xs(i), ys(i))
        Next
        chart.Redraw()
        Return 0
    End Function

    Public Function cCrvVAddVal(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal y As Double) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.Kind <> CurveKind.V Then Return ErrInvalidCurveType
        chart.AddPoint(curve, curve.X.Count * curve.DeltaX, y)
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>Appends the numbers in szValues, split at any character of szDelimiters; nothing
    ''' is appended if one of them is not a number.</summary>
    Public Function cCrvVParseVals(ByVal lChart As Integer, ByVal nCrv As Integer, ByVal szValues As String, ByVal szDelimiters As String) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        If curve.Kind <> CurveKind.V Then Return ErrInvalidCurveType
        Dim values As New List(Of Double)
        For Each part As String In szValues.Split(szDelimiters.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            Dim v As Double
            If part.Trim().Length = 0 Then Continue For
            If Not Double.TryParse(part.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then Return ErrParsing
            values.Add(v)
        Next
        For Each v As Double In values
            chart.AddPoint(curve, curve.X.Count * curve.DeltaX, v)
        Next
        chart.Redraw()
        Return 0
    End Function

    Public Function cCrvClear(ByVal lChart As Integer, ByVal nCrv As Integer) As Integer
        Return Change(lChart, nCrv, Sub(c)
                                        c.X.Clear()
                                        c.Y.Clear()
                                    End Sub)
    End Function

    Public Function cCrvDelete(ByVal lChart As Integer, ByVal nCrv As Integer) As Integer
        Dim chart As AxBchart = Nothing, curve As ChartCurve = Nothing
        Dim e As Integer = Find(lChart, nCrv, chart, curve)
        If e <> 0 Then Return e
        chart.Curves.Remove(nCrv)
        chart.Redraw()
        Return 0
    End Function

    Public Function cCrvDeleteAll(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        chart.Curves.Clear()
        chart.Redraw()
        Return 0
    End Function

#End Region

#Region " Axes and zoom "

    ''' <summary>A further axis (id 4 and up) that curves and point labels can map to; it is not drawn.</summary>
    Public Function cAxisCreateVirtual(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Dim id As Integer = Math.Max(4, chart.Axes.Keys.Max() + 1)
        chart.Axes(id) = New ChartAxis With {.AutoScale = 0}
        Return id
    End Function

    Public Function cAxisSetScale(ByVal lChart As Integer, ByVal nAxis As Integer, ByVal dMin As Double, ByVal dMax As Double,
                                  ByVal dMajor As Double, ByVal dMinor As Double, ByVal nAutoScale As Integer) As Integer
        Dim chart As AxBchart = Nothing, axis As ChartAxis = Nothing
        Dim e As Integer = FindAxis(lChart, nAxis, chart, axis)
        If e <> 0 Then Return e
        If Not dMin < dMax Then Return ErrMinGreaterThanMax
        axis.Min = dMin
        axis.Max = dMax
        axis.Major = dMajor
        axis.Minor = dMinor
        axis.AutoScale = CShort(nAutoScale)
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>Fits the axis to the data of the visible curves mapped to it. Flags: 1 widen a
    ''' single value, 8 add 5% headroom, 2 or 16 round the ends to the major step (64: twice as
    ''' many steps; 4: to the minor step), 32 keep the minor step.</summary>
    Public Function cAxisAdjustScale(ByVal lChart As Integer, ByVal nAxis As Integer, ByVal nFlags As Integer) As Integer
        Dim chart As AxBchart = Nothing, axis As ChartAxis = Nothing
        Dim e As Integer = FindAxis(lChart, nAxis, chart, axis)
        If e <> 0 Then Return e
        Dim low As Double, high As Double
        If Not chart.DataRange(nAxis, -1, low, high) Then Return 0
        If high - low <= Math.Abs(high) * 0.000000000001 Then
            If (nFlags And KBcAxisAdjustScaleFlagExtendIfSame) = 0 Then Return 0
            Dim d As Double = If(low = 0, 1.0, Math.Abs(low) * 0.1)
            low -= d
            high += d
        End If
        If (nFlags And BChart.CONST_ADJUST_MEDIA) <> 0 Then
            Dim margin As Double = (high - low) * 0.05
            low -= margin
            high += margin
        End If
        If (nFlags And (BChart.CONST_ADJUST_NICE Or BChart.CONST_ADJUST_UPDATE)) <> 0 Then
            Dim stepValue As Double = ChartAxis.NiceStep((high - low) / If((nFlags And BChart.CONST_ADJUST_MANY) <> 0, 20, 10))
            If (nFlags And KBcAxisAdjustScaleFlagSetTolerantScale) <> 0 Then stepValue /= 5
            low = Math.Floor(low / stepValue) * stepValue
            high = Math.Ceiling(high / stepValue) * stepValue
        End If
        axis.Min = low
        axis.Max = high
        axis.Major = -1
        If (nFlags And KBcAxisAdjustScaleFlagDontDoggleMinor) = 0 Then axis.Minor = -1
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>Fits the axis exactly to one curve (nCrv -1: all visible curves on it), no
    ''' narrower than its minimum extent and within its AxisAutoMin..AxisAutoMax.</summary>
    Public Function cAxisAdjustScale2FitCrvs(ByVal lChart As Integer, ByVal nAxis As Integer, ByVal nCrv As Integer) As Integer
        Dim chart As AxBchart = Nothing, axis As ChartAxis = Nothing
        Dim e As Integer = FindAxis(lChart, nAxis, chart, axis)
        If e <> 0 Then Return e
        Dim low As Double, high As Double
        If Not chart.DataRange(nAxis, nCrv, low, high) Then Return 0
        Dim extent As Double = Math.Max(axis.FitMinExtent, 0.000000000001)
        If high - low < extent Then
            Dim centre As Double = (low + high) / 2
            low = centre - extent / 2
            high = centre + extent / 2
        End If
        axis.Min = low
        axis.Max = high
        axis.Clamp()
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>Keeps the fitting settings of an axis: a growth factor, the minimum extent and the curve (-1: all).</summary>
    Public Function cAxisSetupAutoScale4Crvs(ByVal lChart As Integer, ByVal nAxis As Integer, ByVal dFactor As Double, ByVal dMinExtent As Double, ByVal nCrv As Integer) As Integer
        Dim chart As AxBchart = Nothing, axis As ChartAxis = Nothing
        Dim e As Integer = FindAxis(lChart, nAxis, chart, axis)
        If e <> 0 Then Return e
        axis.FitFactor = dFactor
        axis.FitMinExtent = dMinExtent
        axis.FitCurve = nCrv
        Return 0
    End Function

    ''' <summary>The tick label format of an axis (0 number, 1 short scientific, 2 time).</summary>
    Public Function cTickGetLabelFormat(ByVal lChart As Integer, ByVal nAxis As Integer, ByRef nFormat As Short) As Integer
        Dim chart As AxBchart = Nothing, axis As ChartAxis = Nothing
        Dim e As Integer = FindAxis(lChart, nAxis, chart, axis)
        If e = 0 Then nFormat = axis.LabelFormat
        Return e
    End Function

    Public Function cZoomPushScale(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        chart.PushScale()
        Return 0
    End Function

    Public Function cZoomPopScale(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        If chart.ZoomStack.Count = 0 Then Return ErrEmptyObject
        chart.PopScale()
        Return 0
    End Function

    Public Function cZoomDeleteStack(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        chart.ZoomStack.Clear()
        Return 0
    End Function

    Public Function cZoomGetStackSize(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Return chart.ZoomStack.Count
    End Function

#End Region

#Region " Point labels, cursors, chart "

    Public Function cPointAdd(ByVal lChart As Integer, ByVal pointItem As bcPointItem) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        If pointItem Is Nothing Then Return ErrSecondParameter
        If chart.PointItems.Contains(pointItem) Then Return ErrPointItemInUse
        chart.PointItems.Add(pointItem)
        chart.Redraw()
        Return 0
    End Function

    Public Function cPointRemove(ByVal lChart As Integer, ByVal pointItem As bcPointItem) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        If Not chart.PointItems.Remove(pointItem) Then Return ErrObjectNotFound
        chart.Redraw()
        Return 0
    End Function

    Public Function cPointRemoveAll(ByVal lChart As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        chart.PointItems.Clear()
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>A cursor (id &gt; 0) of a BCurveType at (0, 0).</summary>
    Public Function cCursorCreate(ByVal lChart As Integer, ByVal nType As Integer, ByVal lColor As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        If nType <> BCurveType.BEZIER_CURVE AndAlso nType <> BCurveType.REGRESSION_CURVE Then Return ErrSecondParameter
        Dim id As Integer = chart.NextCursorId
        chart.NextCursorId += 1
        chart.ChartCursors(id) = New ChartCursor With {.Type = nType, .Color = lColor}
        chart.Redraw()
        Return id
    End Function

    ''' <summary>Nonzero bX: the cursor follows the mouse while the user drags in the chart;
    ''' nonzero bY: its Y follows the active curve.</summary>
    Public Function cCursorAutoMove(ByVal lChart As Integer, ByVal nCursor As Integer, ByVal bX As Integer, ByVal bY As Integer) As Integer
        Dim chart As AxBchart = Nothing, cursor As ChartCursor = Nothing
        Dim e As Integer = FindCursor(lChart, nCursor, chart, cursor)
        If e <> 0 Then Return e
        cursor.AutoMoveX = bX <> 0
        cursor.AutoMoveY = bY <> 0
        Return 0
    End Function

    Public Function cCursorMove(ByVal lChart As Integer, ByVal nCursor As Integer, ByVal x As Double, ByVal y As Double) As Integer
        Dim chart As AxBchart = Nothing, cursor As ChartCursor = Nothing
        Dim e As Integer = FindCursor(lChart, nCursor, chart, cursor)
        If e <> 0 Then Return e
        cursor.X = x
        cursor.Y = y
        chart.Redraw()
        Return 0
    End Function

    Public Function cCursorGetPos(ByVal lChart As Integer, ByVal nCursor As Integer, ByRef x As Double, ByRef y As Double) As Integer
        Dim chart As AxBchart = Nothing, cursor As ChartCursor = Nothing
        Dim e As Integer = FindCursor(lChart, nCursor, chart, cursor)
        If e <> 0 Then Return e
        x = cursor.X
        y = cursor.Y
        Return 0
    End Function

    Public Function cCursorDelete(ByVal lChart As Integer, ByVal nCursor As Integer) As Integer
        Dim chart As AxBchart = Nothing, cursor As ChartCursor = Nothing
        Dim e As Integer = FindCursor(lChart, nCursor, chart, cursor)
        If e <> 0 Then Return e
        chart.ChartCursors.Remove(nCursor)
        chart.Redraw()
        Return 0
    End Function

    ''' <summary>The object at a point of the control: 101 title, 102 bottom axis, 103 left axis,
    ''' 104 right axis, 100 plot area, 0 none.</summary>
    Public Function cPt2Obj(ByVal lChart As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        Return chart.PointToObject(x, y)
    End Function

    ''' <summary>Keeps which error messages are masked; the stand-in shows no messages of its own.</summary>
    Public Function cChartMaskErrMsgStatus(ByVal lChart As Integer, ByVal nMask As Integer, ByVal nStatus As Integer) As Integer
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return ErrInvalidChart
        chart.ErrMsgMask = nMask
        Return 0
    End Function

    ''' <summary>Draws the chart into an enhanced metafile of nWidth x nHeight and returns its
    ''' handle (New Metafile(handle, True) takes it over), or IntPtr.Zero for an unknown chart.</summary>
    Public Function cChartCreateMemEMF(ByVal lChart As Integer, ByVal hDC As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
        Dim chart As AxBchart = Nothing
        If Find(lChart, chart) <> 0 Then Return IntPtr.Zero
        Return chart.CreateMetafileHandle(hDC, nWidth, nHeight)
    End Function

#End Region

End Module
