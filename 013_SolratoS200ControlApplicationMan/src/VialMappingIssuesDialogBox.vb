' Modal dialog that shows vial mapping issues as a list numbered from 1, with a warning icon and a
' help button that opens the matching help topic.
Imports Solrato.SharedModules.IdentityConstants
Imports Solrato.IndexCode.Conversion
Imports Solrato.Reports.Results.Controls
Imports Solrato.Reports.Results.DataClasses
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Utilities.Convert
Imports Solrato.Data.ControlDataManagement

Partial Friend Class VialMappingIssuesDialogBox

    Public Shared Sub DoModal(ByVal parent As Form, ByVal vialMappingIssues As VialMappingIssueList)
        Dim d As New VialMappingIssuesDialogBox(vialMappingIssues)
        d.ShowDialog(parent)
    End Sub

    Public Sub New(ByVal vialMappingIssues As VialMappingIssueList)
        ' Chaining to the parameterless constructor runs InitializeComponent first, because the
        ' list box and picture box do not exist until then.
        Me.New()
        Me.Icon = ControlSoftware.MainForm.Icon
        _iconPictureBox.Image = System.Drawing.SystemIcons.Exclamation.ToBitmap

        With _reasonsListBox.Items

            Dim i As Integer = 1
            For Each issue As VialMappingIssue In vialMappingIssues
                ' Each row is the 1-based number, a tab, then the description; for example, the
                ' second issue becomes "2", a tab, then its text.
                .Add(i.ToString() + ControlChars.Tab + issue.Description)
                i = i + 1
            Next

        End With
    End Sub

    ' This method can be used to display the control in the graphical designer.
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            [Global].MyShowHelpTopic(Me, [Global].HelpTopics.VialMappingIssues)
        Catch ex As Exception
            ' Help failures are shown in a message box instead of escaping the click handler.
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub
End Class
