' Moves row selections between DipSettings and six interval controls on the form. Init fills the
' controls from the settings, and Save writes the valid ones back. Verify and VerifyIntervals
' check the controls and only apply their checks in multiple-row mode. Errors raised in Init and
' Save are shown in a dialog instead of being passed to the caller.
Imports Solrato.ExceptionManagement

Partial Public Class RowChartUserControl
    ''' <summary>
    ''' The order is fixed: index i matches the i-th entry of CurrentRowSelections in Init, and
    ''' entries are added in this same order in Save.
    ''' </summary>
    Private _numericalControls As NumericalIntervalControl()

    Public Sub New()
        InitializeComponent()

        ' The array is built after InitializeComponent because the designer creates the controls
        ' there, and before that they are Nothing.
        _numericalControls = New NumericalIntervalControl() { _
            NumericalIntervalControl1, _
            NumericalIntervalControl2, _
            NumericalIntervalControl3, _
            NumericalIntervalControl4, _
            NumericalIntervalControl5, _
            NumericalIntervalControl6 _
        }
    End Sub

    <CLSCompliant(False)> _
    Public Sub Init(ByVal dipSettings As DipSettings)
        Try
            _singleRowRadioButton.Checked = dipSettings.SingleRowSelection
            _multipleRowsRadioButton.Checked = Not dipSettings.SingleRowSelection

            'init the x to y groups
            Dim count As Integer = 0

            'First try to use Column selections made by the user 
            'These might be invalid if the user made a selection in a method with a different nr of lines
            Dim curve As CurveSelection
            For Each curve In dipSettings.CurrentRowSelections
                ' Selections beyond the sixth are ignored.
                If count >= _numericalControls.Length Then
                    'break when we reach the last control
                    Exit For
                End If

                _numericalControls(count).Init(curve.Averaged, curve.Lower, curve.Upper, dipSettings.LogicalRowMin, dipSettings.LogicalRowMax)
                count = count + 1
            Next

            ' Controls with no stored selection get only the logical row range; with three stored
            ' selections, controls 4 to 6 are set up this way.
            While count < _numericalControls.Length
                _numericalControls(count).Init(dipSettings.LogicalRowMin, dipSettings.LogicalRowMax)
                count = count + 1
            End While

        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub Save(ByVal dipSettings As DipSettings)
        Try
            'init the x to y groups
            dipSettings.SingleRowSelection = _singleRowRadioButton.Checked
            ' The list is cleared first so that it is replaced, not appended to. Controls that
            ' fail Verify are left out, so the saved list can hold fewer than six entries.
            dipSettings.CurrentRowSelections.Clear()

            For Each control As NumericalIntervalControl In _numericalControls
                If control.Verify Then
                    Dim curve As New CurveSelection
                    curve.Averaged = control.IsInterval
                    curve.Lower = control.Lower
                    curve.Upper = control.Upper

                    dipSettings.CurrentRowSelections.Add(curve)
                End If
            Next
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub


    Public Function Verify() As Boolean
        Dim result As Boolean = True

        If _multipleRowsRadioButton.Checked Then
            Dim control As NumericalIntervalControl
            For Each control In _numericalControls
                ' An empty control counts as valid. In single-row mode nothing is checked and the
                ' result stays True.
                result = result And (control.IsEmpty Or control.Verify)
            Next
        End If
        Return result
    End Function


    Public Function VerifyIntervals(ByVal verifier As IVerifyNumber) As Boolean
        Dim result As Boolean = True
        If _multipleRowsRadioButton.Checked Then
            Dim control As NumericalIntervalControl
            For Each control In _numericalControls
                If control.IsInterval And Not control.IsEmpty Then
                    Dim row As Integer
                    ' Every row from Lower to Upper inclusive must be selected by the verifier;
                    ' for example, Lower 3 and Upper 5 checks rows 3, 4 and 5. Once a row fails,
                    ' AndAlso skips the verifier for the remaining rows.
                    For row = control.Lower To control.Upper
                        result = result AndAlso verifier.IsSelectedNumber(row)
                    Next
                End If
            Next
        End If
        Return result
    End Function


    Private Sub _singleRowRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _singleRowRadioButton.CheckedChanged
        ' The interval group can only be used in multiple-row mode.
        _multipleRowsGroupBox.Enabled = Not _singleRowRadioButton.Checked
    End Sub
End Class
