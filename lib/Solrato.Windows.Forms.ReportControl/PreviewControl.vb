''' <summary>
''' Shows the pages of a preview file one below the other, with a button that asks the host to
''' close the preview.
''' </summary>
Public Class PreviewControl
    Inherits UserControl

    Public Event ClosePreview As EventHandler

    Private ReadOnly _pagesPanel As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .BackColor = SystemColors.AppWorkspace}
    Private ReadOnly _closeButton As New Button() With {.Text = "Close", .Dock = DockStyle.Top}

    Public Sub New()
        Controls.Add(_pagesPanel)
        Controls.Add(_closeButton)
        AddHandler _closeButton.Click, Sub(sender, e) RaiseEvent ClosePreview(Me, EventArgs.Empty)
    End Sub

    Public Sub SetPreviewFile(ByVal file As PreviewFile)
        _pagesPanel.Controls.Clear()
        For Each page As Bitmap In New ReportDocument(file.ReadSections()).RenderPages()
            _pagesPanel.Controls.Add(New PictureBox() With {.Image = page, .Size = page.Size, .Margin = New Padding(10)})
        Next
    End Sub

End Class
