''' <summary>
''' About dialog of the import program: its name, version and the framework version (ABOUT_BOX_DETAILS).
''' </summary>
Public Class AboutBox
    Inherits Form

    ''' <summary>
    ''' The label and the OK button are created here, placed by fixed pixel bounds and added to the
    ''' form's controls; the form's size below is chosen to fit them.
    ''' </summary>
    Public Sub New()
        Dim details As New Label()
        Dim okButton As New Button()
        ' The "{appName}" placeholder is replaced by the product name first, so String.Format then
        ' fills the numbered placeholders with the assembly version and the runtime version.
        details.Text = String.Format(My.Resources.ABOUT_BOX_DETAILS.Replace("{appName}", My.Application.Info.ProductName), _
            My.Application.Info.Version, Environment.Version)
        details.SetBounds(12, 12, 300, 60)
        okButton.Text = "OK"
        ' With DialogResult set, clicking the button closes a dialog shown by ShowDialog, and
        ' AcceptButton lets Enter do the same.
        okButton.DialogResult = DialogResult.OK
        okButton.SetBounds(237, 80, 75, 23)
        Me.Controls.AddRange(New Control() {details, okButton})
        Me.AcceptButton = okButton
        Me.ClientSize = New Size(324, 115)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "About " & My.Application.Info.Title
    End Sub

End Class
