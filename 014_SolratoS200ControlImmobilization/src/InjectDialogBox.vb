' Modal editor for an InjectCommand. InitializeDialog must be called before the dialog is shown:
' it fills the boxes from the command, or with defaults, and shows either the Add or the OK
' button. Either button runs the same handler, which validates all fields and copies them into the
' command only when every check passes. It then sets DialogResult to OK, which closes the dialog.
Option Strict On
Option Explicit On 

Imports Solrato.S200.Control.ApplicationManagement

Imports System.Windows.Forms


Friend Class InjectDialogBox

	Private _injectCommand As InjectCommand

	' Initialize dialog box as add or edit mode
	Public Sub InitializeDialog(ByVal inject As InjectCommand, ByVal edit As Boolean)
		' If inject is null default values are used
		If inject Is Nothing Then
			_solutionTextBox.Text = ""
			_contactTimeTextBox.Text = InjectSupport.DEFAULT_CONTACTTIME.ToString()
			_flowRateTextBox.Text = FlowSupport.DEFAULT_FLOW.ToString()
		Else
			_solutionTextBox.Text = inject.SolutionName
			_contactTimeTextBox.Text = inject.ContactTime.ToString()
			_flowRateTextBox.Text = inject.FlowRate.ToString()
		End If

		_solutionTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH
		' Limits typing to 5 digits for contact time (up to 99999) and 3 for flow (up to 999);
		' range checks happen on confirm.
		_contactTimeTextBox.MaxLength = 5
		_flowRateTextBox.MaxLength = 3

		_injectCommand = inject

		' Set dialog type

		If edit Then
			_addButton.Visible = False
			Me.AcceptButton = _okButton
		Else
			_okButton.Visible = False
			Me.AcceptButton = _addButton
		End If
	End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Checks solution, flow and contact time in that order, because contact time is checked
	''' against the parsed flow. On the first failure it shows the message, focuses that box and
	''' returns False, leaving the command untouched.
	''' </summary>
	Private Function VerifyAndFetchSettings(ByVal inject As InjectCommand) As Boolean

		Dim solutionName As String
		Dim flow As Integer
		Dim contactTime As Integer
		Dim errorText As String = Nothing

		solutionName = _solutionTextBox.Text.Trim()
		If VerifySolutionName(solutionName, "Solution", solutionName, errorText) = False Then
			ControlSoftware.MessageBox(Me, errorText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_solutionTextBox.Focus()
			Return False
		End If

		If FlowSupport.ParseAndVerifyFlow(_flowRateTextBox.Text, flow, errorText) = False Then
			ControlSoftware.MessageBox(Me, errorText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_flowRateTextBox.Focus()
			Return False
		End If

		If InjectSupport.ParseAndVerifyContactTime(_contactTimeTextBox.Text, flow, contactTime, errorText) = False Then
			ControlSoftware.MessageBox(Me, errorText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_contactTimeTextBox.Focus()
			Return False
		End If

		' OK

		inject.SolutionName = solutionName
		inject.ContactTime = contactTime
		inject.FlowRate = flow

		Return True
	End Function

	Private Sub CommonAddOrOkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _addButton.Click, _okButton.Click

		Try
			If _injectCommand Is Nothing Then
				_injectCommand = New InjectCommand
			End If

			If VerifyAndFetchSettings(_injectCommand) = False Then
				' The dialog stays open so the user can correct the focused field.
				Exit Sub
			End If

			Me.DialogResult = DialogResult.OK
		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try

	End Sub

	Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		Try
			MyShowHelpTopic(Me, HelpTopics.InjectCommand)
		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try
	End Sub
End Class
