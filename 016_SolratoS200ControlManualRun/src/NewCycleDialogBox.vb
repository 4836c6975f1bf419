' Modal dialog that collects the flow and detection mode for a New Cycle command. CreateNewCommand
' starts from DefaultValues and builds a command on OK. EditCommand starts from the given values
' and writes the results back by reference on OK. The OK handler validates both inputs before
' closing and stores them in _flow and _detection for the shared methods to read.
#Region " Imports "

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement

#End Region

Public Class NewCycleDialogBox
  Inherits Windows.Forms.CloseableBaseForm

#Region " static: CreateNewCommand, EditCommand "
  Public Shared Function CreateNewCommand(ByVal parent As Form) As NewCycleCommand
    Dim dialog As New NewCycleDialogBox
    ' The empty detection and zero flow are unused, because create mode loads DefaultValues
    ' instead.
    dialog.InitializeDialog(True, "", 0)
    Dim result As DialogResult = dialog.ShowDialog(parent)
    If result = DialogResult.OK Then
      Return New NewCycleCommand(dialog._detection, dialog._flow)
    Else
      Return Nothing
    End If
  End Function

  Public Shared Function EditCommand(ByVal parent As Form, ByRef detection As String, ByRef flow As Integer) As Boolean
    Dim dialog As New NewCycleDialogBox
    dialog.InitializeDialog(False, detection, flow)
    Dim result As DialogResult = dialog.ShowDialog(parent)
    If result = DialogResult.OK Then
      detection = dialog._detection
      flow = dialog._flow
      Return True
    Else
      Return False
    End If
  End Function

#End Region

#Region " Members & properties "
  Private _createNew As Boolean
  ''' <summary>
  ''' These initial values are replaced by the OK handler before the dialog can return OK.
  ''' </summary>
  Private _flow As Integer = 30
  Private _detection As String = "2-1,4-3"
#End Region

#Region " Constructor and initialization "
  Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal detection As String, ByVal flow As Integer)
    _createNew = createNew

    _flowpathAndDetectionUserControl.EditDetectionMode = True
    If createNew Then
      Me._flowTextBox.Text = DefaultValues.Flow.ToString()
      Me._flowpathAndDetectionUserControl.DetectionMode = DefaultValues.Detection
    Else
      Me._flowTextBox.Text = flow.ToString
      Me._flowpathAndDetectionUserControl.DetectionMode = detection
    End If
  End Sub


  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

#End Region

#Region " Event handlers "
  Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click
    Try
      Dim err As String = Nothing
      ' On failure the handler returns without setting DialogResult, so the dialog stays open with
      ' focus on the flow box.
      If Not FlowCommand.ParseAndVerifyFlow(_flowTextBox.Text, _flow, err) Then
        ControlSoftware.MessageBox(Me, err, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        _flowTextBox.Focus()
        Return
      End If

      If Not _flowpathAndDetectionUserControl.IsSelectedSettingsValid Then
        ControlSoftware.MessageBox(Me, "A flow path/detection mode must be selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        _flowpathAndDetectionUserControl.Focus()
        Return
      End If
      _detection = _flowpathAndDetectionUserControl.DetectionMode

      ' Only new commands update the defaults, so editing an existing command leaves the next
      ' dialog's starting values alone.
      If _createNew Then
        DefaultValues.Flow = _flow
        DefaultValues.Detection = _detection
        DefaultValues.FlowPath = _flowpathAndDetectionUserControl.FlowPath
      End If
      ' Setting DialogResult closes the modal dialog, and ShowDialog then returns OK.
      Me.DialogResult = DialogResult.OK
    Catch ex As System.Exception
      ControlSoftware.ShowExceptionMessage(ex)
    End Try
  End Sub

  Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
    Try
      MyShowHelpTopic(Me, HelpTopics.NewCycleDialogBox)
    Catch ex As Exception
      ControlSoftware.ShowExceptionMessage(Me, ex)
    End Try
  End Sub
#End Region

End Class
