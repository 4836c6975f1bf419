' Shows a modal dialog where the user picks one installed printer from a combo box. The shared
' DoModal is the entry point. It warns and returns Cancel when no printers are installed.
' Otherwise it fills the list, centres the dialog on the parent and returns the dialog's result.
Partial Public Class SimplePrinterDialog

    Private Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Methods "


    Public Shared Function DoModal(ByVal parent As Form, ByRef printerName As String) As DialogResult
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then

            'SWMR - it is developer's error to display this dialog whe no printers are installed. 
            'Here we check it for developer and showing special message.
            Windows.Forms.MessageDialogBox.ShowDialog(parent, _
                "No printers installed", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Warning)
            Return DialogResult.Cancel
        End If

        Using dlg As New SimplePrinterDialog

        dlg.InitializePrinters()
        dlg.Icon = parent.Icon

        dlg.StartPosition = FormStartPosition.CenterParent
        dlg.ShowDialog(parent)
        If dlg.DialogResult = DialogResult.OK Then
            ' printerName is ByRef and receives the combo box text only on OK, so on Cancel the
            ' caller's value is left unchanged.
            printerName = dlg._printersComboBox.Text
        End If
        Return dlg.DialogResult
        End Using
    End Function

    Private Sub InitializePrinters()


        Dim settings As New System.Drawing.Printing.PrinterSettings

        For Each printerName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            _printersComboBox.Items.Add(printerName)
        Next

        ' A new PrinterSettings describes the system default printer, so when it is the default
        ' its name is selected through Text; otherwise the first installed printer is selected.
        If settings.IsDefaultPrinter Then
            _printersComboBox.Text = settings.PrinterName
        ElseIf System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0 Then
            _printersComboBox.SelectedIndex = 0
        Else
            _printersComboBox.SelectedIndex = -1
            _okButton.Enabled = False
        End If

    End Sub

#End Region

End Class
