Imports ProblemReportShared

''' <summary>
''' Main form of the problem report program: hosts the wizard and closes when the wizard ends.
''' The command-line arguments name external files whose contents go into the report.
''' </summary>
Public Class ProblemReportForm
    Inherits Form

    Private WithEvents _wizardContext As WizardContext

    Public Sub New()
        _wizardContext = New WizardContext()
        _wizardContext.ExternalFiles = My.Application.CommandLineArgs.ToArray()
        _wizardContext.Dock = DockStyle.Fill
        Me.ClientSize = _wizardContext.Size
        Me.Controls.Add(_wizardContext)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = Utils.ConfigurationItems.FormHeaderText
        Me.Icon = Utils.ApplicationIcon
    End Sub

    Private Sub _wizardContext_WizardCloseEvent(ByVal sender As Object, ByVal e As WizCloseEventArgs) Handles _wizardContext.WizardCloseEvent
        If e.CloseEventType = WizCloseEventType.WIZARD_CANCELLED AndAlso _wizardContext.IsWizardInfoChanged AndAlso _
            MessageBox.Show(Me, "The problem report has not been saved. Quit the wizard anyway?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If
        Me.Close()
    End Sub

End Class
