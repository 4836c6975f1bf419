' Modal dialog that lets the user choose standby, shutdown or terminate when leaving the control
' software. Each radio button's Tag holds an option, and the option picks the help text and
' decides whether the Next or the Exit button is shown. Pressing either button records the choice,
' freezes the UI, closes the dialog with OK and starts a short timer. The timer tick then runs the
' chosen action after the dialog has gone: standby closes the main form after a query, shutdown
' starts a wizard tool whose WizardClosed event decides whether to close, and terminate closes the
' instrument down before closing. Connection events enable the buttons only while the instrument
' is Ready.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO

Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms
Imports Solrato.ExceptionManagement

Public Class ExitSoftwareDialogBox
    Inherits CloseableBaseForm

    Private Const _EXITSOFTWARE_SECTION As String = "Exit Software"
    Private Const _STANDBYHELP_KEY As String = "StandbyHelp"
    Private Const _SHUTDOWNHELP_KEY As String = "ShutDownHelp"
    Private Const _TERMINATEHELP_KEY As String = "TerminateHelp"

    ''' <summary>
    ''' Maps each ExitSoftwareOptions value to its help text from the tools ini; it is filled once
    ''' in InitializeDialog and read by CommonRadioButton_Click.
    ''' </summary>
    Private _helpTexts As New Hashtable
    ''' <summary>
    ''' Written by NextAndExit_Button_Click and read by the timer tick, which runs after the dialog
    ''' has closed.
    ''' </summary>
    Private _selectedExitOption As ExitSoftwareOptions

    ''' <summary>
    ''' Declared WithEvents so that WizardClosed from the shutdown tool reaches
    ''' _wizardService_WizardClosed; it is assigned only in RunToolBeforeExit.
    ''' </summary>
    Dim WithEvents _wizardService As WizardService
    Dim WithEvents _instrumentManager As InstrumentManager


    ''' <summary>
    ''' These values are stored in the radio buttons' Tag properties and used as keys of _helpTexts.
    ''' </summary>
    Private Enum ExitSoftwareOptions
        Standby
        Shutdown
        Terminate
    End Enum

    ''' <summary>
    ''' Setting the WithEvents _instrumentManager to Nothing after ShowDialog returns detaches the
    ''' Connection handler, so a dialog kept for the timer no longer reacts to connection changes.
    ''' </summary>
    Public Shared Sub DoModal(ByVal parent As Form)
        Dim theDialogBox As New ExitSoftwareDialogBox
        theDialogBox.InitializeDialog()
        theDialogBox.ShowDialog(parent)
        theDialogBox._instrumentManager = Nothing
        ' On OK the timer still has to run the chosen action, so the dialog is kept.
        If theDialogBox.DialogResult <> DialogResult.OK Then theDialogBox.Dispose()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Looks up the id in order: registered tools first, then a file named id under the IFC options
    ''' path, then under the system path; returns Nothing when none matches. The id is appended to
    ''' the path directly, so a path must already end with a separator for a file to be found.
    ''' </summary>
    Private Shared Function GetWizardDefinition(ByVal id As String) As WizardDefinition
        Dim iM As InstrumentManager = InstrumentManager.Instance
        If ApplicationManager.AllTools.ContainsWizard(id) Then
            Return ApplicationManager.AllTools.GetWizard(id)
        ElseIf File.Exists(iM.PathToIFCOptions & id) Then
            Return New WizardDefinition(iM.PathToIFCOptions & id)
        ElseIf File.Exists(iM.PathToSystem & id) Then
            Return New WizardDefinition(iM.PathToSystem & id)
        Else
            Return Nothing
        End If
    End Function


    Private Sub InitializeDialog()

            _standbyRadioButton.Tag = ExitSoftwareOptions.Standby
            _shutdownRadioButton.Tag = ExitSoftwareOptions.Shutdown
            _terminateRadioButton.Tag = ExitSoftwareOptions.Terminate
            _helpTextLabel.Text = ""

            With _helpTexts
                .Add(ExitSoftwareOptions.Standby, S200Settings.GetToolsIniSetting( _
                    ToolsIniSections.ExitSoftware, ToolsIniKeys.StandbyHelp).Replace("\n", vbLf))
                .Add(ExitSoftwareOptions.Shutdown, S200Settings.GetToolsIniSetting( _
                    ToolsIniSections.ExitSoftware, ToolsIniKeys.ShutdownHelp).Replace("\n", vbLf))
                .Add(ExitSoftwareOptions.Terminate, S200Settings.GetToolsIniSetting( _
                    ToolsIniSections.ExitSoftware, ToolsIniKeys.TerminateHelp).Replace("\n", vbLf))
            End With

            ' Exit sits exactly over Next, and CommonRadioButton_Click shows only one of them at a
            ' time.
            _exitButton.Location = _nextButton.Location

            _standbyRadioButton.Checked = True
            ' Setting Checked in code does not raise Click, so the handler is called directly to
            ' show the standby help text and the Next button; e is unused there.
            Me.CommonRadioButton_Click(_standbyRadioButton, Nothing)

            ' Shutdown is disabled when the configured shutdown tool id resolves to no wizard, so
            ' the user cannot pick a tool that cannot be found now.
            If GetWizardDefinition(S200Settings.GetToolsIniSetting( _
                ToolsIniSections.ExitSoftware, ToolsIniKeys.ShutdownId)) Is Nothing Then
                _shutdownRadioButton.Enabled = False
            End If

            ' Assigning the WithEvents field hooks up _instrumentManager_Connection, which then
            ' toggles Next and Exit.
            _instrumentManager = InstrumentManager.Instance


            _systemImage.Image = My.Resources.ImageResource.Kontroll_splash

    End Sub

    ''' <summary>
    ''' The outcome of the tool arrives later through WizardClosed, not from this call.
    ''' </summary>
    Private Sub RunToolBeforeExit(ByVal toolIdKey As ToolsIniKeys)
        Dim toolToRun As WizardDefinition = GetWizardDefinition( _
            S200Settings.GetToolsIniSetting(ToolsIniSections.ExitSoftware, toolIdKey))

        ' Shutdown is disabled in InitializeDialog when no wizard resolves, but the lookup is
        ' repeated here at run time.
        If toolToRun Is Nothing Then Throw New _
                ControlSoftwareException(ControlSoftwareExceptionType.CouldNotLoadExitSoftwareTool)

        _wizardService = New WizardService(toolToRun)
        toolToRun.StartTool(_wizardService)
    End Sub


    Private Sub CommonRadioButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
        _terminateRadioButton.Click, _shutdownRadioButton.Click, _standbyRadioButton.Click

        Try

            ' The Tag values set in InitializeDialog make this cast succeed; a sender without such
            ' a tag fails the cast and ends in the catch block.
            Dim currentOption As ExitSoftwareOptions = _
                CType(CType(sender, RadioButton).Tag, ExitSoftwareOptions)

            _helpTextLabel.Text = CStr(_helpTexts(currentOption))

            ' AcceptButton follows the visible button so that Enter presses Exit for terminate and
            ' Next otherwise.
            If currentOption = ExitSoftwareOptions.Terminate Then
                _exitButton.Visible = True
                _nextButton.Visible = False
                Me.AcceptButton = _exitButton
            Else
                _exitButton.Visible = False
                _nextButton.Visible = True
                Me.AcceptButton = _nextButton
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub NextAndExit_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
        _nextButton.Click, _exitButton.Click

        Try
            If _standbyRadioButton.Checked Then
                _selectedExitOption = ExitSoftwareOptions.Standby
            ElseIf _shutdownRadioButton.Checked Then
                _selectedExitOption = ExitSoftwareOptions.Shutdown
            ElseIf _terminateRadioButton.Checked Then
                _selectedExitOption = ExitSoftwareOptions.Terminate
            Else
                Beep()
                Exit Sub
            End If


            ' The UI stays frozen until the deferred action re-enables it: the standby and
            ' terminate Finally blocks, the tick's exception handler, or a wizard that did not
            ' complete do so.
            StateManager.Instance.EnableUserInterface(False)    ' freeze the UI before closing the dialogbox
            ' Setting DialogResult on a modal form closes it, so ShowDialog returns before the
            ' timer fires.
            Me.DialogResult = DialogResult.OK
            ' The 100 ms delay lets the dialog close and DoModal return before the action starts.
            _theTerminatorTimer.Interval = 100
            _theTerminatorTimer.Start()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs) _
        Handles _instrumentManager.Connection

        Try

            ' For example, a Ready state enables both buttons, and any other state disables both.
            Dim buttonEnableStatus As Boolean = _
                e.Connection = InstrumentConnectionState.Ready
            _nextButton.Enabled = buttonEnableStatus
            _exitButton.Enabled = buttonEnableStatus

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _theTerminatorTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles _theTerminatorTimer.Tick

        Try
            ' Stopped first so that the chosen action runs only once.
            _theTerminatorTimer.Stop()
            ' First cleanup the GUI - particularly any opened dialogs 
            mainForm_gb.CleanWorkSpace(False)  ' So no reason to frreze the UI here.....
            Select Case _selectedExitOption
                Case ExitSoftwareOptions.Standby
                    Try

                        'only call the standby method in the selected SystemState

                        If mainForm_gb.QueryStartStandby() = True Then
                            ' The countdown covers only the close; when QueryStartStandby returns
                            ' False nothing closes and only the UI is re-enabled.
                            mainForm_gb.StatusBar.StartCountdown(TimeLogIds.ClosingDownSoftware)
                            mainForm_gb.CloseWithoutQuestions()
                            mainForm_gb.StatusBar.StopCountdown()
                        End If

                    Finally
                        StateManager.Instance.EnableUserInterface(True)    'enableUI
                    End Try


                Case ExitSoftwareOptions.Shutdown
                    ' This only starts the tool; closing or re-enabling happens in
                    ' _wizardService_WizardClosed.
                    RunToolBeforeExit(ToolsIniKeys.ShutdownId)

                Case ExitSoftwareOptions.Terminate
                    mainForm_gb.StatusBar.StartCountdown(TimeLogIds.ClosingDownInstrument)
                    Try
                        StateManager.Instance.EnableUserInterface(False)
                        InstrumentManager.Instance.CloseDownInstrument()
                        mainForm_gb.CloseWithoutQuestions()
                        mainForm_gb.StatusBar.StopCountdown()
                    Finally
                        ' Runs after StopCountdown as well, and also ends the countdown when
                        ' CloseDownInstrument or the close throws.
                        mainForm_gb.StatusBar.AbandonCountdown()
                        ' System interfaces are disabled in QueryShutdown, so re-enable them here
                        StateManager.Instance.EnableUserInterface(True)    'enableUI
                    End Try
            End Select
        Catch ex As Exception
            StateManager.Instance.EnableUserInterface(True)      ' enable the UI befor showing a dialog !
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

    Private Sub _wizardService_WizardClosed(ByVal sender As Object, ByVal e As WizardClosedEventArgs) _
        Handles _wizardService.WizardClosed
        Try
            ' Only a completed tool closes the main form; any other close reason gives the user
            ' back an enabled UI.
            If e.Reason = WizardCloseReason.Completed Then
                mainForm_gb.CloseWithoutQuestions()
            Else
                StateManager.Instance.EnableUserInterface(True)    'enableUI
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.ExitSoftware)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


End Class
