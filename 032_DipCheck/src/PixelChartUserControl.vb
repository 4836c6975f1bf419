Public Class PixelChartUserControl

#Region "Constants"

    Private _numericalControls() As NumericalIntervalControl

#End Region 'Constants

#Region "Construction"

    Public Sub New()
        InitializeComponent()
        ' Element i must be the control next to label i+1, because Init and Save map
        ' PixelSelections by position.
        _numericalControls = New NumericalIntervalControl() {Me.NumericalIntervalControl1, Me.NumericalIntervalControl2, Me.NumericalIntervalControl3, _
            Me.NumericalIntervalControl4, Me.NumericalIntervalControl5, Me.NumericalIntervalControl6}
    End Sub

#End Region 'Construction

#Region "Methods"

    <CLSCompliant(False)> _
    Public Sub Init(ByVal dipSettings As DipSettings)
        Try
            _singlePixelRadioButton.Checked = dipSettings.SinglePixelSelection
            _multiplePixelsRadioButton.Checked = Not dipSettings.SinglePixelSelection

            'Init the numericals with the pixel selection from the last chart config
            Dim i As Integer = 0
            For Each pixelSel As CurveSelection In dipSettings.PixelSelections
                ' Saved selections beyond the sixth are ignored.
                If (i >= _numericalControls.Length) Then
                    Exit For
                End If
                Me._numericalControls(i).Init(pixelSel.Averaged, pixelSel.Lower, pixelSel.Upper, 1, dipSettings.Pixels)
                i = i + 1
            Next
            'Init the rest of numericals (those that were not set by the dip settings)
            While i < _numericalControls.Length
                ' Controls with no saved selection get only the allowed range, 1 to
                ' dipSettings.Pixels.
                Me._numericalControls(i).Init(1, dipSettings.Pixels)
                i = i + 1
            End While

        Catch ex As Exception
            ' The error is shown here and not rethrown, so the caller cannot tell that Init
            ' failed.
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub Save(ByVal dipSettings As DipSettings)
        Try
            dipSettings.SinglePixelSelection = _singlePixelRadioButton.Checked
            ' The list is rebuilt from scratch, and only entries that pass Verify are kept, so
            ' blank rows drop out and later entries move up. The entries are saved even in single
            ' pixel mode.
            dipSettings.PixelSelections.Clear()

            Dim n As NumericalIntervalControl
            Dim curveSel As CurveSelection
            For Each n In Me._numericalControls
                If n.Verify Then
                    curveSel = New CurveSelection
                    curveSel.Averaged = n.IsInterval
                    curveSel.Lower = n.Lower
                    curveSel.Upper = n.Upper
                    dipSettings.PixelSelections.Add(curveSel)
                End If
            Next
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Verifies the selection of pixels, i.e. it assures that each filled-in
    ''' selection is allowed.
    ''' </summary>
    ''' <returns>True if ok, false if the settings are not allowed</returns>
    ''' <remarks>The pixel values may also have to be verified with VerifyIntervals() to assure that no intervals are used.</remarks>
    Public Function Verify() As Boolean
        Dim innerCorrect As Boolean = True
        If Me._multiplePixelsRadioButton.Checked Then
            Dim n As NumericalIntervalControl
            For Each n In Me._numericalControls
                ' And and Or do not short-circuit, so Verify runs on every control. Blank rows
                ' count as valid.
                innerCorrect = innerCorrect And (n.IsEmpty Or n.Verify)
            Next
        End If
        Return innerCorrect
    End Function

    ''' <summary>
    ''' Verifies that the selection of pixels holds single pixels only, i.e. that
    ''' no filled-in selection is an interval.
    ''' </summary>
    ''' <returns>True if ok, false if an interval is used</returns>
    ''' <remarks>The pixel values also have to be verified with PixelChartUserControl.Verify() to assure the range of the values.</remarks>
    Public Function VerifyIntervals() As Boolean
        Dim innerCorrect As Boolean = True
        If Me._multiplePixelsRadioButton.Checked Then
            Dim n As NumericalIntervalControl
            For Each n In Me._numericalControls
                innerCorrect = innerCorrect And (n.IsEmpty Or Not n.IsInterval)
            Next
        End If
        Return innerCorrect
    End Function

#End Region 'Methods

#Region "Event handlers"

    Private Sub _singlePixelRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _singlePixelRadioButton.CheckedChanged
        ' Both radio buttons share one group box, so checking either one raises this event.
        Me._multiplePixelsGroupBox.Enabled = Not Me._singlePixelRadioButton.Checked
    End Sub


#End Region 'Event handlers

End Class
