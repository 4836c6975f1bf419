' Manages one sensorgram's reference line, a navy chart cursor, and an optional baseline cursor,
' and turns the cursor position into a status text for the shared ReferenceLineForm. Setting
' Visible creates the cursor and shows the form. After that, every valid chart CursorMove event
' runs ShowReferenceLineStatus, which sends the formatted text to ReferenceLineForm.ShowStatus. A
' cursor id above zero means that cursor exists, and zero means it does not. The baseline can only
' exist while the reference line exists, and hiding the reference line deletes the baseline too.
Imports Solrato.S200.SharedModules

Public Class ReferenceLine
  Private _sensorgramBChart As AxBchartLib.AxBchart
  Private _sensorgramForm As SensorgramForm
  Private _activeCurve As SensorgramCurve
  Private _isActive As Boolean
  Private _referenceLineCursorId As Integer
  Private _baselineCursorId As Integer
  Private _baselineXPosition As Double
  ''' <summary>
  ''' Copied from the active curve when ActiveCurve is set, and empty until then.
  ''' </summary>
  Private _xUnit As String = ""
  Private _yUnit As String = ""
  ''' <summary>
  ''' Kept relative to the chart's client area, so the form is placed against the chart after the
  ''' chart moves; reset to (0,0) when the line is hidden.
  ''' </summary>
  Private _relativeUpperLeftPosition As Point = New Point(0, 0)

  Public Property Visible() As Boolean
    Get
      Return (_referenceLineCursorId > 0)
    End Get
    Set(ByVal value As Boolean)
      If value Then
        If _referenceLineCursorId <= 0 Then
          _referenceLineCursorId = BChart5.cCursorCreate(_sensorgramBChart.lChart, BChart5.BCurveType.BEZIER_CURVE, System.Drawing.ColorTranslator.ToWin32(Color.Navy))
          BChart5.cCursorAutoMove(_sensorgramBChart.lChart, _referenceLineCursorId, -1, -1)
        End If
        ' The size is restored before showing because MyShowStatus only ever enlarges the form.
        ReferenceLineForm.RestoreOriginalSize()
        ReferenceLineForm.Show(Me)
        ShowReferenceLineStatus()
      Else
        ReferenceLineForm.Hide(Me)
        If _referenceLineCursorId > 0 Then
          BChart5.cCursorDelete(_sensorgramBChart.lChart, _referenceLineCursorId)
          _referenceLineCursorId = 0
          ' The baseline depends on the reference line, so it is removed along with it.
          Me.BaselineVisible = False
        End If
        _relativeUpperLeftPosition = New Point(0, 0)
      End If
    End Set
  End Property

  Public Property BaselineVisible() As Boolean
    Get
      Return (_baselineCursorId > 0)
    End Get
    Set(ByVal value As Boolean)
      If value Then
        Dim x As Double
        Dim y As Double
        If _referenceLineCursorId <= 0 Then
          ' baseline can only be displayed if reference line is displayed
          Beep()
        ElseIf BChart5.cCursorGetPos(_sensorgramBChart.lChart, _referenceLineCursorId, x, y) <> 0 Then
          Beep()
        ElseIf _baselineCursorId <= 0 Then
          _baselineCursorId = BChart5.cCursorCreate(_sensorgramBChart.lChart, _
                BChart5.BCurveType.REGRESSION_CURVE, _
                System.Drawing.ColorTranslator.ToWin32(Color.DarkOliveGreen))
          ' The baseline x is fixed at the reference line's x when the baseline is turned on;
          ' later reference line moves do not change it.
          _baselineXPosition = x
          UpdateBaselinePosition()
          ShowReferenceLineStatus()
        End If
      Else
        If _baselineCursorId > 0 Then
          BChart5.cCursorDelete(_sensorgramBChart.lChart, _baselineCursorId)
          _baselineCursorId = 0
        End If
        ShowReferenceLineStatus()
      End If
    End Set
  End Property

  Public Property Active() As Boolean
    Get
      ' All three conditions must hold, so a line whose sensorgram form is closed is never active.
      Return Visible AndAlso _isActive AndAlso Not (_sensorgramForm.IsClosed)
    End Get
    Set(ByVal value As Boolean)
      _isActive = value
      If value Then
        ReferenceLineForm.Show(Me)
      Else
        ReferenceLineForm.Hide(Me)
      End If
    End Set
  End Property

  Public Property ActiveCurve() As SensorgramCurve
    Get
      Return _activeCurve
    End Get
    Set(ByVal value As SensorgramCurve)
      Try
        _activeCurve = value
        If Not (value Is Nothing) Then
          _xUnit = _activeCurve.Curve.BDataCurve.XUnit
          _yUnit = _activeCurve.Curve.BDataCurve.YUnit
          Me.ShowReferenceLineStatus()
          UpdateBaselinePosition()
        Else
          ' Clearing the curve parks the reference cursor at (0,0) and blanks the status.
          BChart5.cCursorMove(_sensorgramBChart.lChart, _referenceLineCursorId, 0.0, 0.0)
          ReferenceLineForm.ShowStatus(Me, "")
        End If
      Catch ex As Exception
        ExceptionDialogBox.ShowDialog(ex)
      End Try
    End Set
  End Property

  Public Property UpperLeftWindowPosition() As Point
    Get
      Return _sensorgramBChart.PointToScreen(_relativeUpperLeftPosition)
    End Get
    Set(ByVal value As Point)
      _relativeUpperLeftPosition = _sensorgramBChart.PointToClient(value)
    End Set
  End Property

  ''' <summary>
  ''' Returns 0 both when there is no cursor and when its position can't be read, so 0 cannot be
  ''' told apart from a real x of 0.
  ''' </summary>
  Friend ReadOnly Property CurrentX() As Double
    Get
      Dim curX As Double
      Dim lpixX As Double
      Dim lpixY As Double
      If _referenceLineCursorId > 0 AndAlso _
          BChart5.cCursorGetPos(_sensorgramBChart.lChart, _referenceLineCursorId, lpixX, lpixY) = 0 Then
        curX = lpixX
      Else
        curX = 0
      End If
      Return curX
    End Get
  End Property

  Public Sub New(ByVal sensorgram As SensorgramForm, ByVal sensorgramBChart As AxBchartLib.AxBchart)
    _sensorgramForm = sensorgram
    _sensorgramBChart = sensorgramBChart
    ' Registered once per instance, so the status follows every valid cursor move on this chart.
    AddHandler _sensorgramBChart.CursorMove, AddressOf Me._sensorgramBChart_CursorMove
  End Sub

  ''' <summary>
  ''' Places the cursor on the active curve at newX. If the curve's own point x differs from newX by
  ''' more than 0.0001 (for example 10.05 against 10.0), y is interpolated; otherwise the point's y
  ''' is used.
  ''' </summary>
  Public Sub MoveToX(ByVal newX As Double)
    Dim snappedX As Double
    Dim newY As Double
    Try
      If _referenceLineCursorId > 0 Then
        _activeCurve.Curve.BDataCurve.GetPointFromX(newX, snappedX, newY)
        If System.Math.Abs(newX - snappedX) > 0.0001 Then
          _activeCurve.Curve.BDataCurve.InterpolateY(newX, newY)
        End If
        BChart5.cCursorMove(_sensorgramBChart.lChart, _referenceLineCursorId, newX, newY)
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(ex)
    End Try
  End Sub

  '----------------------------------------------------------------------------------
  ' UpdateUserInterface
  '
  ' Description: 
  '    Update the sensorgram user interface.
  '
  '----------------------------------------------------------------------------------
  Public Sub UpdateUserInterface()
    _sensorgramForm.UpdateUserInterface()
  End Sub

  ''' <summary>
  ''' Snaps the stored baseline x onto the current active curve; errors are only logged, not shown
  ''' to the user.
  ''' </summary>
  Private Sub UpdateBaselinePosition()
    Dim curX As Double
    Dim curY As Double
    Try
      If _baselineCursorId > 0 Then
        ' baseline is enabled
        _activeCurve.Curve.BDataCurve.GetPointFromX(_baselineXPosition, curX, curY)
        BChart5.cCursorMove(_sensorgramBChart.lChart, _baselineCursorId, curX, curY)
      End If
    Catch ex As Exception
      ExceptionDialogBox.LogException(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Builds "x (xUnit)  y (yUnit)  ", with y taken relative to the baseline's y when a baseline
  ''' exists and brackets around y when x falls between data points. Example: x 123.456, y 45.67,
  ''' baseline y 5.0, interpolated, units s and u gives "123.5 (s)  [40.7] (u)  ".
  ''' </summary>
  Private Sub ShowReferenceLineStatus()
    Dim isInterpolated As Boolean = False
    Dim snappedX As Double
    Dim snappedY As Double
    Dim curX As Double
    Dim curY As Double
    Dim message As New Text.StringBuilder(32)
    Dim baselineX As Double
    Dim baselineY As Double

    Try
      If _referenceLineCursorId > 0 Then
        ' The baseline is subtracted only when both cursor positions are read successfully;
        ' otherwise the raw y is shown.
        If BChart5.cCursorGetPos(_sensorgramBChart.lChart, _referenceLineCursorId, curX, curY) = 0 _
            AndAlso _baselineCursorId > 0 AndAlso _
            BChart5.cCursorGetPos(_sensorgramBChart.lChart, _baselineCursorId, baselineX, baselineY) = 0 Then
          curY -= baselineY
        End If
        Try
          ' check if y lies between data points (interpolated)
          _activeCurve.Curve.BDataCurve.GetPointFromX(curX, snappedX, snappedY)
          If System.Math.Abs(curX - snappedX) > 0.0001 Then
            isInterpolated = True
          End If
        Catch
          ' If the curve lookup throws, for example with no active curve, the status is blanked
          ' instead of showing a partial message.
          ReferenceLineForm.ShowStatus(Me, "")
          Exit Sub
        End Try
        message.Append(curX.ToString("###0.0"))
        message.Append(" (")
        message.Append(_xUnit)
        message.Append(")  ")
        If isInterpolated Then
          message.Append("[")
        End If
        message.Append(curY.ToString("####0.0"))
        If isInterpolated Then
          message.Append("]")
        End If
        message.Append(" (")
        message.Append(_yUnit)
        message.Append(")  ")
        ReferenceLineForm.ShowStatus(Me, message.ToString())
      Else
        ReferenceLineForm.ShowStatus(Me, "")
      End If
    Catch ex As Exception
      ExceptionDialogBox.LogException(ex)
    End Try
  End Sub

  Private Sub _sensorgramBChart_CursorMove(ByVal sender As Object, ByVal e As AxBchartLib._DBchartEvents_CursorMoveEvent)
    Try
      ' Events with bValid false are ignored and leave the last status in place.
      If e.bValid Then
        ShowReferenceLineStatus()
      End If
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(ex)
    End Try
  End Sub

End Class
