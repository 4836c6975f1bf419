' Static entry points for message boxes. The overloads without an owner take DialogBoxManager's
' top form (the latest open dialog, or else the main form) and pass it to the owner overload,
' which shows a standard MessageBox captioned with the product name. A Message object goes to
' MessageManager instead.
Imports Solrato.MessageManagement

''' <summary>
''' Shows a message to the user, owned by the given form or by DialogBoxManager's top form.
''' </summary>
Public NotInheritable Class MessageDialogBox

    Private Sub New()
    End Sub

    Public Shared Function ShowDialog(ByVal owner As Form, ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return MessageBox.Show(owner, text, Application.ProductName, buttons, icon)
    End Function

    Public Shared Function ShowDialog(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return ShowDialog(DialogBoxManager.Instance.GetTopForm(), text, buttons, icon)
    End Function

    Public Shared Function ShowDialog(ByVal owner As Form, ByVal message As Message) As DialogResult
        Return MessageManager.Instance.ShowDialog(owner, message)
    End Function

    ''' <summary>
    ''' Same as the three-argument ShowDialog, so the owner is the top form here too.
    ''' </summary>
    Public Shared Function Show(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return ShowDialog(text, buttons, icon)
    End Function

End Class
