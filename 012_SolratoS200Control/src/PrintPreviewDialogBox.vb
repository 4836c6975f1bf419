Option Strict On
Option Explicit On

Partial Friend Class PrintPreviewDialogBox

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Shows the preview modally at the parent's size and centred over it. Any failure is shown in
    ''' the exception dialog and is not passed on to the caller.
    ''' </summary>
    Friend Shared Sub DoModal(ByVal parent As Form, ByVal preview As Windows.Forms.ReportControl.PreviewFile)
        Try
            Using dlg As New PrintPreviewDialogBox
                dlg._previewControl.SetPreviewFile(preview)
                dlg.Size = parent.Size                                          ' optically the same size as MainForm
                dlg.StartPosition = FormStartPosition.CenterParent              ' optically in the center of MainForm
                dlg.ShowDialog(parent)
            End Using
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(parent, ex)
        End Try
    End Sub 'DoModal

    Private Sub _previewControl_ClosePreview(ByVal sender As Object, ByVal e As System.EventArgs) Handles _previewControl.ClosePreview
        Try
            ' Setting DialogResult closes the modal form, so the control's close request returns
            ' ShowDialog in DoModal.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
End Class 'PrintPreviewDialogBox
