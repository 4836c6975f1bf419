''' <summary>
''' Runs InstrumentSession once as a program beside the instrument manager's data files, against
''' the simulated instrument, and collects the lines it prints.
''' </summary>
Public Class InstrumentSessionFixture
    Inherits Job

    Public Sub New()
        MyBase.New("", "20", 180)
    End Sub
End Class

Public Class InstrumentManagerTests
    Implements IClassFixture(Of InstrumentSessionFixture)

    Private ReadOnly _session As InstrumentSessionFixture

    Public Sub New(ByVal session As InstrumentSessionFixture)
        _session = session
    End Sub

    <Fact>
    Public Sub ConnectMakesTheInstrumentReadyWithoutIssues()
        Assert.Equal({"READY"}, _session.Values("connection"))
        Assert.Equal({"SolratoS200"}, _session.Values("instrumentType"))
        Assert.Empty(_session.Values("initiationIssue"))
        Assert.Empty(_session.Values("exception"))
    End Sub

    <Fact>
    Public Sub DockChipDocksIt()
        Assert.Equal({"DOCKED"}, _session.Values("chip"))
    End Sub

    <Fact>
    Public Sub StartMethodEndsWithRunReadyAndCurvesInTheResultFile()
        Assert.Equal({"completed"}, _session.Values("runReady"))
        Assert.Equal({"1"}, _session.Values("cycles"))
        Dim curves As List(Of String) = _session.Values("curve")
        ' DETECTION 2-1,4-3 in MAIN, as generated methods set it: the flow cells and their reference-subtracted curves.
        Assert.Equal({"1", "2", "3", "4", "2-1", "4-3"}, curves.Select(Function(curve) curve.Split(":"c)(0)).OrderBy(Function(name) name.Length).ThenBy(Function(name) name))
        Assert.All(curves, Sub(curve) Assert.True(CInt(curve.Split(":"c)(1)) > 10, curve))
    End Sub

    <Fact>
    Public Sub InjectionEventsOfTheRunAreLabelledFromTheResultFile()
        ' The host adds the injection id (INJECTID) to the instrument's inject start and end events.
        Dim events As List(Of String) = _session.Values("event")
        Assert.Contains("33:Inject start at r1a1.", events)
        Assert.Contains("34:Inject ready, solutions N/A.", events)
    End Sub

    <Fact>
    Public Sub StartMethodRefusesAMissingChipAndAMethodWithErrors()
        Assert.Equal({"NoChipDocked"}, _session.Values("startWithoutChip"))
        Assert.Equal({"SyntaxErrorInMethod"}, _session.Values("syntaxError"))
    End Sub

    <Fact>
    Public Sub MethodAllowedToStartWithoutAChipRunsAndItsFileKeepsNoChip()
        Assert.Equal({"completed:"}, _session.Values("undockedRun"))
    End Sub

    <Fact>
    Public Sub StandbyRunsWithTheTimeLeftUntilStopped()
        Dim standby() As String = Assert.Single(_session.Values("standby")).Split(":"c)
        Assert.Equal("RUN", standby(0))
        Assert.True(CInt(standby(1)) > 0, standby(1))
        Assert.Equal({"IDLE"}, _session.Values("standbyStopped"))
    End Sub

    ''' <summary>Disconnecting waits until the instrument processes it kills have ended and reported it.</summary>
    <Fact>
    Public Sub DisconnectReturnsOnceTheKilledProcessesHaveEnded()
        Assert.NotEqual({"0"}, _session.Values("flowBeforeDisconnect"))
        Assert.Equal({"0"}, _session.Values("flowAfterDisconnect"))
    End Sub

    <Fact>
    Public Sub InstrumentErrorIsWordedFromTheErrorList()
        Dim message As String = Assert.Single(_session.Values("instrumentError"))
        Assert.Contains("[082:002]", message)
        Assert.Contains("No chip is docked.", message)
    End Sub
    ''' <summary>
    ''' With a custom command whose supplier is missing, each connection reports that error once, and a
    ''' reconnect stays connected (the job runs from a copy of bin/ whose cmd.ini names the supplier).
    ''' </summary>
    <Fact>
    Public Sub ReconnectReportsTheCustomCommandErrorOnceAndStaysConnected()
        Dim bin As String = IO.Path.GetDirectoryName(GetType(Job).Assembly.Location)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "Reconnect" & Guid.NewGuid().ToString("N"))
        For Each name As String In IO.Directory.GetFiles(bin, "*", IO.SearchOption.AllDirectories)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(folder & name.Substring(bin.Length)))
            IO.File.Copy(name, folder & name.Substring(bin.Length))
        Next
        Dim cmdIni As String = IO.Path.Combine(folder, "System", "cmd.ini")
        IO.File.WriteAllText(cmdIni, IO.File.ReadAllText(cmdIni).Replace("[Custom Commands]", "[Custom Commands]" & vbCrLf & "MYCMD=Missing;Missing.Supplier"))
        Try
            Dim job As New Job("reconnect", "20", 240, Nothing, IO.Path.Combine(folder, IO.Path.GetFileName(GetType(Job).Assembly.Location)))
            Assert.Equal({"READY", "READY"}, job.Values("connection"))
            Assert.Equal(2, job.Values("initiationIssue").Count)
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
