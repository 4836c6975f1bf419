' Shows a modal dialog for editing the scale of the chart's bottom X axis, left Y axis and, when
' needed, right Y axis, with one ScaleAxisSettingsUserControl bound to each chart axis. The
' constructor decides whether the right axis applies, binds the controls, and attaches method
' scale settings when any axis in the data defines one. It then lays the controls out side by side
' and sizes the form to fit them. OK checks every visible control before applying any of them.
Imports System.Windows.Forms

Imports AxBchartLib
Imports BchartLib

Imports Solrato.Data.ControlDataManagement
Imports Solrato.Windows.Forms

Public Class ScaleDialogBox
    Inherits CloseableBaseForm

    Private _bChart As AxBchart
    ''' <summary>
    ''' Any exception while building or showing the dialog is reported to the user and turned into
    ''' Cancel, so callers treat a failure as a cancelled edit.
    ''' </summary>
    Public Shared Function DoModal(ByVal parentForm As Form, ByVal bChart As AxBchart, ByVal data As DataManager, ByVal currentWindow As WindowItem) As DialogResult
        Try
            Return New ScaleDialogBox(bChart, data, currentWindow).ShowDialog(parentForm)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(parentForm, ex)
        End Try
        Return DialogResult.Cancel
    End Function

    Public Sub New(ByVal bChart As AxBchart, ByVal data As DataManager, ByVal currentWindow As WindowItem)
        Me.New()

        _bChart = bChart

        ' Determine if the chart contains right axes.
        Dim displayRightScale As Boolean = False
        ' Without a window, the chart is switched to the Sensorgram label first, so AxisVisible is
        ' read after that selection and decides whether the right scale is shown.
        If currentWindow Is Nothing Then
            _bChart.LabelId = BChartLib.WindowLabelIds.Sensorgram
            displayRightScale = _bChart.AxisVisible
        Else
            ' With a window, a single curve that displays an overlay is enough to show the right
            ' scale, so the loop stops at the first one.
            For Each curve As CurveItem In currentWindow.Curves
                If curve.BDataCurve.DisplayOverlay Then
                    displayRightScale = True
                    Exit For
                End If
            Next curve
        End If
        _rightScaleAxisSettings.Visible = displayRightScale

        ' Scale settings for each axis display are handled by one generic control.
        _xScaleAxisSettings.BindToChartAxis(bChart, BChartLib.AxisIds.XBottom)
        _yScaleAxisSettings.BindToChartAxis(bChart, BChartLib.AxisIds.YLeft)
        If displayRightScale Then
            _rightScaleAxisSettings.BindToChartAxis(bChart, BChartLib.AxisIds.YRight)
        End If

        ' Get the first window with scale defined in method state.
        Dim scale_defined As Boolean = False
        If Not data Is Nothing Then
            ' Searches every cycle, window and axis, and the GoTo leaves all three loops at the
            ' first method-defined scale. Method settings are attached only when a current window
            ' is also given.
            For Each cycle As CycleItem In data.Cycles
                For Each window As WindowItem In cycle.Windows
                    For Each axis As AxisItem In window.AxisArray
                        If axis.IsMethodScaleDefined Then
                            scale_defined = True
                            GoTo ScaleSearchDone
                        End If
                    Next axis
                Next window
            Next cycle
ScaleSearchDone:

            ' Display method scale settings if scales are defined in method.
            If scale_defined AndAlso currentWindow IsNot Nothing Then
                _xScaleAxisSettings.MethodScaleAxisSettings = currentWindow.AxisArray(BChartLib.AxisIds.XBottom)
                _yScaleAxisSettings.MethodScaleAxisSettings = currentWindow.AxisArray(BChartLib.AxisIds.YLeft)
                If displayRightScale Then
                    _rightScaleAxisSettings.MethodScaleAxisSettings = currentWindow.AxisArray(BChartLib.AxisIds.YRight)
                End If
            End If
        End If

        ' adjust controls position
        Dim lastScaleSettingControl As ScaleAxisSettingsUserControl
        ' The rightmost visible control sets the form width below.
        If displayRightScale Then
            lastScaleSettingControl = _rightScaleAxisSettings
        Else
            lastScaleSettingControl = _yScaleAxisSettings
        End If

        _xScaleAxisSettings.UpdateLayoutAndSize()
        _yScaleAxisSettings.UpdateLayoutAndSize()
        ' The gap between controls equals the X control's left margin. For example, with Left 8
        ' and Width 200, Y goes to 216 and the right control to 216 + 8 + Y width.
        _yScaleAxisSettings.Left = _xScaleAxisSettings.Left * 2 + _xScaleAxisSettings.Width

        If displayRightScale Then
            _rightScaleAxisSettings.UpdateLayoutAndSize()
            _rightScaleAxisSettings.Left = _yScaleAxisSettings.Left + _xScaleAxisSettings.Left + _yScaleAxisSettings.Width
        End If

        ' The space under the OK button is measured before resizing, then used both above and
        ' below the button.
        Dim buttonToTopMargin As Integer = ClientSize.Height - _okButton.Top - _okButton.Height
        Dim newSize As Drawing.Size
        ' Adds the non-client border to the last control's right edge plus a margin equal to the
        ' left one.
        newSize.Width = Width - ClientSize.Width + _xScaleAxisSettings.Left + lastScaleSettingControl.Left + lastScaleSettingControl.Width
        newSize.Height = Height - ClientSize.Height + _xScaleAxisSettings.Top + _xScaleAxisSettings.Height + _okButton.Height + buttonToTopMargin * 2
        Size = newSize
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' Each control is validated before anything is applied, so a failed check leaves the
            ' chart unchanged and the dialog open.
            If Not _xScaleAxisSettings.VerifyScaleSettings Then
                Return
            End If
            If Not _yScaleAxisSettings.VerifyScaleSettings Then
                Return
            End If
            ' A hidden right control is neither validated nor applied.
            If _rightScaleAxisSettings.Visible AndAlso Not _rightScaleAxisSettings.VerifyScaleSettings Then
                Return
            End If

            _xScaleAxisSettings.ApplyScaleSettings()
            _yScaleAxisSettings.ApplyScaleSettings()
            If _rightScaleAxisSettings.Visible Then
                _rightScaleAxisSettings.ApplyScaleSettings()
            End If

            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic( Me, HelpTopics.Scale )
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
