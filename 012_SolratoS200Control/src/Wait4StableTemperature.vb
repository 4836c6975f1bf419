Option Strict On
Imports System.ComponentModel
Imports Solrato.S200.Control.InstrumentManagement

''' --------------------------------------------------------------------
''' <summary>
'''Form that is used if setting the temperature has started with a procedure. 
'''</summary>
''' --------------------------------------------------------------------
Friend Class Wait4StableTemperature
	Inherits Solrato.Windows.Forms.CloseableBaseForm

       ''' --------------------------------------------------------------------
       ''' <summary>
       '''Shows the form modeless.
       '''</summary>
       ''' --------------------------------------------------------------------
       Public Overloads Shared Sub DoModelless(ByVal parent As Form, _
           ByVal wait4TempCommand As Wait4TempCommand)
           Try
               Dim form As Wait4StableTemperature = New Wait4StableTemperature()
               ' Assigning the WithEvents fields hooks up the AnalysisTemperature and Ready
               ' handlers, so the labels update only after this point.
               form._instrumentManager = InstrumentManager.Instance
               form._wait4TempCommand = wait4TempCommand
               ' Manual makes Show use the computed Location instead of the designer's
               ' CenterParent.
               form.StartPosition = FormStartPosition.Manual
               ' Centers the form over the parent. The divisions yield Double and CType rounds to
               ' the nearest Integer. For example, a parent at Left 100 and Width 800 with a form
               ' 360 wide gives 100 + 400 - 180 = 320.
               Dim location As Point = New Point(CType(parent.Left + (parent.Width / 2) - (form.Width / 2), Integer), _
                   CType(parent.Top + (parent.Height / 2) - (form.Height / 2), Integer))
               ' As an owned form it stays above the parent and minimizes with it.
               form.Owner = parent
               form.Location = location
               form.Show()
           Catch ex As Exception
               ' Errors are reported against the parent, because the new form may not exist or be
               ' visible yet.
               ExceptionDialogBox.ShowDialog(parent, ex)
           End Try
       End Sub

	''' --------------------------------------------------------------------
	''' <summary>
	'''Stops waiting for the temperature and hides the form. 
	'''</summary>
	''' <param name="sender">
	'''object that sends this event.
	'''</param>
	''' <param name="e">
	'''arguments send to this event.
	'''</param>
	''' --------------------------------------------------------------------
	Private Sub _ignoreButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ignoreButton.Click
		Try

			' Terminate is only called while the command is busy.
			If _wait4TempCommand.Busy Then
				_wait4TempCommand.Terminate()
			End If
			_ignoreButton.Enabled = False
			' The form is hidden rather than closed. Closing is left to the Ready handler, and
			' OnClosing refuses a close while the command is still busy.
			Me.Visible = False
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' --------------------------------------------------------------------
	''' <summary>
	'''Updates the actual and requested temperature labels and the
	''''temperature stable' label, when the actual and/or requested
	'''temperature changes.
	'''</summary>
	''' <param name="sender">
	'''object that sends this event.
	'''</param>
	''' <param name="e">
	'''arguments send to this event.
	'''</param>
	''' --------------------------------------------------------------------
	Private Sub _instrumentManager_AnalysisTemperature(ByVal sender As Object, ByVal e As AnalysisTemperatureEventArgs) Handles _instrumentManager.AnalysisTemperature
		Try

			_requestedTemperatureLabel.Text = S200Settings.FormatSetTemperature(e.ReferenceTemperature, False)
			_actualTemperatureLabel.Text = S200Settings.FormatActualTemperature(e.ActualTemperature, False)
			' IIf returns Object, so ToString is needed under Option Strict.
			_temperatureStableLabel.Text = IIf(e.StabileTemperature, "Stable", "Unstable").ToString()

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' --------------------------------------------------------------------
	''' <summary>
	'''The user cannot close the dialog by other means. 
	'''Abort method is not able to abort the procedure. 
	'''</summary>
	''' --------------------------------------------------------------------
	Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
		' The base runs first, so Closing subscribers see e.Cancel as passed in, before the
		' busy check sets it.
		MyBase.OnClosing(e)
		' While the command is busy every close attempt is refused with a beep, including the
		' title-bar close button.
		If _wait4TempCommand.Busy Then
			Beep()
			e.Cancel = True
		End If
	End Sub

	''' --------------------------------------------------------------------
	''' <summary>
	'''Closes the form when the wait command is ready.
	'''</summary>
	''' --------------------------------------------------------------------
	Private Sub _wait4TempCommand_Ready(ByVal sender As Object, ByVal e As EventArgs) Handles _wait4TempCommand.Ready
		Try

			' This close only succeeds if Busy is already False when Ready is raised.
			Me.Close()

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	' WAST_METHOD_SCRIPT_CALL_START
	Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		Try
			MyShowHelpTopic(Me, HelpTopics.WaitingForTemperature)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub
	' WAST_METHOD_SCRIPT_CALL_END

	Private WithEvents _wait4TempCommand As Wait4TempCommand
	Private WithEvents _instrumentManager As InstrumentManager

	''' <summary>
	'''This method is called from the base class when the dialog must be closed.
	''' </summary>
	Public Overrides Sub OnCloseDialog()
           Try
               ' Without an assigned command the method returns before hiding the form or calling
               ' the base.
               If _wait4TempCommand Is Nothing Then
                   Exit Sub
               End If
               If _wait4TempCommand.Busy Then
                   _wait4TempCommand.Terminate()
               End If
               ' Note: the Visible property must be set after the the termiate call to make sure
               ' any hidden dialogs appear on top in the correct order.
               Me.Visible = False

               ' The base is called last, after the terminate and the hide.
               MyBase.OnCloseDialog()

           Catch ex As Exception
               ExceptionDialogBox.ShowDialog(Me, ex)
           End Try
	End Sub

End Class
