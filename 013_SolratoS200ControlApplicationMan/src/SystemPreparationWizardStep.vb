Imports System.Globalization
Imports Solrato.Windows.Forms
Imports Solrato.ExceptionManagement

''' <summary>
''' This wizard step allows the user to set configurations for runs, which 
''' include the specification of temperatures of the system and turning
''' on or off the priming and normalization cycles.
''' <P>
''' The step is built up against the <see cref="SystemPreparation"/>,
''' from which its bag in and bag out functionality is acquired.
''' </P>
''' </summary>
Friend Class SystemPreparationWizardStep
	Inherits Solrato.Windows.Forms.CloseableBaseForm
	Implements IWizardDialog

	Private _wizardService As WizardService
	Private _runSettings As RunSettings
	Private _mdlMethod As Mdl.MDLMethod
	Private _showCyclerunList As SystemPreparation.DelagateShowCycleRunList


	''' <summary>
	''' Static fucntion that should be used to display this wizzard step.
	''' The function will display it's dialog of it is necessary.
	''' </summary>
	''' <param name="wizardService"></param>
	''' <param name="runSettings"></param>
	''' <param name="mdlMethod"></param>
	''' <param name="showCyclerunListDelegate">
	''' Delegate to callback to display the cyclerun list dialog
	''' </param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function DoModal(ByVal wizardService As WizardService, _
						ByVal runSettings As RunSettings, _
						ByVal mdlMethod As Mdl.MDLMethod, _
						Optional ByVal showCyclerunListDelegate As SystemPreparation.DelagateShowCycleRunList = Nothing) As WizardReturnValue

		Try
			' The form is disposed on both the visible and the invisible path.
			Using step_ As New SystemPreparationWizardStep
				step_._wizardService = wizardService
				step_._runSettings = runSettings
				step_._mdlMethod = mdlMethod

				' This must run before the step is shown or run. Without a delegate, the
				' button is hidden and help uses the topic that has no run list.
				step_.InilizeCycleRunListButton(showCyclerunListDelegate)

				' Published procedures skip the dialog. The values loaded from the bag are
				' verified exactly as user input would be. A failure closes the wizard and
				' success moves on.
				If wizardService.WizardMode = WizardMode.RunPublished Then
					Dim errMessage As String = Nothing
					If Not step_.RunInvisible(errMessage) Then
						ControlSoftware.MessageBox(errMessage, _
							MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return WizardReturnValue.Close
					Else
						Return WizardReturnValue.Next
					End If
				Else
					Return step_.DoModal()
				End If
			End Using

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Function

	Private Sub InilizeCycleRunListButton(Optional ByVal showCyclerunListDelegate As SystemPreparation.DelagateShowCycleRunList = Nothing)
		_showCyclerunList = showCyclerunListDelegate

		If _showCyclerunList Is Nothing Then
			_showCycleRunListButton.Visible = False
		End If
	End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#Region " Methods and functions in IWizardDialog "
	''' --------------------------------------------------------------------------------
	''' <summary>
	''' To be used for transfer of data between the underlying object 
	''' and <see cref="Solrato.S200.Control.ApplicationManagement.WizardBaseDialog"/>.  
	''' </summary>
	''' <param name="direction"></param>
	''' <returns>
	''' True if the <see cref="Solrato.S200.Control.ApplicationManagement.WizardBaseDialog"/>
	''' was successful in filling up the object (or the inverse) and false if not. 
	''' <para>
	''' To be seen as an addition to the <see cref="Solrato.S200.Control.ApplicationManagement.WizardBaseDialog"/>.  
	''' The <see cref="Solrato.S200.Control.ApplicationManagement.WizardBaseDialog"/> already does a lot of the
	''' work against the bag in and out.  The information provided by this
	''' function is less about why, but more about on if there were and
	''' failures that should be referred to the user right now.
	''' </para>
	''' </returns>
	''' <remarks>
	''' Make sure that this is mirrored by functionality in <see cref="VerifyAndBuild"/>.  
	''' Both these functions should cause any updates to the data or widgets in 
	''' this dialog.
	''' </remarks>
	''' --------------------------------------------------------------------------------
	Public Function BagIO(ByVal direction As BagIODirection) As Boolean Implements IWizardDialog.BagIO

		Dim runSettings As SystemPreparation
		runSettings = _runSettings.SystemPreparation

		If direction = BagIODirection.FromBag Then

			' From bag to widgets.

			BagIO = runSettings.BagIO(_wizardService, direction)
			_primeCheckBox.Checked = runSettings.Prime
			_normalizeCheckBox.Checked = runSettings.Normalize
			_analysisTemperatureTextBox.Text = runSettings.AnalysisTemperature.ToString()
			_rackTemperatureTextBox.Text = runSettings.RackTemperature.ToString
			_temperaturesGroupBox.Enabled = runSettings.TemperatureInputEnabled
		Else

			' From widgets to bag.

			runSettings.Prime = _primeCheckBox.Checked
			runSettings.Normalize = _normalizeCheckBox.Checked
			' When temperature input is disabled, the stored temperatures are never
			' overwritten. The group box is disabled to match.
			If runSettings.TemperatureInputEnabled Then
				Dim tempDouble As Double
				Dim tempInt32 As Integer

				' NumberStyles.Integer accepts only a sign, digits and surrounding white
				' space, so decimals and group separators are rejected. The current culture
				' matches the ToString used when filling the widgets.
				If Double.TryParse(_analysisTemperatureTextBox.Text, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, tempDouble) Then
					' The text is parsed as a Double so that digit strings beyond the Int32
					' range still parse, and it is clamped before CInt so the conversion
					' cannot overflow. For example, "99999999999" becomes 2147483647. If
					' parsing fails, such as for empty text or "21.5", the bag keeps its
					' previous value.
					tempInt32 = CInt(System.Math.Min(Integer.MaxValue, System.Math.Max(Integer.MinValue, tempDouble)))
					runSettings.AnalysisTemperature = tempInt32
				End If

				If Double.TryParse(_rackTemperatureTextBox.Text, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, tempDouble) Then
					tempInt32 = CInt(System.Math.Min(Integer.MaxValue, System.Math.Max(Integer.MinValue, tempDouble)))
					runSettings.RackTemperature = tempInt32
				End If
			End If

			' Going to the bag, the widgets are copied into the settings before the bag is
			' written. Coming from the bag, the order is reversed so the widgets show the
			' loaded values.
			BagIO = runSettings.BagIO(_wizardService, direction)
		End If

		runSettings = Nothing
	End Function
