Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' A session of the program with the simulated instrument on COM1, as the main program drives
''' the instrument manager: connect, dock a chip, run a method into a result file. Runs on one
''' STA thread that pumps messages and prints one line per finding ("name=value").
''' </summary>
Public Module InstrumentSession

    Private Const Method As String =
        "DEFINE APROG measure" & vbLf &
        "  PARAM %flow" & vbLf &
        "  KEYWORD Sample Buffer" & vbLf &
        "  FLOW %flow" & vbLf &
        "  INJECTID sample_1" & vbLf &
        "  * INJECT r1a1 10 %flow 5" & vbLf &
        "  -0:05 RPOINT baseline -b" & vbLf &
        "  0:25 RPOINT binding" & vbLf &
        "END" & vbLf & vbLf &
        "MAIN" & vbLf &
        "  DETECTION 2-1,4-3" & vbLf &
        "  APROG measure 30" & vbLf &
        "END" & vbLf

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim manager As InstrumentManager = InstrumentManager.Instance
        Dim runReady As RunReadyEventArgs = Nothing
        AddHandler manager.Exception, Sub(sender, e) Console.WriteLine("exception=" & e.Exception.Message)
        AddHandler manager.InitiationIssues, Sub(sender, e)
                                                 For Each issue As Exception In e.GetArrayList
                                                     Console.WriteLine("initiationIssue=" & issue.Message & If(issue.InnerException Is Nothing, "", ": " & issue.InnerException.ToString()))
                                                 Next
                                             End Sub
        AddHandler manager.RunReady, Sub(sender, e) runReady = e
        If args.Length > 0 AndAlso args(0) = "reconnect" Then Return Reconnect(manager)

        ConnectInstrument()
        Console.WriteLine("instrumentType=" & manager.InstrumentConfiguration.InstrumentType)
        If manager.InstrumentState.InstrumentConnectionState <> ConnectionState.READY Then Return 1

        Console.WriteLine("startWithoutChip=" & StartError(manager, Method))
        Dim instrumentError As String = Solrato.ExceptionManagement.ExceptionManager.Instance.GetDetailedMessage(New InstrumentException(&H5202))
        Console.WriteLine("instrumentError=" & instrumentError.Replace(vbCr, " ").Replace(vbLf, " "))

        Dim folder As String = Path.Combine(Path.GetTempPath(), "InstrumentTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            ' A method allowed to start without a chip (a tool's AllowStartWithoutChip) runs; its file keeps no chip.
            Dim undocked As DataManager = NewResultFile(Path.Combine(folder, "undocked.blr"))
            manager.StartMethod(Method, undocked, 0, True)
            WaitUntil(Function() runReady IsNot Nothing, 120)
            Console.WriteLine("undockedRun=" & If(runReady Is Nothing, "none", If(runReady.Aborted, "aborted", "completed")) & ":" & ReopenResultFile(undocked).ResultFileInformation.ChipInformation.ChipId)
            runReady = Nothing

            Dim chipType As String = Path.Combine(folder, "cm5.ini")
            File.WriteAllText(chipType, "[Config]" & vbCrLf & "DisplayName=CM5" & vbCrLf)
            manager.PrepareToDockChip()
            manager.DockChip(New ChipInformation(chipType, "1001", "L-1", "IFC104", "IFC104", 4, 1))
            Console.WriteLine("chip=" & manager.InstrumentState.ChipState.ToString())

            Console.WriteLine("syntaxError=" & StartError(manager, "MAIN" & vbLf & "  APROG missing 30" & vbLf & "END" & vbLf))

            Dim data As DataManager = NewResultFile(Path.Combine(folder, "run.blr"))
            manager.StartMethod(Method, data, 0)
            WaitUntil(Function() runReady IsNot Nothing, 120)
            Console.WriteLine("runReady=" & If(runReady Is Nothing, "none", If(runReady.Aborted, "aborted", "completed")))

            Dim result As DataManager = ReopenResultFile(data)
            Dim reader As DataReader = result.GetDataReader()
            Console.WriteLine("cycles=" & reader.Cycles.Count)
            Dim curves As CurveItemCollection = reader.Curves("1", "1")
            For index As Integer = 0 To curves.Count - 1
                Console.WriteLine("curve=" & curves(index).FlowCell & ":" & curves(index).BDataCurve.NumberOfPoints)
            Next
            ' The event labels, as the sensorgram window formats them.
            For Each cycleEvent As CycleEventItem In reader.GetCycleEvents(New DataSelection("1"))
                Console.WriteLine("event=" & cycleEvent.EventId & ":" & Solrato.S200.SharedModules.CycleEventFormatter.FormatEvent(cycleEvent.EventId, cycleEvent.Parameters))
            Next
            result.CloseFile()

            ' Tools > Standby and Stop Standby: the monitor's lines give the running state and the seconds left.
            Dim standbyLeft As Integer
            AddHandler manager.Standby, Sub(sender, e) If e.StandbyState = StandbyState.RUN Then standbyLeft = e.TimeInSeconds
            manager.StartStandby(True)
            WaitUntil(Function() standbyLeft > 0, 30)
            Console.WriteLine("standby=" & manager.InstrumentState.StandbyState.ToString() & ":" & standbyLeft)
            manager.StopStandby()
            Console.WriteLine("standbyStopped=" & manager.InstrumentState.StandbyState.ToString())
        Finally
            ' The state process reports its end (flow unknown, 0) before the disconnect returns.
            Console.WriteLine("flowBeforeDisconnect=" & manager.InstrumentState.FlowRate)
            manager.DisconnectFromInstrument()
            Console.WriteLine("flowAfterDisconnect=" & manager.InstrumentState.FlowRate)
            Directory.Delete(folder, True)
        End Try
        Return 0
    End Function

    ''' <summary>Connects, disconnects and connects again, as a user reconnects the instrument.</summary>
    Private Function Reconnect(ByVal manager As InstrumentManager) As Integer
        ConnectInstrument()
        manager.DisconnectFromInstrument()
        ConnectInstrument()
        manager.DisconnectFromInstrument()
        Return 0
    End Function

    ''' <summary>The type of the error that starting the method without a result file gives.</summary>
    Private Function StartError(ByVal manager As InstrumentManager, ByVal text As String) As String
        Try
            manager.StartMethod(text, Nothing, 0)
        Catch ex As InstrumentManagerException
            Return ex.Type.ToString()
        End Try
        Return "none"
    End Function

End Module
