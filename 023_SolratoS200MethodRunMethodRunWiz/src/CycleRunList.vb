Imports System.ComponentModel
Imports Solrato.ExceptionManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.WizardsUtil

''' <summary>
''' The cycle run list as a step of the wizard: 027's CycleRunDialog with Back (Retry) and
''' Next (OK) added to its buttons; Close gives Cancel and the save prompt of the other steps.
''' </summary>
Friend Class CycleRunList
    Inherits CycleRunDialog

    Private WithEvents _backButton As New Button
    Private WithEvents _nextButton As New Button
    Private _wizardService As WizardService
    Private _saveMethod As WizMain.SaveBagDelegate

    Friend Sub New(ByVal wizardService As WizardService, ByVal saveMethod As WizMain.SaveBagDelegate)
        MyBase.New(wizardService)
        _wizardService = wizardService
        _saveMethod = saveMethod

        _backButton.Name = "_backButton"
        _backButton.Text = "< &Back"
        _backButton.DialogResult = DialogResult.Retry
        _nextButton.Name = "_nextButton"
        _nextButton.Text = "&Next >"
        _nextButton.DialogResult = DialogResult.OK
        _buttonsPanel.Controls.AddRange(New Button() {_backButton, _nextButton})
        AcceptButton = _nextButton
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
            Icon = ControlSoftware.MainForm.Icon
            ' The list may be narrower than the buttons need (Mono does not apply MinimumSize here).
            Size = New Size(System.Math.Max(Width, MinimumSize.Width), System.Math.Max(Height, MinimumSize.Height))
            _wizardService.SetWizardCaption(Me)
            WizardService.SetupWizardButtonPositions(_buttonsPanel)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            _wizardService.SaveWizardPosition(Me)
            If DialogResult = DialogResult.Cancel Then
                _saveMethod.Invoke()
                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
