''' <summary>
''' Shows a text for reading: the title in the caption bar, a caption line above the read-only
''' text, and an OK button that closes the dialog.
''' </summary>
Public Class InfoDialogBox
    Inherits Form

    Public Sub New(ByVal title As String, ByVal caption As String, ByVal text As String)
        Dim textBox As New TextBox With {.Text = text, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
        Dim captionLabel As New Label With {.Text = caption, .Dock = DockStyle.Top, .Height = 24}
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        ' Docking runs from the last added control, so the label and button take their edges
        ' before the text box fills the rest.
        Me.Controls.Add(textBox)
        Me.Controls.Add(captionLabel)
        Me.Controls.Add(okButton)
        Me.Text = title
        Me.Size = New Size(600, 450)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AcceptButton = okButton
        Me.CancelButton = okButton
    End Sub

End Class
