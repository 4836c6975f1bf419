Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control

Public Class ChipPropertiesDialogTests

    <Fact>
    Public Sub TheDialogOpensForAChipWithoutASpotList()
        ' A new chip information has no spot list; the dialog is closed as soon as it shows.
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub() Application.OpenForms.OfType(Of ChipPropertiesDialog)().ToList().ForEach(Sub(dialog) dialog.Close())
            closer.Start()
            Assert.Equal(DialogResult.Cancel, ChipPropertiesDialog.DoModal(Nothing, New ChipInformation()))
        End Using
    End Sub

End Class
