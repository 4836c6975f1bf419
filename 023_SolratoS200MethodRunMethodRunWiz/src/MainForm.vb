' Provides a modal wizard form for editing a method template. A left button panel switches the
' work area between five editor views, and Save, Save As, Run and Close buttons persist or end the
' session. The constructor stores the wizard service and save delegate, then calls Initialize to
' build the starting view; OnLoad builds that view again and highlights its button once the form
' loads. Every view change goes through SetView, which creates a new control, disposes the old
' ones and moves the arrow image beside the matching button. Both save buttons, and a close with
' Cancel, run the save delegate before calling the wizard service; the Cancel close then shows a
' prompt that can keep the form open.
Option Explicit On 
Option Strict On

Imports Solrato.ExceptionManagement
Imports Solrato.Framework.DesignGuidelines.UI
Imports Solrato.Help
Imports Solrato.MethodRun.Designer
Imports Solrato.S200
Imports Solrato.S200.MainForm
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.InstrumentManagement

Public Class MainForm

    ''' <summary>
    ''' Each value maps to one navigation button, one view control and one help topic, each chosen
    ''' by Select Case in SetView, GetButtonFromSelectedView and the help handler.
    ''' </summary>
    Public Enum SelectedView
        Overview
        MethodSettingsView
        BlocksView
        CyclesView
        VerificationView
    End Enum

    ''' <summary>
    ''' Holds the view last passed to SetView; OnLoad rebuilds from it and the help button picks its
    ''' topic from it.
    ''' </summary>
    Dim _selectedView As SelectedView

    Private _wizardService As WizardService

    ''' <summary>
    ''' Invoked with no arguments before each template save and before the save prompt on a Cancel
    ''' close.
    ''' </summary>
    Private _saveMethod As WizMain.SaveBagDelegate

    Friend Sub New(ByVal defaultView As SelectedView, ByVal wizardService As WizardService, ByVal saveMethod As WizMain.SaveBagDelegate)

        MyBase.New()

        InitializeComponent()

        _wizardService = wizardService
        _saveMethod = saveMethod

        Initialize(defaultView)

    End Sub

