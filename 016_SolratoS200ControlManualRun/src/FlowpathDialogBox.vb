' Lets the user pick a flow path for a FlowpathCommand through an embedded flow path and detection
' control. Its detection mode is fixed and shown read-only. Both shared factories look up that
' detection mode from ManualRunControl, seed the control through InitializeDialog, and read the
' private _flowpath only after an OK result. In create mode, the confirmed path also becomes
' DefaultValues.FlowPath for later new commands.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms

Public Class FlowpathDialogBox
    Inherits Windows.Forms.CloseableBaseForm

    Public Shared Function CreateNewCommand(ByVal parent As Form, ByVal index As Integer) As FlowpathCommand
        Dim dlg As New FlowpathDialogBox()
        ' No command exists yet, so the detection mode is looked up by the index passed in.
        Dim _detectionMode As String = ManualRunControl.Instance.GetDetectionModeForCommand(index)
        ' A new command starts from the stored default path, so the empty flowpath argument is
        ' ignored here.
        dlg.InitializeDialog(True, _detectionMode, "")
        If dlg.ShowDialog(parent) = DialogResult.OK Then
            Return New FlowpathCommand(dlg._flowpath)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' flowpath is ByRef and is changed only on OK; FlowpathCommand passes its own field here.
    ''' </summary>
    Public Shared Function EditCommand( _
            ByVal parent As Form, _
            ByVal command As FlowpathCommand, _
            ByRef flowpath As String) As Boolean

        Dim dlg As New FlowpathDialogBox()
        ' For an existing command, the detection mode is looked up from the command itself rather
        ' than by index.
        Dim _detectionMode As String = ManualRunControl.Instance.GetDetectionModeForCommand(command)
        dlg.InitializeDialog(False, _detectionMode, flowpath)
        If dlg.ShowDialog(parent) = DialogResult.OK Then
            flowpath = dlg._flowpath
            Return True
        End If
        Return False
    End Function

    Private _flowpath As String

    Private _createNew As Boolean

    Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal useDetectionMode As String, ByVal flowpath As String)
        _createNew = createNew
        ' The detection mode is shown but locked, so only the flow path can be chosen.
        Me._flowpathAndDetectionUserControl.EditDetectionMode = False
        Me._flowpathAndDetectionUserControl.DetectionMode = useDetectionMode
        If createNew Then
            Me._flowpathAndDetectionUserControl.FlowPath = DefaultValues.FlowPath
        Else
            Me._flowpathAndDetectionUserControl.FlowPath = flowpath
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                Handles _okButton.Click
        Try
            ' Setting DialogResult to None keeps the modal form open so the user can correct the
            ' selection.
            If Not Me._flowpathAndDetectionUserControl.IsSelectedSettingsValid() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                ControlSoftware.MessageBox(Me, "A valid flow path must be selected", _
                                           MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me._flowpathAndDetectionUserControl.Focus()
            Else
                Me._flowpath = Me._flowpathAndDetectionUserControl.FlowPath

                ' Only new commands update the default path; edits leave it unchanged.
                If (Me._createNew) Then
                    DefaultValues.FlowPath = Me._flowpath
                End If

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.FlowpathDialogBox)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
