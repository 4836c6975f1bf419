' Stands in for AxBchartLib.AxBchart, the Windows Forms wrapper of the sensorgram chart ActiveX
' control, and its event argument classes. A plain control, not an AxHost: it keeps the curves,
' axes, labels, point labels and cursors that the BChart5 functions give it through the lChart
' handle, draws the curves as lines on their axes, and raises the control's events when the user
' clicks a curve, double-clicks, drags the reference cursor or drags a zoom frame.

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports BchartLib

Namespace AxBchartLib

    Public Class AxBchart
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>Object numbers cPt2Obj returns.</summary>
        Friend Const ObjectPlot As Integer = 100
        Friend Const ObjectTitle As Integer = 101
        Friend Const ObjectXAxis As Integer = 102
        Friend Const ObjectLeftAxis As Integer = 103
        Friend Const ObjectRightAxis As Integer = 104

        Private Shared ReadOnly _charts As New Dictionary(Of Integer, AxBchart)
        Private Shared _nextHandle As Integer = 1

        Private ReadOnly _lChart As Integer
        Private _axisId As Short
        Private _labelId As Short
        Private _autoRedraw As Boolean = True
        Private _legendVisible As Boolean = True
        Private _activeCrv As Integer
        Private _dragStart As Point?
        Private _dragNow As Point
        Private _dragCursor As Boolean

        Friend ReadOnly Curves As New SortedDictionary(Of Integer, ChartCurve)
        Friend ReadOnly Axes As New SortedDictionary(Of Integer, ChartAxis)
        Friend ReadOnly Labels As New Dictionary(Of Integer, String)
        Friend ReadOnly PointItems As New List(Of bcPointItem)
        Friend ReadOnly ChartCursors As New SortedDictionary(Of Integer, ChartCursor)
        Friend ReadOnly ZoomStack As New Stack(Of SortedDictionary(Of Integer, ChartAxis))
        Friend NextCurveId As Integer = 1
        Friend NextCursorId As Integer = 1
        Friend ErrMsgMask As Integer

        Public Event ActivateCrv(ByVal sender As Object, ByVal e As _DBchartEvents_ActivateCrvEvent)
        Public Event CursorMove(ByVal sender As Object, ByVal e As _DBchartEvents_CursorMoveEvent)
        Public Event DlgBoxShow(ByVal sender As Object, ByVal e As _DBchartEvents_DlgBoxShowEvent)
        Public Event MouseDblClk(ByVal sender As Object, ByVal e As _DBchartEvents_MouseDblClkEvent)
        Public Event ScaleChange(ByVal sender As Object, ByVal e As EventArgs)
        Public Event Zoom(ByVal sender As Object, ByVal e As _DBchartEvents_ZoomEvent)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            BackColor = Color.White
            For id As Integer = 0 To 3
                Axes(id) = New ChartAxis()
            Next
            SyncLock _charts
                _lChart = _nextHandle
                _nextHandle += 1
                _charts(_lChart) = Me
            End SyncLock
        End Sub

        Friend Shared Function FromHandle(ByVal lChart As Integer) As AxBchart
            Dim chart As AxBchart = Nothing
            SyncLock _charts
                _charts.TryGetValue(lChart, chart)
            End SyncLock
            Return chart
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            SyncLock _charts
                _charts.Remove(_lChart)
            End SyncLock
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit are empty in this stub, so the designer's calls to them do nothing
        ''' here, whereas the AxHost that the real wrapper inherits does its own setup in these
        ''' calls.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#Region " Properties "

        ''' <summary>The handle the BChart5 functions take to reach this chart.</summary>
        Public ReadOnly Property lChart() As Integer
            Get
                Return _lChart
            End Get
        End Property

        ''' <summary>Kept as given; the stand-in starts from its own defaults.</summary>
        Public Property OcxState As AxHost.State
        Public Property AutoZoom As Boolean
        Public Property AllowPopupMenu As Boolean
        Public Property DoAutoActivateCrv As Boolean = True
        Public Property DlgGridlines As Short
        Public Property DlgLabels As Short
        Public Property DlgLegend As Short
        Public Property DlgScale As Short
        Public Property LegendPos As Short

        ''' <summary>While False, changes are kept but not drawn; setting True redraws.</summary>
        Public Property AutoRedraw() As Boolean
            Get
                Return _autoRedraw
            End Get
            Set(ByVal value As Boolean)
                _autoRedraw = value
                Redraw()
            End Set
        End Property

        Public Property LegendVisible() As Boolean
            Get
                Return _legendVisible
            End Get
            Set(ByVal value As Boolean)
                _legendVisible = value
                Redraw()
            End Set
        End Property

        ''' <summary>The curve drawn highlighted; the reference cursor follows it.</summary>
        Public Property ActiveCrv() As Integer
            Get
                Return _activeCrv
            End Get
            Set(ByVal value As Integer)
                _activeCrv = value
                Redraw()
            End Set
        End Property

        ''' <summary>Selects the axis the Axis* properties read and write.</summary>
        Public Property AxisId() As Short
            Get
                Return _axisId
            End Get
            Set(ByVal value As Short)
                If Not Axes.ContainsKey(value) Then Throw New ArgumentOutOfRangeException("AxisId", value, "No such axis.")
                _axisId = value
            End Set
        End Property

        Private ReadOnly Property Axis() As ChartAxis
            Get
                Return Axes(_axisId)
            End Get
        End Property

        Public Property AxisMin() As Single
            Get
                Return CSng(Axis.Min)
            End Get
            Set(ByVal value As Single)
                Axis.Min = value
                Redraw()
            End Set
        End Property

        Public Property AxisMax() As Single
            Get
                Return CSng(Axis.Max)
            End Get
            Set(ByVal value As Single)
                Axis.Max = value
                Redraw()
            End Set
        End Property

        Public Property AxisMajor() As Single
            Get
                Return CSng(Axis.Major)
            End Get
            Set(ByVal value As Single)
                Axis.Major = value
                Redraw()
            End Set
        End Property

        Public Property AxisMinor() As Single
            Get
                Return CSng(Axis.Minor)
            End Get
            Set(ByVal value As Single)
                Axis.Minor = value
                Redraw()
            End Set
        End Property

        Public Property AxisMajorGrid() As Boolean
            Get
                Return Axis.MajorGrid
            End Get
            Set(ByVal value As Boolean)
                Axis.MajorGrid = value
                Redraw()
            End Set
        End Property

        Public Property AxisMinorGrid() As Boolean
            Get
                Return Axis.MinorGrid
            End Get
            Set(ByVal value As Boolean)
                Axis.MinorGrid = value
                Redraw()
            End Set
        End Property

        ''' <summary>0 manual, 2 automatic, 3 method-defined.</summary>
        Public Property AxisAutoScale() As Short
            Get
                Return Axis.AutoScale
            End Get
            Set(ByVal value As Short)
                Axis.AutoScale = value
            End Set
        End Property

        ''' <summary>Bounds an automatic axis does not grow past (when AutoMin &lt; AutoMax).</summary>
        Public Property AxisAutoMin() As Single
            Get
                Return CSng(Axis.AutoMin)
            End Get
            Set(ByVal value As Single)
                Axis.AutoMin = value
            End Set
        End Property

        Public Property AxisAutoMax() As Single
            Get
                Return CSng(Axis.AutoMax)
            End Get
            Set(ByVal value As Single)
                Axis.AutoMax = value
            End Set
        End Property

        ''' <summary>Smallest step an automatic axis grows by.</summary>
        Public Property AxisAutoMinInc() As Single
            Get
                Return CSng(Axis.AutoMinInc)
            End Get
            Set(ByVal value As Single)
                Axis.AutoMinInc = value
            End Set
        End Property

        ''' <summary>Growth of an automatic axis as a fraction of its extent.</summary>
        Public Property AxisAutoInc() As Single
            Get
                Return CSng(Axis.AutoInc)
            End Get
            Set(ByVal value As Single)
                Axis.AutoInc = value
            End Set
        End Property

        ''' <summary>The bottom and left axes always show; the right one when a visible curve uses it.</summary>
        Public ReadOnly Property AxisVisible() As Boolean
            Get
                Return IsAxisVisible(_axisId)
            End Get
        End Property

        ''' <summary>Selects the label LabelText reads and writes: 1 title, 6/7 bottom label/unit,
        ''' 3/0 left label/unit, 4/2 right label/unit.</summary>
        Public Property LabelId() As Short
            Get
                Return _labelId
            End Get
            Set(ByVal value As Short)
                _labelId = value
            End Set
        End Property

        Public Property LabelText() As String
            Get
                Return LabelOf(_labelId)
            End Get
            Set(ByVal value As String)
                Labels(_labelId) = value
                Redraw()
            End Set
        End Property

