' Part of the stand-in for the sensorgram chart (AxBchartLib.AxBchart and the native BChart5
' library): the curves, axes and cursors one chart keeps.

Friend Enum CurveKind
    XY
    V
    Expression
    ODE
End Enum

Friend Class ChartCurve
    Public Kind As CurveKind
    Public Name As String
    Public ReadOnly X As New List(Of Double)
    Public ReadOnly Y As New List(Of Double)
    Public XAxis As Integer = 0
    Public YAxis As Integer = 2
    Public MaxPoints As Integer
    Public LineStyle As Integer
    Public LineWidth As Integer
    Public Color As Integer
    Public MarkerStyle As Integer
    Public MarkerSize As Integer
    Public MarkerColor As Integer
    Public Visible As Boolean = True
    Public Enabled As Boolean = True
    Public InLegend As Boolean = True
    ''' <summary>V curves: X of point i is i * DeltaX.</summary>
    Public DeltaX As Double
    ''' <summary>Expression and ODE curves: y = f(x) or dy/dx = f(x, y), over X0..XMax or the X values of XTemplate.</summary>
    Public Expression As String
    Public Parameters As String
    Public X0 As Double
    Public XMax As Double
    Public XTemplate As Integer
End Class

Friend Class ChartAxis
    Public Min As Double = 0.0
    Public Max As Double = 100.0
    ''' <summary>Tick steps; -1 lets the chart choose.</summary>
    Public Major As Double = -1
    Public Minor As Double = -1
    Public MajorGrid As Boolean = True
    Public MinorGrid As Boolean
    ''' <summary>0 manual, 2 automatic (grows with the data), 3 method-defined.</summary>
    Public AutoScale As Short = 2
    Public AutoMin As Double
    Public AutoMax As Double
    Public AutoMinInc As Double
    Public AutoInc As Double = 0.2
    Public FitFactor As Double = 1.0
    Public FitMinExtent As Double
    Public FitCurve As Integer = -1
    Public LabelFormat As Short

    Public Function Clone() As ChartAxis
        Return DirectCast(MemberwiseClone(), ChartAxis)
    End Function

    ''' <summary>An automatic axis widens by AutoInc of its extent (at least AutoMinInc) past a value outside it.</summary>
    Public Sub Grow(ByVal value As Double)
        If AutoScale <> 2 OrElse Double.IsNaN(value) OrElse (value >= Min AndAlso value <= Max) Then Return
        Dim inc As Double = Math.Max(AutoInc * (Max - Min), AutoMinInc)
        If value > Max Then Max = value + inc Else Min = value - inc
        Clamp()
    End Sub

    Public Sub Clamp()
        If AutoMin < AutoMax Then
            Min = Math.Max(Min, AutoMin)
            Max = Math.Min(Max, AutoMax)
        End If
    End Sub

    ''' <summary>Tick values from Min to Max at the given step (Major or Minor; -1 picks one).</summary>
    Public Function Ticks(ByVal stepValue As Double, ByVal divisions As Integer) As List(Of Double)
        Dim result As New List(Of Double)
        If stepValue <= 0 Then stepValue = NiceStep((Max - Min) / divisions)
        If stepValue <= 0 OrElse (Max - Min) / stepValue > 500 Then Return result
        Dim v As Double = Math.Ceiling(Min / stepValue) * stepValue
        Do While v <= Max + stepValue * 0.000001
            result.Add(If(Math.Abs(v) < stepValue * 0.000001, 0.0, v))
            v += stepValue
        Loop
        Return result
    End Function

    ''' <summary>1, 2 or 5 times a power of ten, at least raw.</summary>
    Public Shared Function NiceStep(ByVal raw As Double) As Double
        If Not raw > 0 OrElse Double.IsInfinity(raw) Then Return 1.0
        Dim power As Double = 10 ^ Math.Floor(Math.Log10(raw))
        Dim f As Double = raw / power
        Return power * If(f <= 1, 1, If(f <= 2, 2, If(f <= 5, 5, 10)))
    End Function
End Class

Friend Class ChartCursor
    ''' <summary>A BChart5.BCurveType: BEZIER_CURVE draws a vertical line, REGRESSION_CURVE a horizontal one.</summary>
    Public Type As Integer
    Public Color As Integer
    Public X As Double
    Public Y As Double
    Public AutoMoveX As Boolean
    Public AutoMoveY As Boolean
End Class
