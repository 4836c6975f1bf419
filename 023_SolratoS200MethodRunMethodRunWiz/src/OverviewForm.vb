' Shows an Overview control filling Panel1 inside a dialog that closes with Abort from its close
' button. The help button opens the "MethodRun_Overview" topic. On load, the form takes the main
' form's icon and lets the wizard service set its caption. Each handler catches exceptions and
' shows them through ExceptionManager, so no error escapes to the caller.
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.ExceptionManagement
Imports Solrato.Help
Public Class OverviewForm

    Private _overview As Overview
    Private _wizardService As WizardService

    Public Sub New(ByVal wizardService As WizardService)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _wizardService = wizardService
        ' Runs after InitializeComponent because it adds the control to Panel1, which the designer
        ' code creates.
        Initialize()
    End Sub

    Private Sub Initialize()
        Try
            _overview = New Overview
            Panel1.Controls.Add(_overview)
            ' Fill docking makes the Overview resize with Panel1 instead of keeping its own size.
            _overview.Dock = System.Windows.Forms.DockStyle.Fill
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            ' Abort is the only result this form sets, so a modal caller sees Abort when the user
            ' leaves through this button.
            DialogResult = DialogResult.Abort
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodRun_Overview")
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            ' The base call raises the Load event first, and then the icon and caption are
            ' applied.
            MyBase.OnLoad(e)
            Icon = ControlSoftware.MainForm.Icon
            _wizardService.SetWizardCaption(Me)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
