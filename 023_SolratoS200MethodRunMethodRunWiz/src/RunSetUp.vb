' A wizard page where the user picks the flow path for the current detection setup. The
' constructor fills the combo box from DetectionHandler, using the GxP list in published mode, and
' preselects the stored flow cell. The _uiUpdateInProgress flag stops that fill from writing back.
' A user's selection is pushed to DetectionHandler. Next returns OK only after Verify passes, Back
' returns Retry and Close returns Cancel. On closing, the position is saved, and a Cancel result
' runs the save delegate and a prompt that can keep the form open.
Imports System.Text
Imports Solrato.S200.Control.ApplicationManagement
Imports System.ComponentModel
Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement
Imports Solrato.S200.SharedModules.Exceptions
Imports Solrato.S200.WizardsUtil
Imports Solrato.Help
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model

Public Class RunSetUp

    Dim _runSettings As Solrato.MethodRun.Designer.RunSettingsView
    ''' <summary>
    ''' True while the page fills its own controls, so SelectedIndexChanged ignores programmatic
    ''' selection instead of calling UpdateDetectionData.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean
    Private _saveMethod As WizMain.SaveBagDelegate
    Private _wizardService As WizardService
    ''' <summary>
    ''' In published mode the flow path list comes from the GxP variant and the Back button is
    ''' disabled.
    ''' </summary>
    Private _publishedMode As Boolean

    Private Const _DETECTION_TEXT As String = "Detection"
    Private Const _DETECTION_TEXT_SINGLE As String = "DetectionSingle"
    Private Const _DETECTION_TEXT_DUAL As String = "DetectionDual"
    Private Const _DETECTION_TEXT_MULTI As String = "DetectionMulti"

    Private Const _SINGLE_TEXT As String = "Single"
    Private Const _DUAL_TEXT As String = "Dual"
    Private Const _MULTI_TEXT As String = "Multi"

    Friend Sub New(ByVal wizardService As WizardService, ByVal saveMethod As WizMain.SaveBagDelegate, ByVal publishedMode As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _wizardService = wizardService
        _saveMethod = saveMethod
        _publishedMode = publishedMode
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' The flag is raised around the fill because setting SelectedItem in
    ''' EnterRunningFlowPathValues fires SelectedIndexChanged, which would otherwise push the same
    ''' value back to DetectionHandler.
    ''' </summary>
    Private Sub Initialize()
        _uiUpdateInProgress = True
        Me.EnterRunningFlowPathValues()
        If _publishedMode = True Then
            _backButton.Enabled = False
        Else
            _backButton.Enabled = True
        End If
        _uiUpdateInProgress = False
    End Sub

    Private Sub EnterRunningFlowPathValues()
        Dim flowCell As KeyValueList
        Dim flowCellKey As String

        ' Items are added as DictionaryEntry objects and shown through their Value. The stored
        ' flow cell is matched against entry.Value, not entry.Key. If no entry matches, nothing is
        ' selected and the text stays empty.
        _flowPathComboBox.Items.Clear()
        If (_publishedMode = True) Then
            flowCell = DetectionHandler.GetAvailableFlowCellValuesForCurrentDetectionInGxpMode()
        Else
            flowCell = DetectionHandler.GetAvailableFlowCellValuesForCurrentDetection()
        End If

        flowCellKey = DetectionHandler.GetSelectedFlowCell()
        Me._flowPathComboBox.DisplayMember = "Value"

        For Each entry As DictionaryEntry In flowCell
            _flowPathComboBox.Items.Add(entry)
            If flowCellKey.Equals(CType(entry.Value, String)) Then
                _flowPathComboBox.SelectedItem = entry
            End If
        Next entry
    End Sub

    ''' <summary>
    ''' Runs two checks in order: an empty flow path first, then the instrument-specific
    ''' VerifyDetection, which writes its message into sb. On either failure it shows the message,
    ''' refocuses the combo box and returns False.
    ''' </summary>
    Private Function Verify() As Boolean
        Dim sb As New StringBuilder

        If _flowPathComboBox.Text.Equals("") Then
            MessageManager.Instance.ShowDialog(Me.ParentForm, "Flow path must be selected", Me.Text, _
                MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
            _flowPathComboBox.SelectAll()
            _flowPathComboBox.Focus()
            Return False
        ElseIf Not MethodManager.Instance.InstrumentSpecificMdlDll.VerifyDetection(sb, -1) Then
            MessageManager.Instance.ShowDialog(Me.ParentForm, sb.ToString, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
            _flowPathComboBox.SelectAll()
            _flowPathComboBox.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub _backButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _backButton.Click
        Try
            ' Back closes the dialog with Retry, which the caller can tell apart from OK (Next)
            ' and Cancel (Close).
            Me.DialogResult = DialogResult.Retry
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)

        End Try
    End Sub

    Private Sub _nextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _nextButton.Click
        Try
            ' If Verify fails, DialogResult is left unset and the form stays open on this page.
            If Verify() Then
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)

        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)

        End Try
    End Sub

    Private Sub _flowPathComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowPathComboBox.SelectedIndexChanged

        Try
            If Not _uiUpdateInProgress Then

                ' SelectedIndexChanged can fire with no selection, for example after Items.Clear,
                ' so there is nothing to push.
                If _flowPathComboBox.SelectedItem Is Nothing Then
                    Exit Sub
                End If
                ' Passes the displayed text, which is the entry's Value. This is the same form
                ' EnterRunningFlowPathValues compares against.
                DetectionHandler.UpdateDetectionData(_flowPathComboBox.Text)

            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            ' The position is saved on every close, whatever the result, so OnLoad can restore it
            ' through SetWizardPosition.
            _wizardService.SaveWizardPosition(Me)
            ' Only a Cancel close runs the save delegate and the prompt. If the prompt returns
            ' False, setting e.Cancel keeps the form open.
            If Me.DialogResult = DialogResult.Cancel Then
                _saveMethod.Invoke
                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
            ' The icon is copied from the main form before the caption, button layout and saved
            ' position are applied.
            Me.Icon = ControlSoftware.MainForm.Icon

            _wizardService.SetWizardCaption(Me)
            WizardService.SetupWizardButtonPositions(_buttonsPanel)
            _wizardService.SetWizardPosition(Me)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            ' Opens the detection help topic.
            HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Detection")
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _flowPathLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowPathLabel.Click

    End Sub


End Class
