' Collects a single integer flow value in a modal dialog, either for a new flow command or to edit
' an existing value. The shared methods build the dialog, and InitializeDialog seeds the text box
' with either the stored default or the current value. The OK handler validates the text through
' FlowCommand.ParseAndVerifyFlow, then stores the result in _flow and closes the dialog. The
' caller reads _flow after ShowDialog returns OK.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms

Public Class FlowDialogBox
    Inherits Windows.Forms.CloseableBaseForm

    Public Shared Function CreateNewCommand(ByVal parent As Form) As FlowCommand
        Using dlg As New FlowDialogBox()
        ' Create mode ignores the flow argument, so the text box starts from DefaultValues.Flow
        ' instead.
        dlg.InitializeDialog(True, 0)
        If dlg.ShowDialog(parent) = DialogResult.OK Then
            Return New FlowCommand(dlg._flow)
        Else
            Return Nothing
        End If
        End Using
    End Function

    Public Shared Function EditCommand(ByVal parent As Form, ByRef flow As Integer) As Boolean
        Using dlg As New FlowDialogBox()
        dlg.InitializeDialog(False, flow)
        If dlg.ShowDialog(parent) = DialogResult.OK Then
            ' The ByRef flow is overwritten only when the user confirms; on cancel it keeps its
            ' old value and False is returned.
            flow = dlg._flow
            Return True
        End If
        End Using
        Return False
    End Function

    Private _flow As Integer
    Private _createNew As Boolean = True

    Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal flow As Integer)
        _createNew = createNew
        If createNew Then
            Me._flowTextBox.Text = DefaultValues.Flow.ToString()
        Else
            Me._flowTextBox.Text = flow.ToString()
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    Private Sub _okButton_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
                                Handles _okButton.Click
        Try
            Dim flow As Integer
            Dim message As String = Nothing
            If FlowCommand.ParseAndVerifyFlow(Me._flowTextBox.Text, flow, message) Then
                Me._flow = flow
                ' Only a newly created command updates the default, so editing an existing command
                ' leaves the next new command's starting value unchanged.
                If (Me._createNew) Then
                    DefaultValues.Flow = Me._flow
                End If
                ' Setting DialogResult closes the modal dialog and makes ShowDialog return OK to
                ' the shared caller.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' On invalid input the dialog stays open and focus returns to the text box so the
                ' user can correct the value.
                ControlSoftware.MessageBox(Me, message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me._flowTextBox.Focus()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.FlowDialogBox)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