#End Region

#Region " Methods and functions in IWizardDialog "
	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Shows the dialog and returns the wizard navigation chosen by the user.
	''' </summary>
	''' <returns>
	''' Next if the user continued, Back if the user went back, otherwise Close.
	''' </returns>
	''' --------------------------------------------------------------------------------
	Public Function DoModal() As WizardReturnValue Implements IWizardDialog.DoModal
		Me.Icon = ControlSoftware.MainForm.Icon
		_wizardService.SetWizardPosition(Me)
		_wizardService.SetWizardCaption(Me)
		Me.InitializeControls()
		' Its return value is ignored here, so the dialog opens even if loading fails.
		BagIO(BagIODirection.FromBag)

		' Retry is the result set by the Back button. Any other result, including the window
		' close box, maps to Close.
		Select Case MyBase.ShowDialog(ControlSoftware.MainForm)
			Case DialogResult.OK
				Return WizardReturnValue.Next
			Case DialogResult.Retry
				Return WizardReturnValue.Back
			Case Else
				Return WizardReturnValue.Close
		End Select
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' This fucntion should carry out the
	''' functionality of the DoModal without showing a user-dialog.
	''' </summary>
	''' <param name="returnedErrorMessage">
	''' To be set if something goes while trying to carry out the step.  
	''' This text can e.g. be added and then handled by a log functionality, provided
	''' it is possible.
	''' </param>
	''' <returns>
	''' False if something went wrong.  The <see cref="returnedErrorMessage"/>
	''' should then have been set.
	''' <para>
	''' Otherwise True.
	''' </para>
	''' </returns>
	''' --------------------------------------------------------------------------------
	Public Function RunInvisible(ByRef returnedErrorMessage As String) As Boolean
		' Controls are initialised even though nothing is shown, because the bag is read
		' through the widgets.
		Me.InitializeControls()

		' A False result from loading is taken to mean the template has no system settings.
		If Not Me.BagIO(BagIODirection.FromBag) Then
			returnedErrorMessage = "The system settings is not defined in this template"
			Return False
		End If

		If Not Me.VerifyAndBuild(returnedErrorMessage) Then
			Return False
		End If

		Return True
	End Function

