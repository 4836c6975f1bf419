' Tests the BChart ActiveX control and the flat BChart5 functions that work on its lChart handle:
' curves filled from arrays, expressions and value lists, axis scaling, the zoom stack, simulated
' mouse input with its events, cursors and point labels. ClickableChart exposes the control's
' protected mouse handlers so that clicks and drags can be driven without a window. SetArrays
' copies managed doubles into unmanaged memory for the array call. The BChart5 functions return 0
' on success and negative codes on failure, and the tests pin several of those codes.
Imports System.Runtime.InteropServices
Imports AxBchartLib

Public Class ChartTests

    Private Class ClickableChart
        Inherits AxBchart

        ''' <summary>
        ''' A click is a down followed by an up at the same point, with no move between them.
        ''' </summary>
        Public Sub Click(ByVal p As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
        End Sub

        ''' <summary>
        ''' A single move with the button held takes the pointer from the press point to the release
        ''' point; this is enough for the zoom and cursor-drag tests.
        ''' </summary>
        Public Sub Drag(ByVal fromPoint As Point, ByVal toPoint As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, fromPoint.X, fromPoint.Y, 0))
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, toPoint.X, toPoint.Y, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, toPoint.X, toPoint.Y, 0))
        End Sub

        Public Sub DoubleClick(ByVal p As Point)
            ' Only the double-click handler is raised, with a click count of 2 and no down/up
            ' pair.
            OnMouseDoubleClick(New MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0))
        End Sub

        Public Function PixelOf(ByVal x As Double, ByVal y As Double) As Point
            Dim plot As Rectangle = PlotArea(ClientRectangle)
            ' Converts data values to pixels inside the plot area, using axis 0 for x and axis 2
            ' for y, the same ids the tests scale.
            Return New Point(CInt(ToPixelX(0, x, plot)), CInt(ToPixelY(2, y, plot)))
        End Function
    End Class

    Private Shared Function SetArrays(ByVal lChart As Integer, ByVal curve As Integer, ByVal xs As Double(), ByVal ys As Double()) As Integer
        ' Each Double takes 8 bytes. The buffers are freed right after the call, and the call's
        ' return code is passed back.
        Dim px As IntPtr = Marshal.AllocCoTaskMem(8 * xs.Length), py As IntPtr = Marshal.AllocCoTaskMem(8 * ys.Length)
        Marshal.Copy(xs, 0, px, xs.Length)
        Marshal.Copy(ys, 0, py, ys.Length)
        Dim e As Integer = BChart5.cCrvXYSetArrays(lChart, curve, 2, xs.Length, px, py)
        Marshal.FreeCoTaskMem(px)
        Marshal.FreeCoTaskMem(py)
        Return e
    End Function

    <Fact>
    Public Sub CurveSetWithXYSetArraysComesBackFromGetXY()
        Using chart As New AxBchart()
            Dim curve As Integer = BChart5.cCrvCreate(chart.lChart, "Fc1", -1, 0, 6, 0, 0)
            Assert.True(curve > 0)
            ' Type 2 goes with these 8-byte doubles; the Single curve below passes 1.
            Assert.Equal(0, SetArrays(chart.lChart, curve, {0.0, 1.5, 3.0}, {10.0, 20.0, 15.0}))
            Dim singles As Single() = {7.0F, 8.0F}
            ' 8 bytes hold the two 4-byte singles. The same pointer serves as both x and y, so
            ' that curve's points are (7,7) and (8,8).
            Dim p As IntPtr = Marshal.AllocCoTaskMem(8)
            Marshal.Copy(singles, 0, p, 2)
            Dim other As Integer = BChart5.cCrvCreate(chart.lChart, "Fc2", -1, 0, 6, 0, 0)
            Assert.Equal(0, BChart5.cCrvXYSetArrays(chart.lChart, other, 1, 2, p, p))
            Marshal.FreeCoTaskMem(p)

            Dim x, y As Double
            Assert.Equal(3, BChart5.cCrvGetNoPts(chart.lChart, curve))
            ' Point indexes start at zero: index 1 is the second pair, (1.5, 20).
            Assert.Equal(0, BChart5.cCrvGetXY(chart.lChart, curve, 1, x, y))
            Assert.Equal(1.5, x)
            Assert.Equal(20.0, y)
            Assert.Equal(0, BChart5.cCrvGetXY(chart.lChart, other, 1, x, y))
            Assert.Equal(8.0, y)

            ' A second call replaces the points; errors come back as negative codes.
            Assert.Equal(0, SetArrays(chart.lChart, curve, {5.0}, {6.0}))
            Assert.Equal(1, BChart5.cCrvGetNoPts(chart.lChart, curve))
            ' After the replacement only index 0 exists, so index 1 gives -46. The next lines
            ' expect -33 for an unknown curve id, -10 for a bad chart handle, and -47 for adding
            ' an XY point to a value curve.
            Assert.Equal(-46, BChart5.cCrvGetXY(chart.lChart, curve, 1, x, y))
            Assert.Equal(-33, BChart5.cCrvGetNoPts(chart.lChart, 999))
            Assert.Equal(-10, BChart5.cCrvGetNoPts(-5, curve))
            Dim vCurve As Integer = BChart5.cCrvVCreate(chart.lChart, "V", 0.5, 0, 0, 0)
            Assert.Equal(-47, BChart5.cCrvXYAdd(chart.lChart, vCurve, 1, 1))
        End Using
    End Sub

    <Fact>
    Public Sub AdjustScaleFitsTheAxesToTheirCurves()
        Using chart As New AxBchart()
            Dim left As Integer = BChart5.cCrvCreate(chart.lChart, "Left", -1, 0, 6, 0, 0)
            SetArrays(chart.lChart, left, {2.0, 6.0, 10.0}, {3.0, 27.0, 12.0})
            Dim right As Integer = BChart5.cCrvCreate(chart.lChart, "Overlay", -1, 0, 6, 0, 0)
            ' Maps the overlay curve to axis 3, keeping its 1000–1900 values off axis 2.
            BChart5.cCrvMapToAxis(chart.lChart, right, 0, 3)
            SetArrays(chart.lChart, right, {4.0, 5.0}, {1000.0, 1900.0})
            Dim hidden As Integer = BChart5.cCrvCreate(chart.lChart, "Hidden", -1, 0, 6, 0, 0)
            SetArrays(chart.lChart, hidden, {-50.0}, {1000000.0})
            ' The hidden curve's point (-50, 1e6) is expected to leave axes 0 and 2 untouched.
            BChart5.cCrvShow(chart.lChart, hidden, 0)

            ' Flag 0 fits the data exactly: x runs from 2 to 10. AxisId selects the axis that the
            ' Axis* properties read.
            Assert.Equal(0, BChart5.cAxisAdjustScale(chart.lChart, 0, 0))
            chart.AxisId = 0
            Assert.Equal({2.0F, 10.0F}, {chart.AxisMin, chart.AxisMax})

            ' With NICE, the y data 3–27 is rounded out to 0–30.
            BChart5.cAxisAdjustScale(chart.lChart, 2, CONST_ADJUST_NICE)
            chart.AxisId = 2
            Assert.Equal({0.0F, 30.0F}, {chart.AxisMin, chart.AxisMax})

            BChart5.cAxisAdjustScale(chart.lChart, 3, CONST_ADJUST_UPDATE)
            chart.AxisId = 3
            Assert.Equal({1000.0F, 1900.0F}, {chart.AxisMin, chart.AxisMax})
            Assert.True(chart.AxisVisible)

            ' A single value is widened only when asked to.
            SetArrays(chart.lChart, right, {4.0}, {50.0})
            ' One value, 50, gives no range, so flag 0 keeps the old scale, and only ExtendIfSame
            ' widens it around 50. Axis 9 does not exist and gives -11.
            Dim before As Single() = {chart.AxisMin, chart.AxisMax}
            BChart5.cAxisAdjustScale(chart.lChart, 3, 0)
            Assert.Equal(before, {chart.AxisMin, chart.AxisMax})
            BChart5.cAxisAdjustScale(chart.lChart, 3, BChart5.KBcAxisAdjustScaleFlagExtendIfSame)
            Assert.True(chart.AxisMin < 50 AndAlso chart.AxisMax > 50)
            Assert.Equal(-11, BChart5.cAxisAdjustScale(chart.lChart, 9, 0))
        End Using
    End Sub

    <Fact>
    Public Sub AutomaticAxisGrowsWithNewPointsAndZoomStackRestores()
        Using chart As New AxBchart()
            chart.AxisId = 2
            ' Automatic scaling with a minimum increment of 50 puts the maximum at 120 + 50 = 170
            ' for the first point. With scaling set to 0, the later 500 leaves it at 170.
            chart.AxisAutoScale = 2
            chart.AxisAutoMinInc = 50
            Dim curve As Integer = BChart5.cCrvCreate(chart.lChart, "Run", -1, 0, 6, 0, 0)
            BChart5.cCrvXYAdd(chart.lChart, curve, 1, 120)
            Assert.Equal(170.0F, chart.AxisMax)
            chart.AxisAutoScale = 0
            BChart5.cCrvXYAdd(chart.lChart, curve, 2, 500)
            Assert.Equal(170.0F, chart.AxisMax)

            ' The pushed scale holds 170, so the pop undoes the manual 20. A second pop on the
            ' empty stack gives -41.
            BChart5.cZoomPushScale(chart.lChart)
            chart.AxisMax = 20
            Assert.Equal(1, BChart5.cZoomGetStackSize(chart.lChart))
            Assert.Equal(0, BChart5.cZoomPopScale(chart.lChart))
            Assert.Equal(170.0F, chart.AxisMax)
            Assert.Equal(-41, BChart5.cZoomPopScale(chart.lChart))
        End Using
    End Sub

    <Fact>
    Public Sub UserClicksAndZoomsRaiseTheChartEvents()
        Using chart As New ClickableChart()
            chart.Size = New Size(600, 400)
            ' AutoZoom makes the drag below zoom the axes and push one entry on the zoom stack.
            chart.AutoZoom = True
            Dim curve As Integer = BChart5.cCrvCreate(chart.lChart, "Fc1", -1, 0, 6, 0, 0)
            SetArrays(chart.lChart, curve, {10.0, 90.0}, {50.0, 50.0})
            BChart5.cAxisSetScale(chart.lChart, 2, 0, 100, -1, -1, 0)
            BChart5.cAxisSetScale(chart.lChart, 0, 0, 100, -1, -1, 0)
            Dim activated As Integer = -1, zooms As Integer = 0, objectNumber As Integer = 0
            AddHandler chart.ActivateCrv, Sub(s, e) activated = e.nCrvId
            AddHandler chart.Zoom, Sub(s, e) zooms += 1
            AddHandler chart.MouseDblClk, Sub(s, e) objectNumber = BChart5.cPt2Obj(chart.lChart, e.x, e.y)

            ' (20, 80) is far from the horizontal curve at y = 50, so no curve activates. (50, 51)
            ' is close enough to activate it and set ActiveCrv.
            chart.Click(chart.PixelOf(20, 80))
            Assert.Equal(-1, activated)
            chart.Click(chart.PixelOf(50, 51))
            Assert.Equal(curve, activated)
            Assert.Equal(curve, chart.ActiveCrv)

            ' A spot near the top edge; the test expects cPt2Obj to return object number 101
            ' there.
            chart.DoubleClick(New Point(300, 5))
            Assert.Equal(101, objectNumber)

            ' Dragging from x = 20 to x = 60 zooms the x axis to roughly that range and raises
            ' Zoom once.
            chart.Drag(chart.PixelOf(20, 80), chart.PixelOf(60, 40))
            Assert.Equal(1, zooms)
            chart.AxisId = 0
            Assert.InRange(chart.AxisMin, 19.0F, 21.0F)
            Assert.InRange(chart.AxisMax, 59.0F, 61.0F)
            Assert.Equal(1, BChart5.cZoomGetStackSize(chart.lChart))
        End Using
    End Sub

    <Fact>
    Public Sub ReferenceCursorFollowsTheActiveCurveWhenDragged()
        Using chart As New ClickableChart()
            chart.Size = New Size(600, 400)
            Dim curve As Integer = BChart5.cCrvCreate(chart.lChart, "Fc1", -1, 0, 6, 0, 0)
            SetArrays(chart.lChart, curve, {0.0, 100.0}, {0.0, 200.0})
            BChart5.cAxisSetScale(chart.lChart, 0, 0, 100, -1, -1, 0)
            chart.ActiveCrv = curve
            ' The active curve is the line y = 2x, so dragging the cursor to x = 50 should put it
            ' at about (50, 100).
            Dim cursor As Integer = BChart5.cCursorCreate(chart.lChart, BChart5.BCurveType.BEZIER_CURVE, 0)
            BChart5.cCursorAutoMove(chart.lChart, cursor, -1, -1)
            Dim moves As Integer = 0
            ' Only moves reported as valid are counted.
            AddHandler chart.CursorMove, Sub(s, e) If e.bValid Then moves += 1

            chart.Drag(chart.PixelOf(10, 0), chart.PixelOf(50, 0))
            Dim x, y As Double
            Assert.Equal(0, BChart5.cCursorGetPos(chart.lChart, cursor, x, y))
            Assert.InRange(x, 49.0, 51.0)
            Assert.InRange(y, 98.0, 102.0)
            Assert.True(moves > 0)
            Assert.Equal(0, BChart5.cCursorDelete(chart.lChart, cursor))
            ' After deletion the cursor id gives -28.
            Assert.Equal(-28, BChart5.cCursorGetPos(chart.lChart, cursor, x, y))
        End Using
    End Sub

    <Fact>
    Public Sub ExpressionOdeAndValueCurvesAreCalculated()
        Using chart As New AxBchart()
            Dim x, y As Double
            Dim line As Integer = BChart5.cCrvExprCreate(chart.lChart, "Line", "2*x^2 - 1", 0, 10, 6, 0, 0)
            ' Point 100 is expected at x = 10, so y = 2 * 10^2 - 1 = 199.
            BChart5.cCrvGetXY(chart.lChart, line, 100, x, y)
            Assert.Equal(199.0, y, 6)
            ' dy/dx = k*y with k = 1 and y0 = 1 reaches e at x = 1, the last point, index 100.
            Dim growth As Integer = BChart5.cCrvODECreate(chart.lChart, "Growth", "k*y", "k=1; y0=1", 0, 1, 6, 0, 0)
            BChart5.cCrvGetXY(chart.lChart, growth, 100, x, y)
            Assert.Equal(Math.E, y, 6)
            ' The unbalanced parenthesis is rejected with -51.
            Assert.Equal(-51, BChart5.cCrvExprCreate(chart.lChart, "Bad", "2*(x", 0, 1, 6, 0, 0))

            Dim values As Integer = BChart5.cCrvVCreate(chart.lChart, "Row", 0.5, 6, 0, 0)
            Assert.Equal(0, BChart5.cCrvVParseVals(chart.lChart, values, "1.5;2.5;3", ";"))
            ' The failing parse gives -57 and leaves the count at 3.
            Assert.Equal(-57, BChart5.cCrvVParseVals(chart.lChart, values, "4;x", ";"))
            Assert.Equal(0, BChart5.cCrvGetXY(chart.lChart, values, 2, x, y))
            ' Value points are spaced by 0.5, so index 2 lies at x = 1.0 and holds the third
            ' value, 3.
            Assert.Equal({1.0, 3.0}, {x, y})
            Assert.Equal(3, BChart5.cCrvGetNoPts(chart.lChart, values))
        End Using
    End Sub

    <Fact>
    Public Sub PointLabelsAreAddedOnceAndRemovedOnce()
        Using chart As New AxBchart()
            Dim label As New BchartLib.bcPointItemClass()
            Assert.Equal(0, BChart5.cPointAdd(chart.lChart, label))
            ' Adding the same label twice gives -62; removing it twice gives -38.
            Assert.Equal(-62, BChart5.cPointAdd(chart.lChart, label))
            Assert.Equal(0, BChart5.cPointRemove(chart.lChart, label))
            Assert.Equal(-38, BChart5.cPointRemove(chart.lChart, label))
        End Using
    End Sub

End Class
