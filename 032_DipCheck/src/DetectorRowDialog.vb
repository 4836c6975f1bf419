''' <summary>
''' The "Detector Rows" dialog of the dip view: which rows to read and in which format. OK saves
''' the choice into the settings, Cancel leaves them as they were.
''' </summary>
Public Class DetectorRowDialog
    Inherits System.Windows.Forms.Form

    Private _dipSettings As DipSettings
    Private _detectorRowsUserControl As New DetectorRowsUserControl
    Private WithEvents _okButton As New Button
    Private WithEvents _cancelButton As New Button

    <CLSCompliant(False)> _
    Public Sub New(ByVal dipSettings As DipSettings)
        _dipSettings = dipSettings
        Text = "Detector Rows"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ' The client area is the user control plus a 6-pixel margin on each side and 48 pixels
        ' below for the buttons. For a 300x200 control this gives 312x248, which puts OK at (144,
        ' 214) and Cancel at (228, 214).
        ClientSize = New Size(_detectorRowsUserControl.Width + 12, _detectorRowsUserControl.Height + 48)
        _detectorRowsUserControl.Location = New Point(6, 6)
        _okButton.Text = "OK"
        _okButton.Location = New Point(ClientSize.Width - 168, ClientSize.Height - 34)
        _cancelButton.Text = "Cancel"
        ' Cancel closes the dialog without calling Save, so the settings stay unchanged.
        _cancelButton.DialogResult = DialogResult.Cancel
        _cancelButton.Location = New Point(ClientSize.Width - 84, ClientSize.Height - 34)
        Controls.AddRange(New Control() {_detectorRowsUserControl, _okButton, _cancelButton})
        AcceptButton = _okButton
        CancelButton = _cancelButton
    End Sub

    Private Sub DetectorRowDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Filled on Load, so the control shows the current settings each time the dialog opens.
        _detectorRowsUserControl.Init(_dipSettings)
    End Sub

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        ' Save runs first because setting DialogResult on a modal form closes it.
        _detectorRowsUserControl.Save(_dipSettings)
        DialogResult = DialogResult.OK
    End Sub
End Class
