' Lets the user enter an analysis temperature and a rack temperature, checks each against the
' integer range the instrument's command configuration gives, and then sends both to the
' instrument through a procedure run under a countdown dialog. DoModal drives the sequence: it
' fills the text boxes from the current instrument state, shows the form, and only on OK builds a
' SetTemperatureWorker from the values the OK handler stored in _analysisTemperature and
' _rackTemperature. The worker sets the analysis temperature first, and if that fails it throws
' before touching the rack temperature; DoModal turns such failures into specific messages.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms

''' <summary>
''' Summary description for SetTemperature form.
''' </summary>
Public Class SetTemperatureDialogBox

	Public Shared Function DoModal(ByVal parentForm As System.Windows.Forms.Form) As DialogResult
		Try
			Dim d As New SetTemperatureDialogBox
			d.InitializeDialog()

			Dim dlgResult As DialogResult = d.ShowDialog(parentForm)

			If dlgResult = DialogResult.OK Then
				Try
					' The worker is built before the form is disposed, because it takes the two
					' values the OK handler wrote into the form's fields.
					Dim worker As New SetTemperatureWorker(d._analysisTemperature, d._rackTemperature)
					d.Close()
					d.Dispose()
					' A False result from the countdown is reported to the caller as Abort.
					If Not CountdownDialogBox.DoModal(parentForm, TimeLogIds.SettingTemperature, AddressOf worker.SetTemperatureWorkerProcedure) Then
						Return DialogResult.Abort
					End If
					Return DialogResult.OK

				Catch ex As ControlSoftwareException

					' Only a WorkerProcedureError wrapping a ControlSoftwareException is unpacked
					' into the two specific messages; anything else is shown as it stands. After
					' either path the function ends without a Return, so the caller gets the
					' default DialogResult.None.
					If ex.Type = ControlSoftwareExceptionType.WorkerProcedureError AndAlso TypeOf ex.InnerException Is ControlSoftwareException Then
						Dim csex As ControlSoftwareException
						csex = CType(ex.InnerException, ControlSoftwareException)
						Select Case csex.Type
							Case ControlSoftwareExceptionType.FailedToSetAnalysisTemperature
								MyMessageBox.Show(MessageResourceId.FailedToSetAnalysisTemperature, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Case ControlSoftwareExceptionType.FailedToSetRackTemperature
								MyMessageBox.Show(MessageResourceId.FailedToSetRackTemperature, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Case Else
								ExceptionDialogBox.ShowDialog(parentForm, csex)
						End Select
					Else
						ExceptionDialogBox.ShowDialog(parentForm, ex)
					End If
				End Try
			Else
				d.Close()
				d.Dispose()
				Return dlgResult
			End If

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(parentForm, ex)
		End Try
	End Function

	Public Shared Function VerifyTemperature(ByVal temperatureType As TemperatureType, _
											 ByVal temperatureString As String, _
											 ByRef returnedTemperature As Integer, _
											 ByRef min As Integer, _
											 ByRef max As Integer) As Boolean

		' The range limits are filled before parsing, so a caller can show the allowed range even
		' when the text is not a number; returnedTemperature is left unchanged on any failure.
		Dim manager As InstrumentManager = InstrumentManager.Instance
		Dim temperatureCommand As String = Nothing
		Dim temperatureParameterName As String = Nothing
		Select Case temperatureType
			Case TemperatureType.AnalysisTemperature
				temperatureCommand = "TEMP"
				temperatureParameterName = "PRM1"
			Case TemperatureType.RackTemperature
				temperatureCommand = "TEMP_T"
				temperatureParameterName = "PRM1"
		End Select

		manager.CommandConfiguration.GetIntegerRange(temperatureCommand, temperatureParameterName, min, max)

		Dim temperature As Double
		' Parsing follows the current culture, and the range check uses the unrounded value before
		' rounding. With a range of 10 to 40, "40.4" is rejected even though it would round to 40,
		' while "38.5" passes and Math.Round's default to-even rounding gives 38.
		If Not Double.TryParse(temperatureString, Globalization.NumberStyles.Number, Globalization.NumberFormatInfo.CurrentInfo, temperature) Then
			Return False
		Else
			If temperature < min OrElse temperature > max Then
				Return False
			Else
				' temperature OK
				returnedTemperature = CInt(System.Math.Round(temperature))
				Return True
			End If
		End If
	End Function

	Public Enum TemperatureType
		AnalysisTemperature
		RackTemperature
	End Enum

	Private _analysisTemperature As Integer
	Private _rackTemperature As Integer

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Private Sub InitializeDialog()
		Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState

		' init analysistemperature
		If state.ReferenceTemperature > 0 Then
			Me._temperatureTextBox.Text = CInt(state.ReferenceTemperature).ToString
		Else
			Me._temperatureTextBox.Text = ""
		End If

		' init rack temperature
		If state.ReferenceRackTemperature > 0 Then
			'Expects an integer with no decimals.
			Me._rackTemperatureTextBox.Text = state.ReferenceRackTemperature.ToString
		Else
			Me._rackTemperatureTextBox.Text = ""
		End If
	End Sub


	Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
		Try
			Dim min As Integer
			Dim max As Integer
			' Both checks share min and max; each call overwrites them, so the message always
			' shows the range of the field that failed.
			If Not VerifyTemperature(TemperatureType.AnalysisTemperature, Me._temperatureTextBox.Text, Me._analysisTemperature, min, max) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.InvalidAnalysisTemperatureInput, min, max, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me._temperatureTextBox.Focus()
				Return
			End If

			If Not VerifyTemperature(TemperatureType.RackTemperature, Me._rackTemperatureTextBox.Text, Me._rackTemperature, min, max) Then
				MyMessageBox.Show(TwoParameterMessageResourceId.InvalidRackTemperatureInput, min, max, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me._rackTemperatureTextBox.Focus()
				Return
			End If

			' Setting DialogResult closes the modal form and hands OK back to ShowDialog in
			' DoModal; on any failed check the form stays open with focus on the bad field.
			Me.DialogResult = DialogResult.OK

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		Try
			MyShowHelpTopic(Me, HelpTopics.SetTemperature)
		Catch exception As Exception
			ExceptionDialogBox.ShowDialog(Me, exception)
		End Try
	End Sub

	Private Class SetTemperatureWorker
		''' <summary>
		''' The analysis temperature is held as Single, although DoModal passes the Integer produced
		''' by verification.
		''' </summary>
		Private _analysisTemperature As Single
		Private _rackTemperature As Integer

		Public Sub New(ByVal analysisTemperature As Single, ByVal rackTemperature As Integer)
			_analysisTemperature = analysisTemperature
			_rackTemperature = rackTemperature
		End Sub

		Public Sub SetTemperatureWorkerProcedure()
			Dim manager As InstrumentManager = InstrumentManager.Instance
			If Not manager.SetAnalysisTemperature(_analysisTemperature) Then
				Throw New ControlSoftwareException(ControlSoftwareExceptionType.FailedToSetAnalysisTemperature)
			End If

			If Not manager.SetRackTemperature(_rackTemperature) Then
				Throw New ControlSoftwareException(ControlSoftwareExceptionType.FailedToSetRackTemperature)
			End If
		End Sub
	End Class
End Class
