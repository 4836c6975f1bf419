' Modal editor for notebook text: DoModal loads the caller's string into the text box, shows the
' dialog centred over its parent and writes the edited text back only on OK.
Partial Public Class NotebookDialogBox

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Public Shared Function DoModal(ByVal parent As Form, ByRef notebookText As String) As DialogResult
		Using dialogBox As New NotebookDialogBox
		dialogBox._notebookTextBox.Text = notebookText
		dialogBox._notebookTextBox.Select(0, 0)
		dialogBox.Icon = parent.Icon
		dialogBox.StartPosition = FormStartPosition.CenterParent
		dialogBox.ShowDialog(parent)
		' Any other result leaves the ByRef string unchanged.
		If dialogBox.DialogResult = DialogResult.OK Then
			notebookText = dialogBox._notebookTextBox.Text
		End If

		Return dialogBox.DialogResult
		End Using
	End Function

	Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		' Errors from opening help are shown in a dialog instead of leaving the click handler.
		Try
			[Global].MyShowHelpTopic(Me, HelpTopics.Notebook)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub
End Class
