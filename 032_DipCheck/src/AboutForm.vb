Option Strict On
Option Explicit On

Public Class AboutForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _nameLabel.Text = System.Windows.Forms.Application.ProductName
        ' Overwrites the designer placeholder with the assembly's version.
        _versionLabel.Text = "Version: " & System.Windows.Forms.Application.ProductVersion

    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' Close runs the closing handlers; any exception they throw is reported below
            ' instead of escaping the click.
            Me.Close()
        Catch ex As System.Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
