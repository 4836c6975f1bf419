''' <summary>
''' Base of the program's dialogs. While it is shown the dialog stands in
''' DialogBoxManager.Instance.FormsCollection, so that other code can find the top dialog and
''' close it through CloseDialog.
''' </summary>
Public Class CloseableBaseForm
    Inherits Form

    ''' <summary>
    ''' Closes the dialog from outside, through OnCloseDialog.
    ''' </summary>
    Public Sub CloseDialog()
        OnCloseDialog()
    End Sub

    ''' <summary>
    ''' Closes the form. Subclasses override it to end their work first and then call the base.
    ''' </summary>
    Public Overridable Sub OnCloseDialog()
        Close()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Dim forms As FormsCollection = DialogBoxManager.Instance.FormsCollection
        If Visible Then
            If Not forms.Contains(Me) Then forms.Add(Me)
        Else
            forms.Remove(Me)
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        DialogBoxManager.Instance.FormsCollection.Remove(Me)
        MyBase.OnFormClosed(e)
    End Sub

End Class
