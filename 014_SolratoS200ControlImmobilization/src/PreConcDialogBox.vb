' Modal dialog that confirms adding or editing a pre-concentration step. InitializeDialog must run
' before the dialog is shown so that the right button is visible and bound to Enter. Add and OK
' share one handler, which closes the dialog with OK. Errors in that handler or in Help are shown
' to the user instead of propagating.
Option Strict On
Option Explicit On 

Imports Solrato.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement

Friend Class PreConcDialogBox
    Inherits CloseableBaseForm

    Private _preConcCommand As PreConcCommand

    Public Sub InitializeDialog(ByVal preConc As PreConcCommand, ByVal edit As Boolean)
        _preConcCommand = preConc

        ' In edit mode, Add is hidden and OK responds to Enter; adding does the reverse.
        If edit Then
            _addButton.Visible = False
            AcceptButton = _okButton
        Else
            _okButton.Visible = False
            AcceptButton = _addButton
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        
    End Sub

    Private Function VerifyAndFetchSettings(ByVal preConc As PreConcCommand) As Boolean

        Return True
    End Function

    Private Sub CommonAddOrOkButton_Click( _
                        ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) _
                Handles _addButton.Click, _okButton.Click
        Try
            ' Creates a command when the dialog was shown without one.
            If _preConcCommand Is Nothing Then
                _preConcCommand = New PreConcCommand
            End If

            If Not VerifyAndFetchSettings(_preConcCommand) Then
                Return
            End If

            ' Setting DialogResult closes the modal dialog, so ShowDialog returns OK to the
            ' command.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.PreConcCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class   'PreConcDialogBox