#End Region

#Region " Model helpers for BChart5 "

        Friend Sub Redraw()
            If _autoRedraw Then Invalidate()
        End Sub

        Friend Function LabelOf(ByVal id As Integer) As String
            Dim text As String = Nothing
            Labels.TryGetValue(id, text)
            Return If(text, "")
        End Function

        Friend Function IsAxisVisible(ByVal id As Integer) As Boolean
            If id = 0 OrElse id = 2 Then Return True
            If id <> 3 Then Return False
            For Each c As ChartCurve In Curves.Values
                If c.Visible AndAlso c.YAxis = 3 Then Return True
            Next
            Return False
        End Function

        Friend Sub AddPoint(ByVal c As ChartCurve, ByVal x As Double, ByVal y As Double)
            c.X.Add(x)
            c.Y.Add(y)
            Axes(c.XAxis).Grow(x)
            Axes(c.YAxis).Grow(y)
        End Sub

        ''' <summary>Range of the visible curves' values on an axis (curveId -1: all curves).</summary>
        Friend Function DataRange(ByVal axisId As Integer, ByVal curveId As Integer, ByRef low As Double, ByRef high As Double) As Boolean
            low = Double.MaxValue
            high = Double.MinValue
            For Each pair As KeyValuePair(Of Integer, ChartCurve) In Curves
                Dim c As ChartCurve = pair.Value
                If Not c.Visible OrElse (curveId > 0 AndAlso pair.Key <> curveId) Then Continue For
                Dim values As List(Of Double) = If(c.XAxis = axisId, c.X, If(c.YAxis = axisId, c.Y, Nothing))
                If values Is Nothing Then Continue For
                For Each v As Double In values
                    If Not Double.IsNaN(v) Then
                        low = Math.Min(low, v)
                        high = Math.Max(high, v)
                    End If
                Next
            Next
            Return low <= high
        End Function

        Friend Function Interpolate(ByVal c As ChartCurve, ByVal x As Double) As Double
            Dim n As Integer = c.X.Count
            For i As Integer = 1 To n - 1
                Dim x0 As Double = c.X(i - 1), x1 As Double = c.X(i)
                If (x0 <= x AndAlso x <= x1) OrElse (x1 <= x AndAlso x <= x0) Then
                    If x1 = x0 Then Return c.Y(i)
                    Return c.Y(i - 1) + (c.Y(i) - c.Y(i - 1)) * (x - x0) / (x1 - x0)
                End If
            Next
            Return If(Math.Abs(x - c.X(0)) <= Math.Abs(x - c.X(n - 1)), c.Y(0), c.Y(n - 1))
        End Function

        Friend Sub PushScale()
            Dim saved As New SortedDictionary(Of Integer, ChartAxis)
            For Each pair As KeyValuePair(Of Integer, ChartAxis) In Axes
                saved(pair.Key) = pair.Value.Clone()
            Next
            ZoomStack.Push(saved)
        End Sub

        Friend Sub PopScale()
            For Each pair As KeyValuePair(Of Integer, ChartAxis) In ZoomStack.Pop()
                If Axes.ContainsKey(pair.Key) Then Axes(pair.Key) = pair.Value
            Next
            Redraw()
        End Sub

        ''' <summary>Draws the chart into an enhanced metafile and hands its handle to the caller.</summary>
        Friend Function CreateMetafileHandle(ByVal hDC As IntPtr, ByVal width As Integer, ByVal height As Integer) As IntPtr
            Dim metafile As Metafile
            If hDC = IntPtr.Zero Then
                Using reference As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(reference)
                    Dim referenceDC As IntPtr = g.GetHdc()
                    metafile = New Metafile(referenceDC, New RectangleF(0, 0, width, height), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual)
                    g.ReleaseHdc(referenceDC)
                End Using
            Else
                metafile = New Metafile(hDC, New RectangleF(0, 0, width, height), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual)
            End If
            Using g As Graphics = Graphics.FromImage(metafile)
                Render(g, New Rectangle(0, 0, width, height))
            End Using
            Dim handle As IntPtr = metafile.GetHenhmetafile()
            ' The handle now belongs to the caller (New Metafile(handle, True) frees it).
            GC.SuppressFinalize(metafile)
            Return handle
        End Function

