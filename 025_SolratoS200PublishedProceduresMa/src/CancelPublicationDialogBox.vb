' Shows a modal dialog that asks for a required comment and a user name before a publication is
' cancelled. Callers go through the shared DoModal, which fills the user field with the logged-in
' Windows user and centres the dialog on the parent. It copies the trimmed comment and the user
' name back through the ByRef parameters only when the result is OK. The OK handler closes the
' dialog only after Verify accepts the comment, and each handler sends exceptions to the shared
' exception dialog.
Imports System.Windows.Forms

Friend Class CancelPublicationDialogBox

    ''' <summary>
    ''' Private, so instances are created only inside DoModal.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    Friend Overloads Shared Function DoModal(ByVal parent As Form, _
                                      ByRef comment As String, _
                                      ByRef userName As String) As DialogResult
        Try
            Using dlg As New CancelPublicationDialogBox
            dlg._userTextBox.Text = Environment.UserName
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.ShowDialog(parent)
            ' On cancel, comment and userName keep whatever values the caller passed in.
            If (dlg.DialogResult = DialogResult.OK) Then
                comment = dlg._commentTextBox.Text.Trim
                userName = dlg._userTextBox.Text
            End If
            Return dlg.DialogResult
            End Using
        Catch e As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(parent, e)
        End Try
    End Function
    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' Leaving DialogResult unset keeps the modal dialog open so the user can correct the
            ' comment.
            If Not Verify() Then Return
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Function Verify() As Boolean
        ' A comment made only of spaces counts as empty after Trim.
        If _commentTextBox.Text.Trim.Length = 0 Then
            _commentTextBox.Focus()
            _commentTextBox.SelectAll()
            MessageManagement.MessageManager.Instance.ShowDialog(Me, New MessageManagement.Message( _
                "Enter a comment", _
                "Solrato", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, _
                MessageBoxDefaultButton.Button1, _
                ""))
            Return False
        End If
        Return True
    End Function

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.CancelPublication)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
End Class
