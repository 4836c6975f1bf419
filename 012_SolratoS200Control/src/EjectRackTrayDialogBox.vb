' Walks the operator through swapping a rack tray. DoModal ejects the rack under a countdown
' dialog, then shows this form so the tray can be mounted. It then inserts the rack through
' InsertRackWorker under a second countdown, restarting standby if the instrument was in standby
' beforehand. The form closes itself with OK when its countdown reaches zero and refuses to close
' with Cancel. If the rack is reported out of position, the form is shown again with its timer
' off; other insert failures are rethrown.
Imports System.ComponentModel

Public Class EjectRackTrayDialogBox
	Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region "Shared method(s)"

	''' <summary>
	''' Returns Abort when either countdown returns False or the operator aborts the form, and OK
	''' after a successful insert. An exception during eject is shown to the operator, and the
	''' method still goes on to the insert loop.
	''' </summary>
	Public Shared Function DoModal(ByVal parent As Form, ByVal rackBase As InstrumentManagement.RackBase) As DialogResult

		Dim instrumentManager As InstrumentManagement.InstrumentManager = InstrumentManagement.InstrumentManager.Instance ' manager that provides access to the instrument
		' Passed to InitializeDialog as the switch for the auto-close timer, not as a tray check.
		Dim checkRackBase As Boolean = True ' will make sure that we do not put the wrong tray in
		Dim startStandby As Boolean = False

		' startStandby is only True when StandbyState is above IDLE and is not UNDEF, and it is
		' read before the eject runs.
		Try

			' remember if we need to revert to standby after eject-insert
			startStandby = (instrumentManager.InstrumentState.StandbyState > InstrumentManagement.StandbyState.IDLE) _
			 AndAlso instrumentManager.InstrumentState.StandbyState <> S200.Control.InstrumentManagement.StandbyState.UNDEF

			' first eject the rack ...
			If Not CountdownDialogBox.DoModal(parent, TimeLogIds.EjectingRack, AddressOf instrumentManager.EjectRack) Then

				Return DialogResult.Abort

			End If

		Catch C As ControlSoftwareException

			' A WorkerProcedureError wraps the worker's own exception, so the inner one is shown.
			If C.Type = ControlSoftwareExceptionType.WorkerProcedureError Then

				ExceptionDialogBox.ShowDialog(parent, C.InnerException)

			Else

				ExceptionDialogBox.ShowDialog(parent, C)

			End If

		End Try

		' Only repeats after RackNotInPosition; every other path returns or throws.
		Do

			' let operator put front plate and rack in 
			Using dialogBox As New EjectRackTrayDialogBox

			' After a mounting error, checkRackBase is False, so the form waits for the operator
			' instead of closing itself.
			dialogBox.InitializeDialog(checkRackBase)

			' Abort is set by OnCloseDialog.
			If dialogBox.ShowDialog(parent) = DialogResult.Abort Then

				Return DialogResult.Abort

			End If

			End Using

			Try

				' in a worker procedure we insert the rack and start standby if necessary
				Dim worker As New InsertRackWorker(rackBase, startStandby)

				If Not CountdownDialogBox.DoModal(parent, TimeLogIds.InsertingRack, AddressOf worker.InsertRackWorkerProcedure) Then

					Return DialogResult.Abort
				End If

				Return DialogResult.OK

			Catch C As ControlSoftwareException

				If C.Type = ControlSoftwareExceptionType.WorkerProcedureError Then

					Dim I As InstrumentManagement.InstrumentManagerException = TryCast(C.InnerException, InstrumentManagement.InstrumentManagerException)

					'Specific exception handling
					If Not I Is Nothing Then

						Select Case I.Type

							Case S200.Control.InstrumentManagement.InstrumentManagerExceptionType.RackNotInPosition

								MyMessageBox.Show(MessageResourceId.RackTrayIsIncorrectlyMounted, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

								' Disables auto-close on the next pass.
								checkRackBase = False

							Case S200.Control.InstrumentManagement.InstrumentManagerExceptionType.UserCancel

								' An operator cancel propagates to the caller unchanged.
								Throw I

							' Any other instrument error is rethrown wrapped in a new exception of
							' the same type.
							Case Else

								'This error cannot be handled in a different way than simply re-throwing it
								Throw New InstrumentManagement.InstrumentManagerException(I.Type, I)
						End Select

					Else

						Throw

					End If

				Else

					Throw

				End If

			End Try

		Loop

	End Function
#End Region

#Region "PRIVATE variable(s)"
	Private _countdownText As String
	Private _autocloseTime As DateTime
	Private _autocloseAlertTime As Integer
	Private _flashState As Boolean
#End Region

	''' <summary>
	''' Keeps the designer label text as the format string, whose {0} receives the remaining time.
	''' Calling Tick at once fills the label immediately instead of one second later.
	''' </summary>
	Private Sub InitializeDialog(ByVal enableAutocloseTimer As Boolean)
		_countdownText = _countdownLabel.Text
		_countdownLabel.Text = ""

		Dim autoClosetimeoutPeriod As Integer = S200Settings.RackCompartmentAutoCloseTime
		_autocloseAlertTime = S200Settings.RackCompartmentAutoCloseAlertTime
		_autocloseTime = Now.AddSeconds(autoClosetimeoutPeriod)

		_countdownTimer.Interval = 1000
		_countdownTimer.Enabled = enableAutocloseTimer

		If Not enableAutocloseTimer Then
			_countdownLabel.Text = ""
		Else
			_countdownTimer_Tick(Nothing, Nothing)
		End If

	End Sub

	Public Sub New()
		MyBase.New()

		' Dieser Aufruf ist für Windows Form-Designer erforderlich.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Closing through the base form yields Abort, which DoModal returns.
	''' </summary>
	Public Overloads Overrides Sub [OnCloseDialog]()
		DialogResult = DialogResult.Abort
		MyBase.OnCloseDialog()
	End Sub

	''' <summary>
	''' A Cancel result is vetoed with a beep, so the form can only end as OK or Abort.
	''' </summary>
	Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
		MyBase.OnClosing(e)
		If DialogResult = DialogResult.Cancel Then
			Beep()
			e.Cancel = True
		End If
	End Sub

	Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click

		Try
			MyShowHelpTopic(Me, HelpTopics.EjectRackTray)
		Catch ex As Exception
			Call ExceptionDialogBox.ShowDialog(Me, ex)
		End Try

	End Sub

	''' <summary>
	''' Setting DialogResult to OK closes the modal form. For example, 75 seconds left displays
	''' "1:15", and 42 seconds left displays "42". Inside the alert window, the label turns bold
	''' once and alternates red and black on each tick.
	''' </summary>
	Private Sub _countdownTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _countdownTimer.Tick

		Try

			Dim countdownValue As TimeSpan = _autocloseTime.Subtract(Now)

			If countdownValue.TotalSeconds <= 0 Then

				_countdownTimer.Enabled = False

				DialogResult = DialogResult.OK

			Else

				Dim countdownValueString As String
				If countdownValue.Minutes > 0 Then

					countdownValueString = String.Format("{0}:{1:00}", countdownValue.Minutes, countdownValue.Seconds)

				Else

					countdownValueString = countdownValue.Seconds.ToString

				End If

				_countdownLabel.Text = String.Format(_countdownText, countdownValueString)
				If countdownValue.TotalSeconds <= _autocloseAlertTime Then

					_flashState = Not _flashState
					If Not _countdownLabel.Font.Bold Then

						_countdownLabel.Font = New Font(_countdownLabel.Font, FontStyle.Bold)

					End If
					If _flashState Then

						_countdownLabel.ForeColor = Color.Red

					Else

						_countdownLabel.ForeColor = Color.Black
					End If

				End If

			End If

		Catch ex As Exception

			' Stops the timer first, so the error dialog is not raised again on every tick.
			_countdownTimer.Enabled = False

			Call ExceptionDialogBox.ShowDialog(Me, ex)

		End Try

	End Sub

#Region "private class to implement the worker procedure"
	''' <summary>
	''' Holds the rack and the standby flag, so a parameterless procedure can be handed to
	''' CountdownDialogBox.
	''' </summary>
	Private Class InsertRackWorker

		Private _useRackBase As InstrumentManagement.RackBase
		Private _startStandby As Boolean

		Public Sub New(ByVal useRackBase As InstrumentManagement.RackBase, ByVal startStandby As Boolean)
			MyBase.New()
			_useRackBase = useRackBase
			_startStandby = startStandby
		End Sub

		Public Sub InsertRackWorkerProcedure()

			Dim instrumentManager As InstrumentManagement.InstrumentManager = InstrumentManagement.InstrumentManager.Instance ' manager that provides access to the instrument

			' insert the rack
			With instrumentManager
				' The rack is inserted before standby is started.
				.InsertRack(_useRackBase)

				' start standby if necessary
				If _startStandby Then .StartStandby(False)
			End With

		End Sub

	End Class ' private class to implement the worker procedure
#End Region

End Class
