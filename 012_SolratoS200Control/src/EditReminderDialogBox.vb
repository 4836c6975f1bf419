' Lets the user edit an existing reminder or create a new one in a modal dialog. Each shared
' DoModal overload builds the dialog and calls InitializeDialog to fill the controls from a
' ScheduleItem. The OK and test buttons both run FetchCurrentSettings, which validates the fields
' into a fresh ScheduleItem. OK then copies that into the item held in _item, while the test
' button only shows the formatted prompt and saves nothing.
#Region " Imports "

Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Solrato.Windows.Forms

#End Region

Partial Public Class EditReminderDialogBox
	Inherits CloseableBaseForm
	

#Region " Private members "

	''' <summary>
	''' Item the dialog edits; OK copies the validated settings onto it, and the add overload
	''' returns it.
	''' </summary>
	Private _item As ScheduleItem
	''' <summary>
	''' True only when opened by the add overload; it blanks fields on load and enables the
	''' duplicate-name check on OK.
	''' </summary>
	Private _addAsNew As Boolean

#End Region

#Region " Properties "

#End Region

#Region " Methods "

	''' <summary>
	''' Edit overload: returns True on OK, after the passed item has received the new settings.
	''' </summary>
	Public Shared Function DoModal(ByVal parent As Form, ByVal item As ScheduleItem) As Boolean
		Using editDlgBox As New EditReminderDialogBox()
			editDlgBox.InitializeDialog(item, False)

			Return (editDlgBox.ShowDialog(parent) = DialogResult.OK)
		End Using
	End Function

	''' <summary>
	''' Add overload: returns the filled item on OK, or Nothing on cancel.
	''' </summary>
	Public Shared Function DoModal(ByVal parent As Form) As ScheduleItem
		Using editDlgBox As New EditReminderDialogBox()
			editDlgBox.InitializeDialog(New ScheduleItem(), True)

			If editDlgBox.ShowDialog(parent) = DialogResult.OK Then
				Return editDlgBox._item
			Else
				Return Nothing
			End If
		End Using


	End Function

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Private Sub InitializeDialog(ByVal item As ScheduleItem, ByVal addAsNew As Boolean)
		Me.Icon = mainForm_gb.Icon

		_addAsNew = addAsNew

		_nameTextBox.Text = item.Name
		_nameTextBox.MaxLength = 64

		_intervalTextBox.Text = item.RunInterval.ToString
		' Every IntervalUnit name is listed, so a selected entry always parses back with
		' Enum.Parse in FetchCurrentSettings.
		For Each interval As String In [Enum].GetNames(GetType(ScheduleItem.IntervalUnit))
			_intervalComboBox.Items.Add(interval)
			If interval.Equals(item.RunIntervalUnit.ToString) Then
				_intervalComboBox.SelectedItem = interval
			End If
		Next

		' A value the control rejects is ignored, leaving the control's own value.
		Try
			_promptIntervalNumericUpDown.Value = item.PromptIntervalInDays
		Catch ex As Exception
		End Try

		' Interval number and prompt text still come from the new ScheduleItem; only name, unit
		' and prompt interval (7) are reset.
		If addAsNew Then
			_nameTextBox.Text = ""
			_intervalComboBox.Text = ""
			_promptIntervalNumericUpDown.Value = 7
		End If


		_variableComboBox.Items.Add("$(ElapsedTime)")
		_variableComboBox.Items.Add("$(RunDate)")
		_variableComboBox.SelectedIndex = 0

		' Literal \n or \N in the stored prompt shows as a line break; the text is saved back as
		' typed.
		Dim promptText As String = item.Prompt
		promptText = promptText.Replace("\n", vbCrLf)
		promptText = promptText.Replace("\N", vbCrLf)
		_promptTextBox.Text = promptText
		
		_item = item
	End Sub

	''' <summary>
	''' While the prompt has focus, Enter adds a new line instead of pressing OK; LostFocus restores
	''' OK as the accept button.
	''' </summary>
	Private Sub _promptTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _promptTextBox.GotFocus
		Try
			_promptTextBox.AcceptsReturn = True
			Me.AcceptButton = Nothing
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _promptTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _promptTextBox.LostFocus
		Try
			_promptTextBox.AcceptsReturn = False
			Me.AcceptButton = _okButton
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _insertButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _insertButton.Click
		Try
			' Replaces the selected prompt text, or inserts at the caret if nothing is selected.
			_promptTextBox.SelectedText = _variableComboBox.SelectedItem.ToString
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' On failure, shows a message, focuses the bad control and returns False; newItem is then
	''' partly filled and callers ignore it.
	''' </summary>
	Private Function FetchCurrentSettings(ByRef newItem As ScheduleItem) As Boolean
		newItem = New ScheduleItem
		Dim str As String

		str = _nameTextBox.Text.Trim()
		' Empty names after trimming and names with square brackets are refused.
		If str.IndexOfAny("[]".ToCharArray()) >= 0 OrElse str.Length = 0 Then
			MyMessageBox.Show(MessageResourceId.InvalidReminderName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_nameTextBox.Focus()
			_nameTextBox.SelectAll()
			Return False
		End If
		newItem.Name = str

		str = _intervalTextBox.Text
		Dim interval As Double
		' Integer style refuses "2.5"; "0" or "2001" fail the range; "12" passes and is stored as
		' 12.
		If Double.TryParse(str, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.CurrentInfo, interval) = False OrElse interval < 1 OrElse interval > 2000 Then
			MyMessageBox.Show(TwoParameterMessageResourceId.InvalidReminderInterval, 1.0, 2000.0, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_intervalTextBox.Focus()
			_intervalTextBox.SelectAll()
			Return False
		End If
		newItem.RunInterval = CInt(interval)

		' A missing unit reuses the interval-range message.
		If _intervalComboBox.SelectedItem Is Nothing Then
			MyMessageBox.Show(TwoParameterMessageResourceId.InvalidReminderInterval, 1.0, 2000.0, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_intervalComboBox.Focus()
			Return False
		End If
		newItem.RunIntervalUnit = CType([Enum].Parse(GetType(ScheduleItem.IntervalUnit), _intervalComboBox.SelectedItem.ToString), ScheduleItem.IntervalUnit)

		str = _promptTextBox.Text
		If str = "" Then
			MyMessageBox.Show(MessageResourceId.InvalidReminderPromptText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			_promptTextBox.Focus()
			_promptTextBox.SelectAll()
			Return False
		End If
		newItem.Prompt = str

		newItem.PromptIntervalInDays = Convert.ToInt32(_promptIntervalNumericUpDown.Value)

		newItem.UserReminder = True

		Return True
	End Function

	Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click
		Dim newItem As ScheduleItem = Nothing
		Try
			If Not FetchCurrentSettings(newItem) Then Exit Sub

			' Case-insensitive name check against Schedule.ServiceReminders, done only when
			' adding.
			If _addAsNew Then
				For Each item As ScheduleItem In Schedule.ServiceReminders
					If String.Compare(item.Name, newItem.Name, True) = 0 Then
						MyMessageBox.Show(MessageResourceId.ReminderNameAlreadyUsed, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						_nameTextBox.Focus()
						_nameTextBox.SelectAll()
						Exit Sub
					End If
				Next
			End If

			' Copying into _item keeps the caller's reference valid instead of replacing it.
			_item.CopySettingsFrom(newItem)

			Me.DialogResult = DialogResult.OK
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _testButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _testButton.Click
		Dim newItem As ScheduleItem = Nothing
		Try
			If Not FetchCurrentSettings(newItem) Then Exit Sub
			' Runs on the unsaved copy, so _item stays unchanged during a test.
			newItem.IsItTimeForReminder()
			MessageDialogBox.CustomMessageBox(Me, newItem.GetFormattedPromptText, MyMessageBox.GetButtonString(ButtonResourceId.OK), MessageBoxIcon.Information, 0, 0, 0, MessageDialogBoxStyles.LeftAligned Or MessageDialogBoxStyles.OnlineOnly, Nothing)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub


#End Region

End Class