#End Region



	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Sizes of controls etc.
	''' </summary>
	''' --------------------------------------------------------------------------------
	Public Sub InitializeControls() Implements IWizardDialog.InitializeControls

		WizardService.SetupWizardButtonPositions(_buttonsPanel)

		' This must follow SetupWizardButtonPositions, because it reads the help button's
		' final position. The button sits 7 pixels to its right.
		Me._showCycleRunListButton.Top = Me._helpButton.Top
		Me._showCycleRunListButton.Left = Me._helpButton.Left + Me._helpButton.Width + 7
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' 	<para>
	''' 		"In a way the oposite to <see cref="BagIO"/>
	''' 	</para>
	''' 	<para>
	''' 		Verifies the data that the user has entered in the controls of the
	''' 		dialog.  The data is first verified and then copied to the underlying object.
	''' 	</para>
	''' 	<para>
	''' 		Only valid data will be copied.  If anything invalid is found a user message text
	''' 		is generated.  Any reference to offendingControl, if supplied,  will inform the 
	''' 		caller on this.
	''' 	</para>
	''' </summary>
	''' <param name="returnedErrorMessage">
	''' Error message to show the user.  Empty if no error.
	''' </param>
	''' <param name="offendingControl">
	''' The control to scroll to, select etc.
	''' </param>
	''' <returns>
	''' false if anything was invalid
	''' </returns>
	''' <remarks>
	'''   Make sure that this is mirrored by functionality in <see cref="BagIO"/>.  Both these functions should cause any updates to the data or widgets in this dialog.
	''' </remarks>
	''' --------------------------------------------------------------------------------
	Public Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean Implements IWizardDialog.VerifyAndBuild

		Try
			Dim runSettings As SystemPreparation
			Dim tempAnalysisTemp As Integer
			Dim tempRackTemp As Integer
			runSettings = _runSettings.SystemPreparation

			If runSettings.TemperatureInputEnabled Then
				' Both temperatures are verified before anything is written, so a failure here
				' leaves every setting in the bag unchanged.
				If Not runSettings.VerifyAnalysisTemperature(_analysisTemperatureTextBox.Text, tempAnalysisTemp, returnedErrorMessage) Then
					offendingControl = _analysisTemperatureTextBox
					Return False
				End If

				If Not runSettings.VerifyRackTemperature(_rackTemperatureTextBox.Text, tempRackTemp, returnedErrorMessage) Then
					offendingControl = _rackTemperatureTextBox
					Return False
				End If
			End If


			runSettings.Prime = _primeCheckBox.Checked
			runSettings.Normalize = _normalizeCheckBox.Checked
			If runSettings.TemperatureInputEnabled Then
				runSettings.AnalysisTemperature = tempAnalysisTemp
				runSettings.RackTemperature = tempRackTemp
			End If
			' This runs after the new values are stored, so it checks what was just entered.
			' If it fails, those values stay written and the analysis temperature box is
			' reported as the offending control.
			If Not runSettings.VerifyAndPrepareForRun(_mdlMethod, returnedErrorMessage) Then
				offendingControl = _analysisTemperatureTextBox
				Return False
			End If

			runSettings = Nothing


			Return True

		Catch ex As Exception
			' After an exception, the function returns False and leaves the offending control
			' unset.
			ControlSoftware.ShowExceptionMessage(ex)

		End Try

	End Function


	''' --------------------------------------------------------------------------------
	''' <summary>
	''' If user tries to cancel the dialog.  Typically used to prompt if user wants
	''' to save changes.
	''' </summary>
	''' <param name="e"></param>
	''' <remarks>
	''' </remarks>
	''' --------------------------------------------------------------------------------
	Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
		Try
			MyBase.OnClosing(e)

			' Cancel comes from the Close button, whose DialogResult is Cancel. The widgets
			' are copied to the bag first, so the prompt sees unsaved edits. Returning False
			' from the prompt keeps the dialog open.
			If MyBase.DialogResult = DialogResult.Cancel Then

				' The user has clicked on the close button.

				BagIO(BagIODirection.ToBag)
				If Not (_wizardService.CloseAndSaveChangesInTemplatePrompt(Me)) Then
					e.Cancel = True
				End If
			End If

			' The position is saved on every close, including Next and Back.
			_wizardService.SaveWizardPosition(Me)

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)

		End Try
	End Sub


	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Standard wizard navigation
	''' </summary>
	''' --------------------------------------------------------------------------------
	Private Sub _backButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _backButton.Click
		Try
			' Going back stores the widgets without verification. Temperature text that does
			' not parse is simply not applied.
			BagIO(BagIODirection.ToBag)
			MyBase.DialogResult = DialogResult.Retry

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)

		End Try
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Standard wizard navigation
	''' </summary>
	''' --------------------------------------------------------------------------------
	Private Sub _nextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _nextButton.Click
		Try
			Dim returnedError As String = Nothing
			Dim offendingControl As System.Windows.Forms.Control = Nothing
			If Not Me.VerifyAndBuild(returnedError, offendingControl) Then
				If Not offendingControl Is Nothing Then
					ControlSoftware.MessageBox(Me, returnedError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					offendingControl.Focus()
				End If
			Else
				' VerifyAndBuild has already stored the checked values. Writing to the bag
				' then persists them before the dialog returns OK.
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
				BagIO(BagIODirection.ToBag)
				MyBase.DialogResult = DialogResult.OK
			End If


		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)

		End Try
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Standard wizard configuration command.
	''' </summary>
	''' --------------------------------------------------------------------------------
	Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		Try
			If Me._showCyclerunList Is Nothing Then
				MyShowHelpTopic(Me, HelpTopics.SystemPreparation_NoRunList)
			Else
				MyShowHelpTopic(Me, HelpTopics.SystemPreparation)
			End If

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)

		End Try
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Shows the cycle run list.
	''' </summary>
	''' --------------------------------------------------------------------------------
	Private Sub _showCycleRunListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _showCycleRunListButton.Click
		Try
			Me._showCyclerunList.Invoke(Me, Me._wizardService)
		Catch ex As Exception
			ExceptionManager.Instance.ShowDialog(Me, ex)
		End Try

	End Sub

End Class