#End Region

#Region " Layout and coordinates "

        Friend Function PlotArea(ByVal bounds As Rectangle) As Rectangle
            Dim right As Integer = If(IsAxisVisible(3), 70, 20)
            Return Rectangle.FromLTRB(bounds.Left + 70, bounds.Top + 30, Math.Max(bounds.Left + 80, bounds.Right - right), Math.Max(bounds.Top + 40, bounds.Bottom - 45))
        End Function

        Friend Function ToPixelX(ByVal axisId As Integer, ByVal value As Double, ByVal plot As Rectangle) As Single
            Dim a As ChartAxis = Axes(axisId)
            Return Limit(plot.Left + (value - a.Min) / (a.Max - a.Min) * plot.Width)
        End Function

        Friend Function ToPixelY(ByVal axisId As Integer, ByVal value As Double, ByVal plot As Rectangle) As Single
            Dim a As ChartAxis = Axes(axisId)
            Return Limit(plot.Bottom - (value - a.Min) / (a.Max - a.Min) * plot.Height)
        End Function

        Friend Function ToValueX(ByVal axisId As Integer, ByVal pixel As Single, ByVal plot As Rectangle) As Double
            Dim a As ChartAxis = Axes(axisId)
            Return a.Min + (pixel - plot.Left) / plot.Width * (a.Max - a.Min)
        End Function

        Friend Function ToValueY(ByVal axisId As Integer, ByVal pixel As Single, ByVal plot As Rectangle) As Double
            Dim a As ChartAxis = Axes(axisId)
            Return a.Min + (plot.Bottom - pixel) / plot.Height * (a.Max - a.Min)
        End Function

        Private Shared Function Limit(ByVal pixel As Double) As Single
            If Double.IsNaN(pixel) Then Return -100000.0F
            Return CSng(Math.Max(-100000.0, Math.Min(100000.0, pixel)))
        End Function

        ''' <summary>The object under a point of the control: title, an axis, the plot area, or 0.</summary>
        Friend Function PointToObject(ByVal x As Integer, ByVal y As Integer) As Integer
            Dim plot As Rectangle = PlotArea(ClientRectangle)
            If y < plot.Top Then Return ObjectTitle
            If plot.Contains(x, y) Then Return ObjectPlot
            If y > plot.Bottom AndAlso x >= plot.Left AndAlso x <= plot.Right Then Return ObjectXAxis
            If x < plot.Left AndAlso y <= plot.Bottom Then Return ObjectLeftAxis
            If x > plot.Right AndAlso y <= plot.Bottom AndAlso IsAxisVisible(3) Then Return ObjectRightAxis
            Return 0
        End Function

        ''' <summary>The visible, enabled curve within 5 pixels of a point, or 0.</summary>
        Friend Function HitCurve(ByVal p As Point, ByVal plot As Rectangle) As Integer
            Dim best As Integer = 0
            Dim bestDistance As Double = 5.0
            For Each pair As KeyValuePair(Of Integer, ChartCurve) In Curves
                Dim c As ChartCurve = pair.Value
                If Not c.Visible OrElse Not c.Enabled Then Continue For
                Dim previous As PointF
                For i As Integer = 0 To c.X.Count - 1
                    Dim q As New PointF(ToPixelX(c.XAxis, c.X(i), plot), ToPixelY(c.YAxis, c.Y(i), plot))
                    Dim d As Double = If(i = 0 OrElse c.LineStyle = 5, Distance(p, q, q), Distance(p, previous, q))
                    If d <= bestDistance Then
                        bestDistance = d
                        best = pair.Key
                    End If
                    previous = q
                Next
            Next
            Return best
        End Function

        Private Shared Function Distance(ByVal p As Point, ByVal a As PointF, ByVal b As PointF) As Double
            Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
            Dim t As Double = 0
            If dx <> 0 OrElse dy <> 0 Then t = Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / (dx * dx + dy * dy)))
            Return Math.Sqrt((p.X - a.X - t * dx) ^ 2 + (p.Y - a.Y - t * dy) ^ 2)
        End Function

