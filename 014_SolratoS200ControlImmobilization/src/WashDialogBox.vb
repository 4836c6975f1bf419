' Collects the solution name for a wash command, either for a new command or to edit an existing
' one. Call InitializeDialog before showing it: it fills the text box, caps its length, keeps the
' command and picks which of the Add or OK buttons is shown and answers Enter. Both buttons share
' one handler that trims and checks the name, stores it in the kept command and sets the dialog
' result to OK only when the check passes.
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Windows.Forms

Friend Class WashDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Private _washCommand As WashCommand

    Public Sub InitializeDialog(ByVal wash As WashCommand, ByVal edit As Boolean)
        If (wash Is Nothing) Then
            Me._solutionTextBox.Text = ""
        Else
            Me._solutionTextBox.Text = wash.SolutionName
        End If
        Me._solutionTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH
        Me._washCommand = wash

        ' add or edit mode
        If (edit) Then
            Me._addButton.Visible = False
            Me.AcceptButton = _okButton
        Else ' add mode
            Me._okButton.Visible = False
            Me.AcceptButton = _addButton
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Function VerifyAndFetchSettings(ByVal wash As WashCommand) As Boolean
        Dim errString As String = Nothing
        Dim solutionString As String

        ' Verify solution name
        solutionString = Me._solutionTextBox.Text.Trim
        ' On a failed check the user sees the error text, focus goes back to the text box, and the
        ' command keeps its old name.
        If Not VerifySolutionName(solutionString, "Solution", solutionString, errString) Then
            ControlSoftware.MessageBox(Me, errString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me._solutionTextBox.Focus()
            Return False
        End If

        wash.SolutionName = solutionString
        Return True
    End Function

    Private Sub CommonAddOrOkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles _addButton.Click, _okButton.Click
        Try
            ' With no command passed in, one is created and kept, so a second click after a failed
            ' check reuses it.
            If _washCommand Is Nothing Then Me._washCommand = New WashCommand()
            If Not Me.VerifyAndFetchSettings(Me._washCommand) Then Exit Sub

            ' Set dialog result to OK so user code knows the dialog was accepted
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' Errors show a message and leave the dialog result unset.
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.WashCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
