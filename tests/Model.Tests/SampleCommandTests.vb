Imports System.Text
Imports Solrato.MethodRun.Model
Imports Solrato.S200.MethodRun.CommandSample

''' <summary>
''' The Sample assay step as the Method Builder sets it up: the MDL it writes and its own check.
''' </summary>
Partial Public Class MethodManagerTests

    Private Shared Function NewSample(Optional ByRef cycle As CycleAdapter = Nothing) As Sample
        Dim classes = NewMethod()
        cycle = AddCycleInAssayStep("Binding")
        Return CType(cycle.GetCommand(cycle.InsertCommand(classes("Sample"))), Sample)
    End Function

    <Fact>
    Public Sub AMixedSampleWritesItsWashAndWaitOnLinesOfTheirOwn()
        Dim cycle As CycleAdapter = Nothing
        Dim sample As Sample = NewSample(cycle)
        ' A report point in the dissociation is the last line before the wash.
        cycle.AddReportPoint("Stability", 10, CycleAdapter.TypeBeforeAfter.afterInject, CycleAdapter.TypeStartEnd.injectEnd, sample.Id, sample.GuiName, " - Dissociation Time", 5, CycleAdapter.TypeBaseLine.no, "")
        sample.UseMix = True
        sample.UseExtraWash = True
        sample.UseStabilizationPeriod = True
        sample.StabilizationPeriod = 30

        Dim lines As String() = GenerateMdl().Split(New String() {Environment.NewLine}, StringSplitOptions.None)

        Assert.Contains(lines, Function(line) line.TrimStart().StartsWith("Washpos "))
        Assert.Contains(lines, Function(line) line.TrimStart().StartsWith("Wait -b 30"))
    End Sub

    <Fact>
    Public Sub AFixedDissociationTimeOutOfRangeFailsTheCheck()
        Dim sample As Sample = NewSample()
        sample.DissociationTime = 5000
        Dim message As New StringBuilder

        Assert.False(sample.Verify(message))
        Assert.Contains("the dissociation time is not valid", message.ToString())
    End Sub
End Class