#End Region

#Region " Mouse "

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            _dragStart = e.Location
            _dragNow = e.Location
            _dragCursor = False
            For Each cur As ChartCursor In ChartCursors.Values
                _dragCursor = _dragCursor OrElse cur.AutoMoveX
            Next
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not _dragStart.HasValue Then Return
            _dragNow = e.Location
            If _dragCursor Then
                MoveCursorsTo(e.X)
            ElseIf AutoZoom Then
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Not _dragStart.HasValue OrElse e.Button <> MouseButtons.Left Then Return
            Dim start As Point = _dragStart.Value
            _dragStart = Nothing
            Dim plot As Rectangle = PlotArea(ClientRectangle)
            Dim moved As Boolean = Math.Abs(e.X - start.X) > 4 OrElse Math.Abs(e.Y - start.Y) > 4
            If _dragCursor Then
                MoveCursorsTo(e.X)
            ElseIf moved AndAlso AutoZoom Then
                Dim frame As Rectangle = Rectangle.Intersect(plot, Rectangle.FromLTRB(Math.Min(start.X, e.X), Math.Min(start.Y, e.Y), Math.Max(start.X, e.X), Math.Max(start.Y, e.Y)))
                If frame.Width > 2 AndAlso frame.Height > 2 Then ZoomTo(frame, plot)
                Invalidate()
                Return
            End If
            If Not moved AndAlso DoAutoActivateCrv Then
                Dim hit As Integer = HitCurve(e.Location, plot)
                If hit > 0 Then
                    ActiveCrv = hit
                    RaiseEvent ActivateCrv(Me, New _DBchartEvents_ActivateCrvEvent(hit, 1))
                End If
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            RaiseEvent MouseDblClk(Me, New _DBchartEvents_MouseDblClkEvent(e.X, e.Y))
            ' Double-clicking an axis asks for its scale dialog (1 bottom axis, 2 a Y axis); the
            ' stand-in has no dialogs of its own, so only the handlers of DlgBoxShow act on it.
            Select Case PointToObject(e.X, e.Y)
                Case ObjectXAxis
                    RaiseEvent DlgBoxShow(Me, New _DBchartEvents_DlgBoxShowEvent(1))
                Case ObjectLeftAxis, ObjectRightAxis
                    RaiseEvent DlgBoxShow(Me, New _DBchartEvents_DlgBoxShowEvent(2))
            End Select
        End Sub

        ''' <summary>Cursors that move automatically go to the pixel column, onto the active curve.</summary>
        Private Sub MoveCursorsTo(ByVal pixelX As Integer)
            Dim plot As Rectangle = PlotArea(ClientRectangle)
            Dim x As Double = ToValueX(0, Math.Max(plot.Left, Math.Min(plot.Right, pixelX)), plot)
            Dim active As ChartCurve = Nothing
            Curves.TryGetValue(_activeCrv, active)
            For Each cur As ChartCursor In ChartCursors.Values
                If Not cur.AutoMoveX Then Continue For
                cur.X = x
                If cur.AutoMoveY AndAlso active IsNot Nothing AndAlso active.X.Count > 0 Then cur.Y = Interpolate(active, x)
                RaiseEvent CursorMove(Me, New _DBchartEvents_CursorMoveEvent(True))
            Next
            Invalidate()
        End Sub

        ''' <summary>Keeps the current scales on the zoom stack and shows the frame's range.</summary>
        Private Sub ZoomTo(ByVal frame As Rectangle, ByVal plot As Rectangle)
            PushScale()
            Dim x0 As Double = ToValueX(0, frame.Left, plot), x1 As Double = ToValueX(0, frame.Right, plot)
            Dim y0(3) As Double, y1(3) As Double
            For Each id As Integer In New Integer() {2, 3}
                y0(id) = ToValueY(id, frame.Bottom, plot)
                y1(id) = ToValueY(id, frame.Top, plot)
            Next
            Axes(0).Min = x0
            Axes(0).Max = x1
            For Each id As Integer In New Integer() {2, 3}
                Axes(id).Min = y0(id)
                Axes(id).Max = y1(id)
            Next
            RaiseEvent ScaleChange(Me, EventArgs.Empty)
            RaiseEvent Zoom(Me, New _DBchartEvents_ZoomEvent())
        End Sub

