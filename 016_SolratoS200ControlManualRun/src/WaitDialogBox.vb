' Shows a modal dialog that collects a wait time, either to create a new wait command or to edit
' an existing value. The shared entry points build the dialog, fill its text box through
' InitializeDialog, and read the parsed _waitTime only when the dialog returns OK. The OK handler
' verifies the text and keeps the dialog open on bad input.
Imports Solrato.Windows.Forms
Imports Solrato.Environment
Imports Solrato.S200.Control.ApplicationManagement

Partial Public Class WaitDialogBox
    Inherits CloseableBaseForm

    ''' <summary>
    ''' Returns Nothing on cancel; the 0 passed is ignored because create mode fills the box from
    ''' DefaultValues.WaitTime.
    ''' </summary>
    Public Shared Function CreateNewCommand(ByVal parent As Form) As WaitCommand
        Using dialog As New WaitDialogBox()
            dialog.InitializeDialog(True, 0)
            If (dialog.ShowDialog(parent) = DialogResult.OK) Then
                Return New WaitCommand(dialog._waitTime)
            Else
                Return Nothing
            End If
        End Using
    End Function
    ''' <summary>
    ''' waitTime is overwritten only on OK; on cancel it keeps the caller's value and the result is
    ''' False.
    ''' </summary>
    Public Shared Function EditCommand(ByVal parent As Form, ByRef waitTime As Integer) As Boolean
        Using dialog As New WaitDialogBox()
            dialog.InitializeDialog(False, waitTime)
            If (dialog.ShowDialog(parent) = DialogResult.OK) Then
                waitTime = dialog._waitTime
                Return True
            End If
        End Using
        Return False
    End Function

    Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal waitTime As Integer)
        Me._createNew = createNew
        If createNew Then
            Me._waitTextBox.Text = DefaultValues.WaitTime.ToString
        Else
            Me._waitTextBox.Text = waitTime.ToString
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Filled by ParseAndVerifyWaitTime in the OK handler and read by the shared methods after the
    ''' dialog closes.
    ''' </summary>
    Private _waitTime As Integer
    Private _createNew As Boolean

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            Dim message As String = Nothing
            If (WaitCommand.ParseAndVerifyWaitTime(Me._waitTextBox.Text, Me._waitTime, message) = False) Then
                ControlSoftware.MessageBox(Me, message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me._waitTextBox.Focus()
                ' DialogResult stays unset here, so the dialog remains open for correction.
                Return
            End If
            ' Only a new command updates the stored default, so the next new command starts from
            ' this value while edits leave it alone.
            If Me._createNew Then
                DefaultValues.WaitTime = Me._waitTime
            End If
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.WaitDialogBox)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
