''' <summary>
''' Runs the job of <see cref="Jobs"/> once as a program from bin/ and checks the lines it prints.
''' </summary>
Public Class ManualRunFixture
    Inherits Job

    Public Sub New()
        MyBase.New("", "20", 180)
    End Sub
End Class

Public Class ManualRunTests
    Implements IClassFixture(Of ManualRunFixture)

    Private ReadOnly _job As ManualRunFixture

    Public Sub New(ByVal job As ManualRunFixture)
        _job = job
    End Sub

    <Fact>
    Public Sub ManualRunStartsTakesAnInjectionAndStops()
        Dim all As String = String.Join(vbLf, _job.Lines)
        Assert.Equal({"OK"}, _job.Values("started"))
        Assert.Equal({"ManualRunControl"}, _job.Values("panel"))
        Assert.True(_job.Values("command").Contains("Inject R21 30:Ready"), all)
        Assert.Equal({"True"}, _job.Values("runReady"))
        Assert.Equal({"True"}, _job.Values("panelClosed"))
        ' The automatic report point taken before the injection (Inject/ReportPoints) in the result file.
        For Each flowCell As String In New String() {"1", "2", "3", "4"}
            Assert.Contains(flowCell & ":Baseline_1", _job.Values("reportPoint"))
        Next
        Assert.Empty(_job.Values("exception"))
    End Sub

    ''' <summary>A start event before the injection starts leaves the report point taken 10 s before the injection where it is.</summary>
    <Fact>
    Public Sub AStartEventDoesNotTimeTheInjectionReportPoints()
        Assert.Equal({"10"}, _job.Values("baselineBeforeInject"))
    End Sub

    <Fact>
    Public Sub NewCycleStartsTheNextCycleThroughAppendLines()
        Assert.Contains("New Cycle 30 1,2:Ready", _job.Values("command"))
        Assert.Equal({"2"}, _job.Values("cycles"))
    End Sub

    <Fact>
    Public Sub PauseHoldsTheQueueUntilContinue()
        Assert.Equal({"Paused:Stopped,Flow 20:Queued"}, _job.Values("paused"))
        Assert.Contains("Flow 20:Ready", _job.Values("command"))
    End Sub

    <Fact>
    Public Sub AnIndentedCommandLineIsReadAsItsCommand()
        Assert.Contains("Wait 10:Ready", _job.Values("command"))
    End Sub

    <Fact>
    Public Sub InvalidCommandLinesAreRefusedWithTheirRule()
        Dim refused As List(Of String) = _job.Values("refused")
        Assert.Contains("Wait 5:Invalid wait time. Valid range: 10 - 14400", refused)
        Assert.Contains("Inject R99 30:The Inject vial position R99 is invalid", refused)
        Assert.Contains("Inject R21 1:Invalid contact time. Valid range at flow rate 30 (µl/min) is 4 - 700 (integer values only)", refused)
        Assert.Contains("Flow 0:Invalid flow rate. Valid range: 1 - 100 (µl/min)", refused)
        Assert.Contains("Jump 3:Unknown command: Jump 3", refused)
    End Sub
End Class
