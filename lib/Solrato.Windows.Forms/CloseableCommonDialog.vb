''' <summary>
''' An invisible form that owns a common dialog while it is shown, so that the dialog stands in
''' DialogBoxManager.Instance.FormsCollection and can be closed through CloseDialog.
''' </summary>
Public Class CloseableCommonDialog
    Inherits CloseableBaseForm

    ''' <summary>
    ''' Shows the dialog modally above owner. Returns Abort when the dialog was closed through
    ''' CloseDialog.
    ''' </summary>
    Public Shared Function ShowCommonDialog(ByVal owner As Form, ByVal dialog As CommonDialog) As DialogResult
        Using host As New CloseableCommonDialog()
            host.StartPosition = FormStartPosition.Manual
            host.Owner = owner
            DialogBoxManager.Instance.FormsCollection.Add(host)
            Try
                Dim result As DialogResult = dialog.ShowDialog(host)
                If host.DialogResult = DialogResult.Abort Then Return DialogResult.Abort
                Return result
            Finally
                DialogBoxManager.Instance.FormsCollection.Remove(host)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Sets DialogResult to Abort and closes the dialog window this form owns.
    ''' </summary>
    Public Overrides Sub OnCloseDialog()
        DialogResult = DialogResult.Abort
        For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Owner Is Me).ToArray()
            form.Close()
        Next
    End Sub

End Class
