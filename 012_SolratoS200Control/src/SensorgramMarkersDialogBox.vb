' Shows a modal dialog with four check boxes for report point and event markers and labels, read
' from and written back to S200Settings. ShowDialog fills the boxes before showing the dialog, the
' OK button saves them and closes with OK, and only an OK result updates every sensorgram form.
' The Using block disposes the dialog once it returns.
Imports Solrato.S200.Control.MeasurementBox
Imports Solrato.ExceptionManagement
Imports Solrato.Windows.Forms

Partial Public Class SensorgramMarkersDialogBox

    Public Shared Function ShowDialog( _
        ByVal parentForm As Form) As DialogResult

        Using dialogBox As New SensorgramMarkersDialogBox
        dialogBox.Icon = parentForm.Icon

        dialogBox.InitializeControlValues()
        ' The cast calls the base form's instance ShowDialog rather than this class's shared
        ' ShowDialog, which has the same name.
        Dim result As DialogResult = CType(dialogBox, CloseableBaseForm).ShowDialog(parentForm)

        If result = DialogResult.OK Then
            mainForm_gb.UpdateAllSensorgramForms()
        End If
        Return result
        End Using
    End Function

    Public Sub New()  ' needed for designer
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub InitializeControlValues()
        _reportPointMarkers.Checked = S200Settings.ShowReportPointMarkers
        _reportPointLabels.Checked = S200Settings.ShowReportPointLabels
        _eventMarkers.Checked = S200Settings.ShowEventMarkers
        _eventLabels.Checked = S200Settings.ShowEventLabels
    End Sub

    ''' <summary>
    ''' Settings change only through OK; closing any other way leaves them as they were.
    ''' </summary>
    Private Sub SaveControlValues()
        S200Settings.ShowReportPointMarkers = _reportPointMarkers.Checked
        S200Settings.ShowReportPointLabels = _reportPointLabels.Checked
        S200Settings.ShowEventMarkers = _eventMarkers.Checked
        S200Settings.ShowEventLabels = _eventLabels.Checked
    End Sub

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            SaveControlValues()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.SensorgramMarkers)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