#End Region

#Region " Drawing "

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Render(e.Graphics, ClientRectangle)
            If _dragStart.HasValue AndAlso Not _dragCursor AndAlso AutoZoom Then
                Using pen As New Pen(Color.Gray)
                    pen.DashStyle = DashStyle.Dash
                    Dim s As Point = _dragStart.Value
                    e.Graphics.DrawRectangle(pen, Math.Min(s.X, _dragNow.X), Math.Min(s.Y, _dragNow.Y), Math.Abs(s.X - _dragNow.X), Math.Abs(s.Y - _dragNow.Y))
                End Using
            End If
        End Sub

        Friend Sub Render(ByVal g As Graphics, ByVal bounds As Rectangle)
            g.FillRectangle(Brushes.White, bounds)
            Dim plot As Rectangle = PlotArea(bounds)
            Using font As New Font(FontFamily.GenericSansSerif, 8.0F), titleFont As New Font(FontFamily.GenericSansSerif, 10.0F, FontStyle.Bold)
                Dim centre As New StringFormat With {.Alignment = StringAlignment.Center}
                g.DrawString(LabelOf(1), titleFont, Brushes.Black, New RectangleF(bounds.Left, bounds.Top + 6, bounds.Width, 20), centre)
                DrawAxis(g, 0, plot, font)
                DrawAxis(g, 2, plot, font)
                If IsAxisVisible(3) Then DrawAxis(g, 3, plot, font)
                g.DrawString(AxisTitle(6, 7), font, Brushes.Black, New RectangleF(plot.Left, plot.Bottom + 22, plot.Width, 16), centre)
                DrawVertical(g, AxisTitle(3, 0), font, bounds.Left + 4, plot)
                If IsAxisVisible(3) Then DrawVertical(g, AxisTitle(4, 2), font, bounds.Right - 18, plot)

                Dim state As GraphicsState = g.Save()
                g.SetClip(plot)
                For Each pair As KeyValuePair(Of Integer, ChartCurve) In Curves
                    If pair.Value.Visible Then DrawCurve(g, pair.Key, pair.Value, plot)
                Next
                DrawPointItems(g, plot, font)
                DrawCursors(g, plot)
                g.Restore(state)
                g.DrawRectangle(Pens.Black, plot)
                If _legendVisible Then DrawLegend(g, plot, font)
            End Using
        End Sub

        Private Function AxisTitle(ByVal labelId As Integer, ByVal unitId As Integer) As String
            Dim unit As String = LabelOf(unitId)
            Return LabelOf(labelId) & If(unit.Length > 0, " (" & unit & ")", "")
        End Function

        Private Shared Sub DrawVertical(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal x As Integer, ByVal plot As Rectangle)
            Dim state As GraphicsState = g.Save()
            g.TranslateTransform(x, plot.Top + plot.Height / 2.0F)
            g.RotateTransform(-90)
            g.DrawString(text, font, Brushes.Black, New RectangleF(-plot.Height / 2.0F, 0, plot.Height, 16), New StringFormat With {.Alignment = StringAlignment.Center})
            g.Restore(state)
        End Sub

        Private Sub DrawAxis(ByVal g As Graphics, ByVal id As Integer, ByVal plot As Rectangle, ByVal font As Font)
            Dim a As ChartAxis = Axes(id)
            If Not a.Max > a.Min Then Return
            If a.MinorGrid AndAlso id <> 3 Then
                For Each v As Double In a.Ticks(a.Minor, 40)
                    GridLine(g, Pens.WhiteSmoke, id, v, plot)
                Next
            End If
            For Each v As Double In a.Ticks(a.Major, 8)
                If a.MajorGrid AndAlso id <> 3 Then GridLine(g, Pens.Gainsboro, id, v, plot)
                Dim text As String = v.ToString("G6")
                Dim size As SizeF = g.MeasureString(text, font)
                If id = 0 Then
                    Dim px As Single = ToPixelX(id, v, plot)
                    g.DrawLine(Pens.Black, px, plot.Bottom, px, plot.Bottom + 4)
                    g.DrawString(text, font, Brushes.Black, px - size.Width / 2, plot.Bottom + 5)
                Else
                    Dim py As Single = ToPixelY(id, v, plot)
                    Dim edge As Integer = If(id = 2, plot.Left, plot.Right)
                    Dim direction As Integer = If(id = 2, -1, 1)
                    g.DrawLine(Pens.Black, edge, py, edge + 4 * direction, py)
                    g.DrawString(text, font, Brushes.Black, If(id = 2, edge - 6 - size.Width, edge + 6), py - size.Height / 2)
                End If
            Next
        End Sub

        Private Sub GridLine(ByVal g As Graphics, ByVal pen As Pen, ByVal id As Integer, ByVal v As Double, ByVal plot As Rectangle)
            If id = 0 Then
                Dim px As Single = ToPixelX(id, v, plot)
                g.DrawLine(pen, px, plot.Top, px, plot.Bottom)
            Else
                Dim py As Single = ToPixelY(id, v, plot)
                g.DrawLine(pen, plot.Left, py, plot.Right, py)
            End If
        End Sub

        Private Sub DrawCurve(ByVal g As Graphics, ByVal id As Integer, ByVal c As ChartCurve, ByVal plot As Rectangle)
            Dim n As Integer = c.X.Count
            If n = 0 OrElse Not Axes.ContainsKey(c.XAxis) OrElse Not Axes.ContainsKey(c.YAxis) Then Return
            Dim points(n - 1) As PointF
            For i As Integer = 0 To n - 1
                points(i) = New PointF(ToPixelX(c.XAxis, c.X(i), plot), ToPixelY(c.YAxis, c.Y(i), plot))
            Next
            Dim lineColor As Color = If(c.Enabled, ColorTranslator.FromWin32(c.Color), Color.Gray)
            If c.LineStyle <> 5 AndAlso n > 1 Then
                Using pen As New Pen(lineColor, Math.Max(1, c.LineWidth) + If(id = _activeCrv, 1, 0))
                    pen.DashStyle = If(c.LineStyle >= 1 AndAlso c.LineStyle <= 4, CType(c.LineStyle, DashStyle), DashStyle.Solid)
                    g.DrawLines(pen, points)
                End Using
            End If
            If (c.MarkerStyle And &HFF) <> 0 Then
                Dim markerColor As Color = If(c.Enabled, ColorTranslator.FromWin32(c.MarkerColor), Color.Gray)
                For Each p As PointF In points
                    DrawMarker(g, c.MarkerStyle And &HFF, Math.Max(3, c.MarkerSize \ 4), markerColor, p)
                Next
            End If
        End Sub

        ''' <summary>Shapes 1 cross, 2 x, 3/4 square, 5/6 diamond, 7/8 triangle up, 9/10 triangle down (even: filled).</summary>
        Private Shared Sub DrawMarker(ByVal g As Graphics, ByVal shape As Integer, ByVal half As Integer, ByVal color As Color, ByVal p As PointF)
            Using pen As New Pen(color), brush As New SolidBrush(color)
                Dim x As Single = p.X, y As Single = p.Y
                Dim outline As PointF()
                Select Case shape
                    Case 1
                        g.DrawLine(pen, x - half, y, x + half, y)
                        g.DrawLine(pen, x, y - half, x, y + half)
                        Return
                    Case 2
                        g.DrawLine(pen, x - half, y - half, x + half, y + half)
                        g.DrawLine(pen, x - half, y + half, x + half, y - half)
                        Return
                    Case 3, 4
                        outline = {New PointF(x - half, y - half), New PointF(x + half, y - half), New PointF(x + half, y + half), New PointF(x - half, y + half)}
                    Case 5, 6
                        outline = {New PointF(x, y - half), New PointF(x + half, y), New PointF(x, y + half), New PointF(x - half, y)}
                    Case 7, 8
                        outline = {New PointF(x, y - half), New PointF(x + half, y + half), New PointF(x - half, y + half)}
                    Case 9, 10
                        outline = {New PointF(x, y + half), New PointF(x + half, y - half), New PointF(x - half, y - half)}
                    Case Else
                        Return
                End Select
                If shape Mod 2 = 0 Then g.FillPolygon(brush, outline) Else g.DrawPolygon(pen, outline)
            End Using
        End Sub

        Private Sub DrawPointItems(ByVal g As Graphics, ByVal plot As Rectangle, ByVal font As Font)
            For Each item As bcPointItem In PointItems
                Dim style As bcPointStyle = If(item.Data Is Nothing, Nothing, item.Data.Style)
                If Not item.LabelVisible OrElse (style IsNot Nothing AndAlso Not style.Visible) OrElse Not Axes.ContainsKey(item.YAxisId) Then Continue For
                Dim p As New PointF(ToPixelX(0, item.x, plot), ToPixelY(item.YAxisId, item.y, plot))
                If style IsNot Nothing AndAlso style.MarkerStyle <> 0 Then DrawMarker(g, style.MarkerStyle, 3, Color.Black, p)
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(p.X, p.Y - 4)
                If item.LabelOrientation = piLabelOrientation.TEXT_VERTICAL_CENTER Then g.RotateTransform(-90)
                g.DrawString(item.Data.Label, font, Brushes.Black, 0, -font.Height / 2.0F)
                g.Restore(state)
            Next
        End Sub

        Private Sub DrawCursors(ByVal g As Graphics, ByVal plot As Rectangle)
            Dim active As ChartCurve = Nothing
            Curves.TryGetValue(_activeCrv, active)
            Dim yAxis As Integer = If(active Is Nothing, 2, active.YAxis)
            For Each cur As ChartCursor In ChartCursors.Values
                Dim px As Single = ToPixelX(0, cur.X, plot), py As Single = ToPixelY(yAxis, cur.Y, plot)
                Using pen As New Pen(ColorTranslator.FromWin32(cur.Color))
                    If cur.Type = BChart5.BCurveType.REGRESSION_CURVE Then
                        g.DrawLine(pen, plot.Left, py, plot.Right, py)
                    Else
                        g.DrawLine(pen, px, plot.Top, px, plot.Bottom)
                    End If
                    g.DrawEllipse(pen, px - 4, py - 4, 8, 8)
                End Using
            Next
        End Sub

        ''' <summary>Lists the named curves that draw a line, in the plot's top right corner.</summary>
        Private Sub DrawLegend(ByVal g As Graphics, ByVal plot As Rectangle, ByVal font As Font)
            Dim entries As New List(Of ChartCurve)
            Dim width As Single = 0
            For Each c As ChartCurve In Curves.Values
                If c.Visible AndAlso c.InLegend AndAlso c.LineStyle <> 5 AndAlso Not String.IsNullOrEmpty(c.Name) Then
                    entries.Add(c)
                    width = Math.Max(width, g.MeasureString(c.Name, font).Width)
                End If
            Next
            If entries.Count = 0 Then Return
            Dim box As New RectangleF(plot.Right - width - 36, plot.Top + 4, width + 32, entries.Count * font.Height + 6)
            g.FillRectangle(Brushes.White, box)
            g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height)
            For i As Integer = 0 To entries.Count - 1
                Dim y As Single = box.Top + 3 + i * font.Height
                Using pen As New Pen(ColorTranslator.FromWin32(entries(i).Color), 2)
                    g.DrawLine(pen, box.Left + 4, y + font.Height / 2.0F, box.Left + 24, y + font.Height / 2.0F)
                End Using
                g.DrawString(entries(i).Name, font, Brushes.Black, box.Left + 28, y)
            Next
        End Sub

