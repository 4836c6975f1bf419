' Save facts for result files, sharing the temp folder and NewChip with the other part of
' ResultFileTests. SavedRun gives each fact a freshly saved run file whose DataManager is still
' open.
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

Partial Public Class ResultFileTests

    ''' <summary>
    ''' The manager is left open, so the caller decides whether the file is still held when another
    ''' manager opens it; the saved curve has no points.
    ''' </summary>
    Private Function SavedRun(ByVal data As DataManager) As String
        Dim fileName As String = Path.Combine(_folder, "run.blr")
        Dim modifier As DataModifier = data.GetDataModifier()
        Dim cycle As CycleItem = modifier.NewRunCycle()
        modifier.CreateWindow(cycle.CycleNumber, 1, "Sensorgram")
        modifier.CreateCurve(cycle.CycleNumber, 1, New CurveProperties With {.CurveName = "Fc1", _
            .CurveType = BDataCurveType.DataType, .CurveClass = BDataCurveClass.Sensorgram, .DeltaX = 500})
        data.SaveResultFileAs(fileName)
        Return fileName
    End Function

    <Fact>
    Public Sub SaveDuringRunOfAFileInUseElsewhereIsAbsorbed()
        Dim writer As New DataManager("Test", "1.0")
        Dim fileName As String = SavedRun(writer)
        Try
            Dim snapshot As New DataManager("Test", "1.0")
            ' Every message the snapshot raises is answered Yes, so no prompt waits for a user
            ' while the file is held by the writer.
            AddHandler snapshot.DisplayMessage, Sub(sender As Object, e As DisplayMessageEventArgs) e.ReturnValue = DialogResult.Yes
            snapshot.OpenResultFile(fileName)
            ' No write access while the other manager holds the file: the save is given up and
            ' the data stays dirty for a later save.
            snapshot.SaveDuringRun()
            Assert.True(snapshot.IsDirty)
            snapshot.CloseFile()
        Finally
            ' Closing the writer in Finally releases the file even when an assertion fails.
            writer.CloseFile()
        End Try
    End Sub

    <Fact>
    Public Sub ChangingOnlyTheChipInformationMarksTheFileDirty()
        Dim first As New DataManager("Test", "1.0")
        Dim fileName As String = SavedRun(first)
        ' Closed before reopening, so no other manager holds the file.
        first.CloseFile()
        Dim data As New DataManager("Test", "1.0")
        data.OpenResultFile(fileName)
        Try
            ' A freshly opened file is clean, so the dirty flag below comes from the chip change
            ' alone.
            Assert.False(data.IsDirty)
            data.GetDataModifier().SetChipInformation(NewChip())
            Assert.True(data.IsDirty)
        Finally
            data.CloseFile()
        End Try
    End Sub

End Class
