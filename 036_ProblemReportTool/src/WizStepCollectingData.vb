' Step that shows live progress while the host collects system data: becoming visible resets the
' bar and starts a one-shot timer, whose tick raises the collection request with this step's
' StatusProvider, and that provider's events then drive the progress bar and message label. The
' provider is built without a worker, so it reports only through its events.
Imports ProblemReportShared
Class WizStepCollectingData
	Inherits WizStepBase
	Friend WithEvents _statusProvider As New StatusProvider
#Region "Constructor"
	Public Sub New()
		InitializeComponent()
		InitiateStep()
		' With no controls to check, validation passes and CanProceed becomes True.
		ValidateInput(Nothing)
	End Sub
#End Region

#Region "Init"
	Private Sub InitiateStep()
		SetMainGroupBox(_mainGroupBox)
		Me.Invalidate()
	End Sub

#End Region

#Region "Virtuals"
	Friend Overrides Sub TestAllControlsValid()
	End Sub
	Friend Overrides Sub SendLocalInfo()
	End Sub
#End Region

#Region "Events"
	Private Sub WizStepCollectingData_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		Try
			If Me.Visible Then
				_progressBar.Maximum = 100
				_progressBar.Value = 0
				_statusMessage.Text = "Checking data..."
				' Deferring through the timer lets the visibility change finish before collection
				' starts.
				_workTimer.Interval = 500
				_workTimer.Start()
			End If
		Catch ex As Exception
			Windows.Forms.MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
		End Try
	End Sub
	Private Sub _workTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _workTimer.Tick
		Try
			' Stopping first makes the timer fire once per time the step is shown.
			_workTimer.Stop()
			CollectSystemData(_statusProvider)
		Catch ex As Exception
			Windows.Forms.MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
		End Try
	End Sub

	Private Sub _statusProvider_OnShowProgress(ByVal value As Integer) Handles _statusProvider.OnShowProgress
		Try
			' The bar is widened for values above its maximum; a value the bar rejects is ignored,
			' leaving the bar unchanged, and Refresh repaints it at once.
			If value > _progressBar.Maximum Then
				_progressBar.Maximum = value
			End If
			_progressBar.Value = value
			_progressBar.Refresh()
		Catch ex As Exception
		End Try
	End Sub

	Private Sub _statusProvider_OnStatusMessage(ByVal text As String) Handles _statusProvider.OnStatusMessage
		Try
			_statusMessage.Text = text
			_statusMessage.Refresh()
		Catch ex As Exception
		End Try
	End Sub
#End Region
End Class
