' A user control for viewing and editing the scale of one axis of an AxBchart chart, using min/max
' text boxes plus either an auto-scale check box or, once an AxisItem is supplied, an
' auto/method/manual radio group. The expected order is: set MethodScaleAxisSettings and
' UseTimeScale, call UpdateLayoutAndSize, then call BindToChartAxis to load the chart's current
' values. Later, VerifyScaleSettings checks the entered text and ApplyScaleSettings writes it
' back. On the bottom X axis with a time scale, values are shown and parsed as h:mm:ss text that
' maps to a number of seconds. The chart is shared state: the axis is selected through AxisId
' before its properties are read or written.
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Globalization

Imports Solrato.Framework
Imports Solrato.ExceptionManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Text.RegularExpressions

Imports AxBchartLib
Imports BchartLib

Public Class ScaleAxisSettingsUserControl

	''' <summary>
	''' True exactly when an AxisItem has been assigned; this switches the UI between check-box mode
	''' and radio-button mode.
	''' </summary>
	Private _isMethodScaleSupportEnabled As Boolean
	Private _bChart As AxBchart
	Private _axisId As Integer
	Private _axisItem As AxisItem

	''' <summary>
	''' Only affects the XBottom axis; other axes are always treated as numeric.
	''' </summary>
	Private _useTimeScale As Boolean

	Private Const _MAX_DIGITS As Integer = 6

	''' <summary>
	''' Limits applied to each of min and max on their own.
	''' </summary>
	Private Const _SCALE_MIN As Single = -1.0E+20F ' -1e+20
	Private Const _SCALE_MAX As Single = 1.0E+20F ' 1e+20
	''' <summary>
	''' Smallest allowed max-min difference on numeric axes; the time axis uses the seconds-based
	''' limit below.
	''' </summary>
	Private Const _SCALE_MINEXTENT As Single = 0.000000000001F ' 1e-12
	Private Const _SCALE_MINTIMEEXTENT As Single = 10.0F ' 1e+1
	Private Const _SCALE_MAXEXTENT As Single = 1.0E+20F ' 1e+20

	''' <summary>
	''' Optional minus signs, then h:mm:ss, m:ss or bare seconds, chosen by conditional lookaheads;
	''' any trailing text lands in "junk" and is rejected by TryParseTime. For example, "1:02:03"
	''' gives hh=1, mm=02, ss=03.
	''' </summary>
	Private Shared _timeParserRegex As New Regex("^(?<neg>-*)(?(\d+:\d\d:\d\d)(?<hh>\d+):(?<mm>\d\d):(?<ss>\d\d)|(?(\d+:\d\d)(?<mm>\d+):(?<ss>\d\d)|(?<ss>\d+)))(?<junk>.*)")


	Public Sub New()
		MyBase.New()

		InitializeComponent()
	End Sub

#Region "Public Properties"

	<Category("Appearance"), Description("Defines the title of the control group"), Browsable(True)> _
	Public Shadows Property TextCaption() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal Value As String)
			MyBase.Text = Value
			_mainGroupBox.Text = Value
		End Set
	End Property

	Public Property MethodScaleAxisSettings() As AxisItem
		Get
			Return _axisItem
		End Get
		Set(ByVal value As AxisItem)
			_axisItem = value
			' Assigning Nothing turns method mode back off.
			_isMethodScaleSupportEnabled = (value IsNot Nothing)
		End Set
	End Property

	Public Property UseTimeScale() As Boolean
		Get
			Return _useTimeScale
		End Get
		Set(ByVal value As Boolean)
			_useTimeScale = value
		End Set
	End Property

#End Region

#Region "Public Methods"

	''' <summary>
	''' Reads the method-support flag, so call it after MethodScaleAxisSettings is set. It stacks
	''' the values panel under whichever mode control is visible, then sizes the group box and the
	''' control to fit, adding the 3D border.
	''' </summary>
	Public Sub UpdateLayoutAndSize()

		Me._autoScaleCheckBox.Visible = Not _isMethodScaleSupportEnabled
		Me._scaleModeGroupBox.Visible = _isMethodScaleSupportEnabled

		If _isMethodScaleSupportEnabled Then
			Me._scaleModeGroupBox.Top = _autoScaleCheckBox.Top
			Me._valuesPanel.Top = _scaleModeGroupBox.Top + _scaleModeGroupBox.Height
		Else
			Me._valuesPanel.Top = _autoScaleCheckBox.Top + _autoScaleCheckBox.Height
		End If

		Dim newSize As Size

		If _isMethodScaleSupportEnabled Then
			' The width mirrors the group box's left margin on both sides.
			newSize = New Size(_scaleModeGroupBox.Width + _scaleModeGroupBox.Left * 2, _valuesPanel.Top + _valuesPanel.Height + SystemInformation.Border3DSize.Height)
		Else
			newSize = New Size(_valuesPanel.Left + _valuesPanel.Width + SystemInformation.Border3DSize.Width, _valuesPanel.Top + _valuesPanel.Height + SystemInformation.Border3DSize.Height)
		End If

		Me._mainGroupBox.Size = newSize
		Me.Size = newSize
	End Sub

	''' <summary>
	''' Stores the chart and axis and selects the axis on the chart, so the following
	''' AxisMin/AxisMax reads refer to it. On the time axis CInt rounds the value, e.g. an AxisMin
	''' of 3725 is shown as "1:02:05".
	''' </summary>
	Public Sub BindToChartAxis(ByVal bChart As AxBchart, ByVal axisId As Integer)
		_bChart = bChart
		_axisId = axisId
		_bChart.AxisId = CShort(_axisId)

		If (_useTimeScale) AndAlso (_axisId = AxisIds.XBottom) Then
			_minTextBox.Text = SecondsToTimeString(CInt(_bChart.AxisMin))
			_maxTextBox.Text = SecondsToTimeString(CInt(_bChart.AxisMax))
		Else
			_minTextBox.Text = NumberFormatter.FormatToMaxDigits(_bChart.AxisMin, _MAX_DIGITS, Nothing)
			_maxTextBox.Text = NumberFormatter.FormatToMaxDigits(_bChart.AxisMax, _MAX_DIGITS, Nothing)
		End If

		_autoScaleCheckBox.Checked = False
		' AxisAutoScale 0 maps to manual and 3 to method; any other value maps to auto. The check
		' box mirrors only the auto case, and the radio buttons are set even while their group is
		' hidden.
		Select Case _bChart.AxisAutoScale
			Case 0
				_manualScaleRadioButton.Checked = True
			Case 3
				_methodScaleRadioButton.Checked = True
			Case Else
				_autoScaleRadioButton.Checked = True
				_autoScaleCheckBox.Checked = True
		End Select

		UpdateUI()
	End Sub

	Public Function IsMethodScaleSupportEnabled() As Boolean
		Return _isMethodScaleSupportEnabled
	End Function

	''' <summary>
	''' Returns True without checking when the text boxes are not in use. Otherwise it checks in
	''' order: min parses, max parses, each lies in range, min is below max, and the difference lies
	''' within the extent limits. On the first failure it shows a message naming the axis, focuses
	''' the offending box and returns False.
	''' </summary>
	Public Function VerifyScaleSettings() As Boolean
		Debug.Assert(_bChart IsNot Nothing, "bChart was Nothing.")

		If (_isMethodScaleSupportEnabled) Then
			' Only verify in manual mode
			If (_manualScaleRadioButton.Checked = False) Then Return True
		Else
			' Only verify if "Auto Scale" is not checked
			If (_autoScaleCheckBox.Checked) Then Return True
		End If

		Dim axisName As String

		Select Case _axisId
			Case AxisIds.XBottom
				axisName = StringTable.GetString(StringTable.StringResourceId.XAxisName)
			Case AxisIds.YLeft
				axisName = StringTable.GetString(StringTable.StringResourceId.YAxisName)
			Case AxisIds.YRight
				axisName = StringTable.GetString(StringTable.StringResourceId.OverlayAxisName)
			Case Else
				Debug.Assert(False, "Unsupported axis id: " & _axisId.ToString())
				' Unknown axes still get a placeholder name so the messages below can be shown.
				axisName = "#Axis id " & _axisId.ToString() & " not supported"
		End Select

		Dim scaleMin As Double
		Dim scaleMax As Double

		If (TryParseScaleValue(_minTextBox.Text, scaleMin) = False) Then
			If (_axisId = AxisIds.XBottom) AndAlso (_useTimeScale) Then
				MyMessageBox.Show(OneParameterMessageResourceId.ScaleMinValueIsNotATime, axisName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Else
				MyMessageBox.Show(OneParameterMessageResourceId.ScaleMinValueIsNotANumber, axisName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
			_minTextBox.Select()
			Return False

		ElseIf (TryParseScaleValue(_maxTextBox.Text, scaleMax) = False) Then
			If (_axisId = AxisIds.XBottom) AndAlso (_useTimeScale) Then
				MyMessageBox.Show(OneParameterMessageResourceId.ScaleMaxValueIsNotATime, axisName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Else
				MyMessageBox.Show(OneParameterMessageResourceId.ScaleMaxValueIsNotANumber, axisName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
			_maxTextBox.Select()
			Return False

		ElseIf (scaleMin < _SCALE_MIN) OrElse (scaleMin > _SCALE_MAX) Then
			MyMessageBox.Show(ThreeParameterMessageResourceId.ScaleMinOutOfRange, axisName, _SCALE_MIN, _SCALE_MAX, _
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_minTextBox.Select()
			Return False

		ElseIf (scaleMax < _SCALE_MIN) OrElse (scaleMax > _SCALE_MAX) Then
			MyMessageBox.Show(ThreeParameterMessageResourceId.ScaleMaxOutOfRange, axisName, _SCALE_MIN, _SCALE_MAX, _
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_maxTextBox.Select()
			Return False

		ElseIf (scaleMin >= scaleMax) Then
			MyMessageBox.Show(OneParameterMessageResourceId.ScaleMinGreaterOrEqualThanMax, axisName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_minTextBox.Select()
			Return False

		ElseIf (_useTimeScale) AndAlso (_axisId = AxisIds.XBottom) Then
			' Time extents are in seconds: "0:00" to "0:09" gives 9, which is below 10 and is
			' rejected.
			If (scaleMax - scaleMin < _SCALE_MINTIMEEXTENT) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.ScaleDiffBetweenMinAndMaxTooSmall, axisName, _SCALE_MINTIMEEXTENT, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				_minTextBox.Select()
				Return False

			' According to requirements set max extent for time to same as for non-time axis
			ElseIf (scaleMax - scaleMin > _SCALE_MAXEXTENT) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.ScaleDiffBetweenMinAndMaxTooBig, axisName, _SCALE_MAXEXTENT, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				_minTextBox.Select()
				Return False
			End If
		Else
			If (scaleMax - scaleMin < _SCALE_MINEXTENT) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.ScaleDiffBetweenMinAndMaxTooSmall, axisName, _SCALE_MINEXTENT, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				_minTextBox.Select()
				Return False

			ElseIf (scaleMax - scaleMin > _SCALE_MAXEXTENT) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.ScaleDiffBetweenMinAndMaxTooBig, axisName, _SCALE_MAXEXTENT, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				_minTextBox.Select()
				Return False
			End If
		End If

		Return True
	End Function

	''' <summary>
	''' In method mode with a defined method scale, the AxisItem bounds are written and the method
	''' returns early without adjusting the scale. If no method scale is defined, it falls through
	''' to auto adjustment with AxisAutoScale left at 3. With the manual radio button checked,
	''' autoScale stays False and the text values are applied.
	''' </summary>
	Public Sub ApplyScaleSettings()
		Debug.Assert(_bChart IsNot Nothing, "bChart was Nothing.")

		Dim autoScale As Boolean = False
		_bChart.AxisId = CShort(_axisId)

		If (_isMethodScaleSupportEnabled) Then
			If (_methodScaleRadioButton.Checked) Then
				_bChart.AxisAutoScale = 3

				If (_axisItem.IsMethodScaleDefined()) Then
					' Min/Max orders the bounds whatever order the AxisItem holds them in.
					_bChart.AxisMin = CSng(System.Math.Min(_axisItem.Min, _axisItem.Max))
					_bChart.AxisMax = CSng(System.Math.Max(_axisItem.Min, _axisItem.Max))
					_bChart.AxisMinor = -1
					_bChart.AxisMajor = -1

					Try
						' Layouts can not be changed using graph axis style settings
						_bChart.AxisId = 1
					Catch ex As Exception
						ExceptionManager.Instance.ShowDialog(Me.FindForm(), ex)
					End Try

					Return
				Else
					autoScale = True
				End If

			ElseIf (_autoScaleRadioButton.Checked) Then
				autoScale = True
				_bChart.AxisAutoScale = 2
			End If
		Else
			autoScale = _autoScaleCheckBox.Checked
			' Set even when the box is unchecked; the manual branch below then overwrites it with
			' 0.
			_bChart.AxisAutoScale = 2
		End If

		If (autoScale) Then

			Try
				' Layouts can not be changed using graph axis style settings
				_bChart.AxisId = 1
			Catch ex As Exception
				ExceptionManager.Instance.ShowDialog(Me.FindForm(), ex)
			End Try

			' Short scientific tick labels add the tolerant-scale and minor-tick flags. If the
			' label format cannot be read, only the base flags are used.
			Dim flags As Integer = KBcAxisAdjustScaleFlagExtendIfSame Or KBcAxisAdjustScaleFlagSetGoodScale

			Dim labelFormat As Integer
			If (cTickGetLabelFormat(_bChart.lChart, _axisId, labelFormat) = kBcSuccess) Then
				If (labelFormat = KBcTickLabelSciShort) Then
					flags = flags Or KBcAxisAdjustScaleFlagSetTolerantScale Or KBcAxisAdjustScaleFlagDontDoggleMinor
				End If
			End If

			cAxisAdjustScale(_bChart.lChart, _axisId, flags)
		Else
			Try
				Dim val As Double

				' A value that fails to parse leaves that chart bound unchanged;
				' VerifyScaleSettings is expected to run first and reject such text.
				If (TryParseScaleValue(_minTextBox.Text, val)) Then
					_bChart.AxisMin = CSng(val)
				End If

				If (TryParseScaleValue(_maxTextBox.Text, val)) Then
					_bChart.AxisMax = CSng(val)
				End If

				_bChart.AxisMinor = -1
				_bChart.AxisMajor = -1
				_bChart.AxisAutoScale = 0

				' Layouts can not be changed using graph axis style settings
				_bChart.AxisId = 1
			Catch ex As Exception
				ExceptionManager.Instance.ShowDialog(Me.FindForm(), ex)
			End Try
		End If
	End Sub

	''' <summary>
	''' Min/max inputs are enabled only when their values will actually be applied: manual radio in
	''' method mode, or auto-scale unchecked otherwise.
	''' </summary>
	Private Sub UpdateUI()
		Dim scaleControlEnable As Boolean = False

		If (_isMethodScaleSupportEnabled) Then
			scaleControlEnable = _manualScaleRadioButton.Checked
		Else
			scaleControlEnable = Not _autoScaleCheckBox.Checked
		End If

		_minLabel.Enabled = scaleControlEnable
		_minTextBox.Enabled = scaleControlEnable
		_maxLabel.Enabled = scaleControlEnable
		_maxTextBox.Enabled = scaleControlEnable
	End Sub

	''' <summary>
	''' Picks the shortest form: 3725 gives "1:02:05", 125 gives "2:05" and 45 gives "45". Negative
	''' input falls into the last branch, so -90 gives "-90".
	''' </summary>
	Private Shared Function SecondsToTimeString(ByVal seconds As Integer) As String
		Dim timeStr As String

		If (seconds >= 3600) Then
			Dim hours As Integer = seconds \ 3600
			Dim minutes As Integer = (seconds Mod 3600) \ 60
			Dim secs As Integer = seconds Mod 60
			timeStr = String.Format("{0}:{1:00}:{2:00}", hours, minutes, secs)

		ElseIf (seconds >= 60) Then
			Dim minutes As Integer = seconds \ 60
			Dim secs As Integer = seconds Mod 60
			timeStr = String.Format("{0}:{1:00}", minutes, secs)

		Else
			timeStr = seconds.ToString()
		End If

		Return timeStr
	End Function

	''' <summary>
	''' Folds the hh, mm and ss groups into seconds, multiplying by 60 before each group that is
	''' present, so "1:02:03" gives 1, then 62, then 3723. Empty groups are skipped, so "75" gives
	''' 75.
	''' </summary>
	Private Function TryParseTime(ByVal value As String, ByRef timeSeconds As Integer) As Boolean
		Dim match As Match = _timeParserRegex.Match(value.Trim())

		If (match.Success = False) OrElse (match.Groups("junk").Length > 0) Then
			Return False
		End If

		' Integer.MaxValue has 10 digits, so each part may have at most 9 digits and CInt cannot
		' overflow on it.
		Dim maxExponent As Integer = Integer.MaxValue.ToString().Length - 1
		Dim seconds As Double = 0.0

		For Each item As String In New String() {"hh", "mm", "ss"}
			Dim valueString As String = match.Groups(item).Value

			If (valueString.Length > maxExponent) Then
				Return False
			End If

			If (valueString.Length > 0) Then
				seconds *= 60
				seconds += CInt(valueString)
			End If

			' Checked after each part so that a running total at or above Integer.MaxValue is
			' rejected before the final CInt.
			If (seconds >= Integer.MaxValue) Then
				Return False
			End If
		Next

		timeSeconds = CInt(seconds)

		' Only a single leading minus negates the result.
		If (match.Groups("neg").Value = "-") Then
			timeSeconds = -timeSeconds
		End If

		Return True
	End Function

	''' <summary>
	''' A time X axis accepts only time text, and other axes accept numbers in the current culture.
	''' A non-time X axis also accepts time text when number parsing fails.
	''' </summary>
	Private Function TryParseScaleValue(ByVal value As String, ByRef scaleValue As Double) As Boolean
		If (_useTimeScale) AndAlso (_axisId = AxisIds.XBottom) Then
			Dim val As Integer

			If (TryParseTime(value, val)) Then
				scaleValue = val
				Return True
			End If

		ElseIf (Double.TryParse(value, NumberStyles.Float, NumberFormatInfo.CurrentInfo, scaleValue)) Then
			Return True

		ElseIf (_axisId = AxisIds.XBottom) Then
			Dim val As Integer

			If (TryParseTime(value, val)) Then
				scaleValue = val
				Return True
			End If
		End If

		Return False
	End Function

	''' <summary>
	''' Shared by all four mode controls, so every checked-state change refreshes which inputs are
	''' enabled.
	''' </summary>
	Private Sub RadioButtonOrCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _autoScaleRadioButton.CheckedChanged, _methodScaleRadioButton.CheckedChanged, _manualScaleRadioButton.CheckedChanged, _autoScaleCheckBox.CheckedChanged
		Try
			UpdateUI()

		Catch ex As Exception
			ExceptionManager.Instance.ShowDialog(Me.FindForm(), ex)
		End Try
	End Sub

#End Region

End Class