#End Region

    End Class

    Public Class _DBchartEvents_ActivateCrvEvent
        ''' <summary>The curve hit: &gt;0 its id.</summary>
        Public nCrvId As Integer
        ''' <summary>1: activated by the user's click.</summary>
        Public activateMode As Integer

        Public Sub New(ByVal nCrvId As Integer, ByVal activateMode As Integer)
            Me.nCrvId = nCrvId
            Me.activateMode = activateMode
        End Sub
    End Class

    Public Class _DBchartEvents_CursorMoveEvent
        Public bValid As Boolean

        Public Sub New(ByVal bValid As Boolean)
            Me.bValid = bValid
        End Sub
    End Class

    Public Class _DBchartEvents_DlgBoxShowEvent
        Public nDlgBox As Integer
        ''' <summary>Set by a handler to keep the chart's own dialog from showing.</summary>
        Public bCancel As Boolean

        Public Sub New(ByVal nDlgBox As Integer)
            Me.nDlgBox = nDlgBox
        End Sub
    End Class

    Public Class _DBchartEvents_MouseDblClkEvent
        Public x As Integer
        Public y As Integer

        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            Me.x = x
            Me.y = y
        End Sub
    End Class

    Public Class _DBchartEvents_ZoomEvent
    End Class

End Namespace
