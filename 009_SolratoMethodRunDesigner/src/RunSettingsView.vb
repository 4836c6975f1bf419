' A user control that shows the run settings held by the MethodManager singleton and lets the user
' change them. Initialize hides each option the manager reports as unused, loads the stored values
' into the controls and replaces labels with localized text from the message manager. Each
' CheckedChanged handler then writes the control's new state back to the matching manager
' property. A shared flag keeps the handlers from writing values back while Initialize is loading
' them.
Imports Solrato.MethodRun.Model
Imports Solrato.Framework.Commanding

Public Class RunSettingsView

    ''' <summary>
    ''' Section and key names used to look up localized labels in the message manager; a null or
    ''' empty text leaves the label set in the designer.
    ''' </summary>
    Private Const _RUN_SETTING_VIEW_MESSAGES_SECTION As String = "runSettingsViewMessages"
    Private Const _MESSAGE_NONE As String = "none"
    Private Const _MESSAGE_CHANGE_ALL As String = "changeAll"
    Private Const _MESSAGE_REFRESH_FLOW_SYSTEM As String = "refreshFlowSystem"
    Private Const _MESSAGE_NORMALIZE As String = "normalize"

    ''' <summary>
    ''' True while Initialize fills the controls, because setting Checked raises CheckedChanged and
    ''' would otherwise write the loaded values straight back into MethodManager.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Initialize()
    End Sub

    Private Sub Initialize()
        _uiUpdateInProgress = True
        ' None is checked first as the default. When the radio buttons share a container, WinForms
        ' unchecks the rest of the group, so an option the manager reports as set then takes over
        ' the selection.
        _noneRadioButton.Checked = True
        If MethodManager.Instance.UseRunSettingChangeAllSolutions Then
            _changeAllSolutionsRadioButton.Visible = True
            _changeAllSolutionsRadioButton.Enabled = True
            _changeAllSolutionsRadioButton.Checked = MethodManager.Instance.RunSettingChangeAllSolutions
        Else
            ' An option the manager does not use is hidden and disabled, and its stored value is
            ' never loaded into the control.
            _changeAllSolutionsRadioButton.Visible = False
            _changeAllSolutionsRadioButton.Enabled = False
        End If
        If MethodManager.Instance.UseRunSettingRefresh Then
            _refreshFlowSystemRadioButton.Visible = True
            _refreshFlowSystemRadioButton.Enabled = True
            _refreshFlowSystemRadioButton.Checked = MethodManager.Instance.RunSettingRefresh
        Else
            _refreshFlowSystemRadioButton.Visible = False
            _refreshFlowSystemRadioButton.Enabled = False
        End If
        If MethodManager.Instance.UseRunSettingNormalize Then
            _normalizeCheckBox.Visible = True
            _normalizeCheckBox.Checked = MethodManager.Instance.RunSettingNormalize
        Else
            _normalizeCheckBox.Visible = False
        End If

        Dim messageText As String

        messageText = MessageManagement.MessageManager.Instance.GetMessageText(_RUN_SETTING_VIEW_MESSAGES_SECTION, _MESSAGE_CHANGE_ALL)
        If Not String.IsNullOrEmpty(messageText) Then
            _changeAllSolutionsRadioButton.Text = messageText
        End If
        messageText = MessageManagement.MessageManager.Instance.GetMessageText(_RUN_SETTING_VIEW_MESSAGES_SECTION, _MESSAGE_NONE)
        If Not String.IsNullOrEmpty(messageText) Then
            _noneRadioButton.Text = messageText
        End If
        messageText = MessageManagement.MessageManager.Instance.GetMessageText(_RUN_SETTING_VIEW_MESSAGES_SECTION, _MESSAGE_REFRESH_FLOW_SYSTEM)
        If Not String.IsNullOrEmpty(messageText) Then
            _refreshFlowSystemRadioButton.Text = messageText
        End If
        messageText = MessageManagement.MessageManager.Instance.GetMessageText(_RUN_SETTING_VIEW_MESSAGES_SECTION, _MESSAGE_NORMALIZE)
        If Not String.IsNullOrEmpty(messageText) Then
            _normalizeCheckBox.Text = messageText
        End If
        ' Cleared only after every control is set; from here on each user change reaches
        ' MethodManager.
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Sets RunSettingNormalize from the check box. Any exception from the setter is shown in a
    ''' dialog owned by the parent form instead of escaping the event.
    ''' </summary>
    Private Sub _normalizeCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _normalizeCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                MethodManager.Instance.RunSettingNormalize = _normalizeCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The none button has no handler of its own. When the buttons share a container, choosing none
    ''' reaches the manager only as this button and the refresh button raise CheckedChanged with
    ''' False when they are unchecked.
    ''' </summary>
    Private Sub _changeAllSolutionsRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _changeAllSolutionsRadioButton.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                MethodManager.Instance.RunSettingChangeAllSolutions = _changeAllSolutionsRadioButton.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _refreshFlowSystemRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _refreshFlowSystemRadioButton.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                MethodManager.Instance.RunSettingRefresh = _refreshFlowSystemRadioButton.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

End Class