#Region " Main Form"


    Public ReadOnly Property GetCurrentView() As SelectedView
        Get
            Return _selectedView
        End Get
    End Property


    ''' <summary>
    ''' Called from the constructor, so SetView builds a view here that OnLoad later replaces with a
    ''' fresh instance. The form is sizable and maximizable but cannot be minimized.
    ''' </summary>
    Protected Sub Initialize(ByVal defaultView As SelectedView)

        Try
            SetView(defaultView)
            HighlightCurrentButton()

            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Me.MaximizeBox = True
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' A new control instance is built on every call, so anything held only in the previous view
    ''' control is gone after a switch. Any exception, including one from building the overview
    ''' text, is shown in a dialog, and the panel keeps its old content if the failure comes before
    ''' the removal loop.
    ''' </summary>
    Private Sub SetView(ByVal view As SelectedView)

        Try

            Dim newControl As System.Windows.Forms.Control = Nothing

            _selectedView = view

            Select Case _selectedView

                Case SelectedView.Overview

                    _buttonArrowImage.Top = _overviewButton.Top
                    ' The detection text is read once, when this view is created, so reselecting
                    ' Overview is what refreshes it.
                    newControl = New Overview(GetGeneralSettingsDetectionText())

                Case SelectedView.MethodSettingsView

                    _buttonArrowImage.Top = _methodSettingsButton.Top
                    Dim mSettingsView As New MethodSettingsView
                    ' The settings view gets a new GeneralDetectionSettings instance as its
                    ' detector selector control, with the selector made visible.
                    Dim detSett As New GeneralDetectionSettings
                    mSettingsView.ShowDetectorSelector = True
                    mSettingsView.SetDetectorSelectorControl(detSett)
                    newControl = mSettingsView


                Case SelectedView.CyclesView

                    _buttonArrowImage.Top = _defineCyclesButton.Top
                    newControl = New CycleDefinitionView()

                Case SelectedView.BlocksView

                    _buttonArrowImage.Top = _defineBlocksButton.Top
                    newControl = New BlockDefinitionView()

                Case SelectedView.VerificationView

                    _buttonArrowImage.Top = _verificationButton.Top
                    newControl = New ValidatingView()

            End Select


            ' Old views are disposed, not just detached, so each switch releases the control it
            ' replaces.
            For Each control As System.Windows.Forms.Control In _workAreaPanel.Controls
                _workAreaPanel.Controls.Remove(control)
                control.Dispose()
            Next
            _workAreaPanel.Controls.Clear()
            _workAreaPanel.Controls.Add(newControl)
            ' Docking to Fill makes the new view take the whole work area and resize with the
            ' form.
            newControl.Dock = DockStyle.Fill

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try


    End Sub


    ''' <summary>
    ''' Select moves focus to the current view's button; GetButtonFromSelectedView returns Nothing
    ''' for a value with no case, so the call would then throw.
    ''' </summary>
    Private Sub HighlightCurrentButton()

        GetButtonFromSelectedView(_selectedView).Select()

    End Sub

    Private Function GetButtonFromSelectedView(ByVal view As SelectedView) As Button

        Dim button As Button = Nothing

        Select Case view
            Case SelectedView.Overview
                button = _overviewButton
            Case SelectedView.MethodSettingsView
                button = _methodSettingsButton
            Case SelectedView.BlocksView
                button = _defineBlocksButton
            Case SelectedView.CyclesView
                button = _defineCyclesButton
            Case SelectedView.VerificationView
                button = _verificationButton
        End Select

        Return button

    End Function
    ''' <summary>
    ''' Looks up the value named "Detection" on the MethodManager singleton's detection adapter and
    ''' casts it to StaticSetValue; a value of another type makes CType throw. For a stored value of
    ''' "X" the result is "Detection = X".
    ''' </summary>
    Private Function GetGeneralSettingsDetectionText() As String
        Dim DetStaticValue As Solrato.MethodRun.Model.StaticSetValue
        DetStaticValue = CType(Solrato.MethodRun.Model.MethodManager.Instance.GetDetectionAdapter.GetDetectionValue("Detection").Value, Solrato.MethodRun.Model.StaticSetValue)
        Return "Detection = " + DetStaticValue.Value
    End Function

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, which runs OnClosing and its save prompt.
    ''' </summary>
    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a message, but only the Boolean from VerifyMethod in run mode is returned; the
    ''' message is discarded.
    ''' </summary>
    Private Function VerifyMethodRunMode() As Boolean

        Dim verificationMessage As New System.Text.StringBuilder
        Return Solrato.MethodRun.Model.MethodManager.Instance.VerifyMethod(verificationMessage, Solrato.MethodRun.Model.VerificationMode.runMode)

    End Function

    ''' <summary>
    ''' Same check as VerifyMethodRunMode, but in template mode.
    ''' </summary>
    Private Function VerifyMethodTemplatemode() As Boolean

        Dim verificationMessage As New System.Text.StringBuilder
        Return Solrato.MethodRun.Model.MethodManager.Instance.VerifyMethod(verificationMessage, Solrato.MethodRun.Model.VerificationMode.templateMode)

    End Function

    ''' <summary>
    ''' Abort, unlike Cancel, makes OnClosing skip the save prompt.
    ''' </summary>
    Public Sub CloseApplication()
        Me.DialogResult = DialogResult.Abort
    End Sub

    ''' <summary>
    ''' Closes with Abort exactly like CloseApplication.
    ''' </summary>
    Public Sub CloseApplicationDialog(ByVal parent As Form)
        Me.DialogResult = DialogResult.Abort
    End Sub

    ''' <summary>
    ''' Shows the form modally and returns OK after Run, Abort after CloseApplication, or Cancel
    ''' after Close or the title bar's close box, which both pass through the save prompt.
    ''' </summary>
    Public Function ShowWizardForm(ByVal parent As Form) As DialogResult
        Return Me.ShowDialog(parent)
    End Function

#End Region


#Region "Panel Buttons"

    Private Sub _overviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _overviewButton.Click
        Try
            SetView(MainForm.SelectedView.Overview)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _methodSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _methodSettingsButton.Click
        Try
            SetView(MainForm.SelectedView.MethodSettingsView)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _defineCyclesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _defineCyclesButton.Click
        Try
            SetView(MainForm.SelectedView.CyclesView)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _defineBlocksButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _defineBlocksButton.Click
        Try
            SetView(MainForm.SelectedView.BlocksView)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _verificationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _verificationButton.Click
        Try
            SetView(MainForm.SelectedView.VerificationView)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

#Region "Action Buttons"

    ''' <summary>
    ''' The delegate runs before SaveTemplate; if it throws, no template save is attempted.
    ''' </summary>
    Private Sub _saveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveButton.Click
        Try
            _saveMethod.Invoke()
            _wizardService.SaveTemplate(Me)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The caption is set again after SaveTemplateAs.
    ''' </summary>
    Private Sub _saveAsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveAsButton.Click
        Try
            _saveMethod.Invoke()
            _wizardService.SaveTemplateAs(Me)
            _wizardService.SetWizardCaption(Me)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Run only closes the form with OK; this handler calls neither verification function.
    ''' </summary>
    Private Sub _runButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _runButton.Click
        Try
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

#Region "Common handling"

    ''' <summary>
    ''' Takes the icon from the application's main form, sets the caption and lays out the wizard
    ''' buttons through the WizardService type itself, then rebuilds and highlights the view chosen
    ''' at construction.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try
            Me.Icon = ControlSoftware.MainForm.Icon
            _wizardService.SetWizardCaption(Me)
            WizardService.SetupWizardButtonPositions(_buttonsPanel)

            SetView(_selectedView)
            HighlightCurrentButton()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only a Cancel result triggers the prompt; when CloseAndSaveChangesInTemplatePrompt returns
    ''' False, e.Cancel keeps the form open. OK and Abort close without it.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            If Me.DialogResult = DialogResult.Cancel Then
                _saveMethod.Invoke()
                If (Not (_wizardService.CloseAndSaveChangesInTemplatePrompt(Me))) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

#End Region

#Region "Help Display"

    ''' <summary>
    ''' The topic follows _selectedView; Case Else opens the general help for any value outside the
    ''' enum.
    ''' </summary>
    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click

        Try
            Select Case _selectedView
                Case MainForm.SelectedView.Overview
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Overview")

                Case MainForm.SelectedView.MethodSettingsView
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_General_Settings")

                Case MainForm.SelectedView.BlocksView
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Assay_Steps")

                Case MainForm.SelectedView.CyclesView
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Cycle_Types")

                Case MainForm.SelectedView.VerificationView
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Verification")

                Case Else
                    HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_General_help")

            End Select
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

#End Region

    Private Sub _buttonsPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _buttonsPanel.MouseDown

    End Sub

End Class
