' Stands in for the method server control BMethLnk (BMETHLNKLib.BMethLnkClass): it checks, preruns
' and adjusts the MDL method in MethodFile, and runs it on the simulated instrument of its COM port,
' raising the method events in order on the thread that created it and sending the sensorgram
' data to the link whose client id the host returns at cycle start.

Imports BMETHLNKLib

Namespace SimulatedInstrument

    Public Class MethodLink
        Implements _DBMethLnk, IConnectionPointContainer, IDisposable

        Friend Const SaveFlags As Integer = MethodFlags.mfSaveRes Or MethodFlags.mfSaveRPoint Or MethodFlags.mfSaveAPoint

        Private ReadOnly _dispatcher As Dispatcher = Dispatcher.Current
        Private ReadOnly _events As ConnectionPoint
        Private _instrument As Instrument
        Private _comPort As Short
        Private _run As MethodRun
        Private _idleState As Short
        Private _idleSection As String = ""
        Private _idleProcedure As String = ""

        Public Sub New()
            _events = New ConnectionPoint(Me, GetType(_DBMethLnkEvents))
            MethodFile = ""
            ResultFile = ""
            DefaultNoCrvPts = MethodRun.DynamicCurveLength
            DefaultCrvDX = 1000
        End Sub

#Region " Properties "

        Public Property MethodFile As String Implements _DBMethLnk.MethodFile
        Public Property ResultFile As String Implements _DBMethLnk.ResultFile
        Public Property DefaultNoCrvPts As Integer Implements _DBMethLnk.DefaultNoCrvPts
        Public Property DefaultCrvDX As Integer Implements _DBMethLnk.DefaultCrvDX
        Public Property DefaultCrvMean As Boolean Implements _DBMethLnk.DefaultCrvMean
        Public Property Trace As Boolean Implements _DBMethLnk.Trace
        Public Property Rack1 As String Implements _DBMethLnk.Rack1
        Public Property Rack2 As String Implements _DBMethLnk.Rack2
        Public Property RackS As String Implements _DBMethLnk.RackS
        Public Property RackMode As Short Implements _DBMethLnk.RackMode
        Public Property DebugMethodText As Boolean Implements _DBMethLnk.DebugMethodText
        Public Property InstrumentType As String Implements _DBMethLnk.InstrumentType
        Public Property SearchPath As String Implements _DBMethLnk.SearchPath
        Public Property SystemDirectory As String Implements _DBMethLnk.SystemDirectory
        Public Property AdjustMode As Short Implements _DBMethLnk.AdjustMode
        ''' <summary>While not 0 a running method holds its time.</summary>
        Public Property Pause As Integer Implements _DBMethLnk.Pause

        ''' <summary>True while a method runs; not settable from outside.</summary>
        Public Property AppBusy As Boolean Implements _DBMethLnk.AppBusy
            Get
                Return _run IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public Property ComPort As Short Implements _DBMethLnk.ComPort
            Get
                Return _comPort
            End Get
            Set(ByVal value As Short)
                _comPort = value
                _instrument = If(value > 0, Instrument.OnPort(value), Nothing)
                ' A method loses its instrument with the connection.
                If _instrument Is Nothing Then Abort()
            End Set
        End Property

#End Region

#Region " Methods "

        Public Sub Test() Implements _DBMethLnk.Test
            Dim method As MdlMethod = LoadMethod()
            Dim cycles As Integer = method.Cycles
            Dim time As Integer = CInt(method.EstimatedTime())
            Post(Sub(sink) sink.TestReady(method.ErrorLine <> 0, method.ErrorLine, SaveFlags, cycles, time))
        End Sub

        Public Sub Prerun() Implements _DBMethLnk.Prerun
            Dim method As MdlMethod = LoadMethod()
            Dim cycles As Integer = method.Cycles
            Dim time As Integer = CInt(method.EstimatedTime())
            Post(Sub(sink) sink.PrerunReady(method.ErrorLine <> 0, method.ErrorLine, SaveFlags, cycles, time))
        End Sub

        Public Sub LinkRun() Implements _DBMethLnk.LinkRun
            Test()
        End Sub

        ''' <summary>Writes the method back with its times in seconds (AdjustMode 0) or minutes:seconds.</summary>
        Public Sub Adjust() Implements _DBMethLnk.Adjust
            If File.Exists(MethodFile) Then
                File.WriteAllText(MethodFile, MdlMethod.Adjust(ReadMethod(), AdjustMode = 0), MethodEncoding)
            End If
            Post(Sub(sink) sink.AdjustReady())
        End Sub

        Public Sub Run() Implements _DBMethLnk.Run
            If _run IsNot Nothing Then Return
            Dim method As MdlMethod = LoadMethod()
            If method.ErrorLine <> 0 OrElse _instrument Is Nothing Then
                Post(Sub(sink) sink.RunReady(True, method.ErrorLine, 0, ""))
                Return
            End If
            _run = New MethodRun(Me, method, _instrument)
            _run.Start()
        End Sub

        Public Sub Abort() Implements _DBMethLnk.Abort
            If _run IsNot Nothing Then _run.Abort()
        End Sub

        Public Sub [Stop]() Implements _DBMethLnk.Stop
            If _run IsNot Nothing Then _run.Stop()
        End Sub

        Public Function IsMethBusy() As Boolean Implements _DBMethLnk.IsMethBusy
            Return AppBusy
        End Function

        ''' <summary>The simulated server runs no labels: a jump to the exit (0) or elsewhere ends the method.</summary>
        Public Sub GotoLabelId(ByVal lLabelId As Integer) Implements _DBMethLnk.GotoLabelId
            [Stop]()
        End Sub

        Public Sub LockAProg(ByVal bLock As Boolean) Implements _DBMethLnk.LockAProg
            If _run IsNot Nothing Then _run.Locked = bLock
        End Sub

        Public Sub FireExecReady(ByVal Exitcode As Integer) Implements _DBMethLnk.FireExecReady
            If _run IsNot Nothing Then _run.CustomCommandDone(-1, Exitcode, MethodCustCmdExitActions.mcceaExitCmd)
        End Sub

        Public Sub CustCmdKill(ByVal nId As Integer, ByVal nExitcode As Integer, ByVal nExitAction As Integer) Implements _DBMethLnk.CustCmdKill
            If _run IsNot Nothing Then _run.CustomCommandDone(nId, nExitcode, nExitAction)
        End Sub

        Public Sub RunSubSeq(ByVal szFile As String, ByVal eSeqType As Integer) Implements _DBMethLnk.RunSubSeq
            If _run Is Nothing Then
                Post(Sub(sink) sink.SubSeqReady(szFile, MethodSubSeqErrs.msseRun))
            Else
                _run.QueueSubSequence(szFile)
            End If
        End Sub

        Public Function SensorgramIdType() As MethodSensIdTypes Implements _DBMethLnk.SensorgramIdType
            Return MethodSensIdTypes.mSensId_FlowCell
        End Function

        Public Function IdleStart(ByVal pszSect As String, ByVal pszProc As String) As Boolean Implements _DBMethLnk.IdleStart
            _idleSection = pszSect
            _idleProcedure = pszProc
            _idleState = MethodIdleStates.msisRun
            Post(Sub(sink) sink.IdleStart(pszSect, pszProc))
            Return True
        End Function

        Public Sub IdleStop() Implements _DBMethLnk.IdleStop
            If _idleState = MethodIdleStates.msisNone Then Return
            _idleState = MethodIdleStates.msisNone
            Dim section As String = _idleSection
            Dim procedure As String = _idleProcedure
            Post(Sub(sink) sink.IdleEnd(0, section, procedure))
        End Sub

        Public Sub IdleStopAndStartOS9Cmd(ByVal szCmd As String) Implements _DBMethLnk.IdleStopAndStartOS9Cmd
            IdleStop()
        End Sub

        Public Function IdleState() As Short Implements _DBMethLnk.IdleState
            Return _idleState
        End Function

        Public Function IdleGetInfo(ByRef szSect As String, ByRef szProc As String, ByRef lExitCode As Integer) As Short Implements _DBMethLnk.IdleGetInfo
            szSect = _idleSection
            szProc = _idleProcedure
            lExitCode = 0
            Return _idleState
        End Function

        Public Sub FinishRPoint(ByVal UniqueId As Integer) Implements _DBMethLnk.FinishRPoint
            If _run IsNot Nothing Then _run.FinishReportPoint(UniqueId)
        End Sub

        Public Sub AboutBox() Implements _DBMethLnk.AboutBox
            MessageBox.Show("Method server of the simulated instrument.", "BMethLnk")
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            Throw New NotSupportedException()
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            _events.Find(riid, ppCP)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Abort()
        End Sub

#End Region

#Region " Events and files "

        Friend Shared ReadOnly Property MethodEncoding As System.Text.Encoding
            Get
                Return System.Text.Encoding.GetEncoding(1252)
            End Get
        End Property

        Private Function ReadMethod() As String
            Return File.ReadAllText(MethodFile, MethodEncoding)
        End Function

        Private Function LoadMethod() As MdlMethod
            If String.IsNullOrEmpty(MethodFile) OrElse Not File.Exists(MethodFile) Then Return New MdlMethod("")
            Return New MdlMethod(ReadMethod())
        End Function

        ''' <summary>Raises an event later, from the message queue of the owner thread.</summary>
        Friend Sub Post(ByVal fire As Action(Of _DBMethLnkEvents))
            _dispatcher.Post(Sub() Raise(fire))
        End Sub

        ''' <summary>Raises an event on the owner thread and waits for the handlers (ByRef arguments).</summary>
        Friend Function Send(ByVal fire As Action(Of _DBMethLnkEvents), ByVal cancel As WaitHandle) As Boolean
            Return _dispatcher.Send(Sub() Raise(fire), cancel)
        End Function

        Private Sub Raise(ByVal fire As Action(Of _DBMethLnkEvents))
            For Each sink As _DBMethLnkEvents In _events.Sinks(Of _DBMethLnkEvents)()
                fire(sink)
            Next
        End Sub

        ''' <summary>Called by the run when it has ended: the server is free before RunReady is raised.</summary>
        Friend Sub RunEnded(ByVal run As MethodRun, ByVal failed As Boolean)
            _dispatcher.Post(Sub()
                                 If _run Is run Then _run = Nothing
                                 Raise(Sub(sink) sink.RunReady(failed, 0, SaveFlags, ""))
                             End Sub)
        End Sub

#End Region

    End Class

    ''' <summary>A method running on the instrument, on its own thread, in simulated time.</summary>
    Friend Class MethodRun
        ''' <summary>The curve length that asks the host for its dynamic length.</summary>
        Friend Const DynamicCurveLength As Integer = 1966
        ''' <summary>Simulated seconds the instrument takes to load a sample before an injection starts.</summary>
        Private Const SampleLoading As Double = 15
        Private Const CurveCommandId As Integer = 1
        Private Const WindowId As Integer = 1

        Private ReadOnly _link As MethodLink
        Private ReadOnly _method As MdlMethod
        Private ReadOnly _instrument As Instrument
        Private ReadOnly _abort As New ManualResetEvent(False)
        Private ReadOnly _customDone As New ManualResetEvent(False)
        Private ReadOnly _subSequences As New Queue(Of String)
        Private ReadOnly _dump As New System.Text.StringBuilder()
        Private _stop As Boolean
        Private _endCycle As Boolean
        Private _failed As Boolean
        Private _customId As Integer
        Private _customExitcode As Integer
        Private _customAction As Integer
        Private _uniqueId As Integer
        Private _inSubSequence As Boolean

        ' The cycle: its number, simulated seconds since its start, the sensorgram link and the reference points.
        Private _cycle As Integer
        Private _time As Double
        Private _dataTime As Double
        Private _clientId As String = ""
        Private _reference As Integer
        Private _referenceTime As Double
        Private _reportPointOffset As Double
        Private _random As New Random(0)
        ' Per flow cell: the bound response at the start of the current phase, the level it moves to,
        ' its rate and the bulk response of the solution over the surface.
        Private ReadOnly _bound(Instrument.FlowCells) As Double
        Private ReadOnly _target(Instrument.FlowCells) As Double
        Private ReadOnly _rate(Instrument.FlowCells) As Double
        Private ReadOnly _bulk(Instrument.FlowCells) As Double
        Private _phaseStart As Double
        ' Per flow cell: the ligand coupled to the surface and whether EDC/NHS has activated it; the solutions the method named per position.
        Private ReadOnly _coupled(Instrument.FlowCells) As Double
        Private ReadOnly _activated(Instrument.FlowCells) As Boolean
        Private ReadOnly _solutions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' The flow cells the last DETECTION named (all before one): only these send curves.
        Private _detected As New List(Of Integer)(Enumerable.Range(1, Instrument.FlowCells))
        Private _pairs As String = ""

        Friend Property Locked As Boolean

        Friend Sub New(ByVal link As MethodLink, ByVal method As MdlMethod, ByVal instrument As Instrument)
            _link = link
            _method = method
            _instrument = instrument
        End Sub

        Friend Sub Start()
            Dim worker As New Thread(AddressOf Run) With {.IsBackground = True, .Name = "Method run"}
            worker.Start()
        End Sub

        Friend Sub Abort()
            _failed = True
            _abort.Set()
        End Sub

        Friend Sub [Stop]()
            _stop = True
        End Sub

        Friend Sub CustomCommandDone(ByVal id As Integer, ByVal exitcode As Integer, ByVal action As Integer)
            If id <> -1 AndAlso id <> _customId Then Return
            _customExitcode = exitcode
            _customAction = action
            _customDone.Set()
        End Sub

        Friend Sub QueueSubSequence(ByVal file As String)
            SyncLock _subSequences
                _subSequences.Enqueue(file)
            End SyncLock
        End Sub

        Friend Sub FinishReportPoint(ByVal uniqueId As Integer)
            SyncLock _dump
                _dump.AppendLine("Report point " & uniqueId.ToString(CultureInfo.InvariantCulture) & " evaluated")
            End SyncLock
        End Sub

        Private ReadOnly Property Ended As Boolean
            Get
                Return _stop OrElse _endCycle OrElse _abort.WaitOne(0)
            End Get
        End Property

        Private Sub Run()
            Try
                _link.Post(Sub(sink) sink.RunStart())
                AddDump("Method " & _link.MethodFile)
                Dim statements As New List(Of MdlLine)(_method.Main)
                Dim index As Integer = 0
                While index < statements.Count
                    Dim statement As MdlLine = statements(index)
                    index += 1
                    If _stop OrElse _abort.WaitOne(0) Then Exit While
                    If MdlMethod.IsCall(statement) Then
                        RunCycle(_method.ProgramOf(statement), statement.Words.Skip(2).ToList())
                    ElseIf statement.Text.Equals("APPEND LINES", StringComparison.OrdinalIgnoreCase) Then
                        ' The host hands over the next main statements, e.g. the next cycle; the server asks again after
                        ' them (unless they hold an APPEND LINES of their own) until the host hands over nothing.
                        Dim lines As String = ""
                        If Not _link.Send(Sub(sink) sink.AppendLines(lines), _abort) Then Exit While
                        Dim appended As List(Of MdlLine) = MdlMethod.Statements(If(lines, ""))
                        If appended.Count > 0 AndAlso Not appended.Exists(Function(line) line.Text.Equals(statement.Text, StringComparison.OrdinalIgnoreCase)) Then appended.Add(statement)
                        statements.InsertRange(index, appended)
                    Else
                        Execute(New MdlStep(statement, Nothing))
                    End If
                End While
                AddDump(If(_failed, "Aborted", "Completed") & " after " & _cycle.ToString(CultureInfo.InvariantCulture) & " cycles")
                If Not String.IsNullOrEmpty(_link.ResultFile) Then File.WriteAllText(_link.ResultFile, _dump.ToString(), MethodLink.MethodEncoding)
            Catch ex As Exception
                _failed = True
                AddDump("Method server error: " & ex.Message)
            End Try
            _link.RunEnded(Me, _failed)
        End Sub

        Private Sub AddDump(ByVal line As String)
            SyncLock _dump
                _dump.AppendLine(line)
            End SyncLock
        End Sub

        Private Sub RunCycle(ByVal program As MdlProgram, ByVal arguments As List(Of String))
            Dim ending As Double
            Dim steps As List(Of MdlStep) = program.Schedule(arguments, ending)
            _cycle += 1
            _time = 0
            _dataTime = 0
            _reference = 0
            _referenceTime = 0
            _reportPointOffset = 0
            _endCycle = False
            _random = New Random(_cycle Xor Environment.TickCount) ' the noise differs from run to run, as a detector's does
            Dim cycle As Integer = _cycle
            Dim clientId As String = ""
            If Not _link.Send(Sub(sink) sink.CycleStart(cycle, clientId), _abort) Then Return
            _clientId = clientId
            AddDump(String.Format(CultureInfo.InvariantCulture, "Cycle {0}: {1} {2}", cycle, program.Name, String.Join(" ", arguments)))
            _link.Post(Sub(sink) sink.NewWindow(cycle, WindowId, program.Name))
            For Each command As MdlStep In steps
                Dim item As MdlStep = command
                Select Case command.Command
                    Case "KEYWORD"
                        If item.Args.Count > 0 Then _link.Post(Sub(sink) sink.Keyword(cycle, False, item.Args(0), String.Join(" ", item.Args.Skip(1))))
                    Case "CAPTION"
                        _link.Post(Sub(sink) sink.ChartTitle(cycle, WindowId, String.Join(" ", item.Args)))
                    Case "DETECTION"
                        Detect(item)
                End Select
            Next
            ' The detection holds from where the method sets it (in MAIN or in the cycle) for the cycles that follow.
            Dim pairs As String = _pairs
            If pairs <> "" Then _link.Post(Sub(sink) sink.ReferenceMode(pairs))
            _link.Post(Sub(sink) sink.RefPt(0, 0))
            _link.Post(Sub(sink) sink.CycleStartReady(cycle))
            For Each flowCell As Integer In _detected
                _instrument.SendToClient(_clientId, BeginPackage(flowCell))
            Next
            ' Custom commands and sub-sequences take time the schedule does not know: the later commands follow on.
            Dim delay As Double = 0
            For Each command As MdlStep In steps
                If Ended Then Exit For
                AdvanceTo(command.Start + delay)
                Execute(command)
                delay = Math.Max(delay, _time - command.Start - command.Duration())
            Next
            AdvanceTo(ending + delay)
            ' Report points the host evaluates keep the program locked for a while; the host evaluates them on the data that follow.
            HoldWhileLocked()
            AddDump(String.Format(CultureInfo.InvariantCulture, "Cycle {0} ended at {1:0.0} s", cycle, _time))
            _link.Post(Sub(sink) sink.CycleEnd(cycle, MethodLink.SaveFlags))
        End Sub

        ''' <summary>DETECTION: the flow cells that send curves, and the reference pairs ("2-1") of the subtracted curves.</summary>
        Private Sub Detect(ByVal command As MdlStep)
            _detected = String.Join(",", command.Args.Where(Function(arg) Not arg.StartsWith("-"))).Where(Function(c) c >= "1"c AndAlso c <= ChrW(AscW("0"c) + Instrument.FlowCells)).Select(Function(c) AscW(c) - AscW("0"c)).Distinct().ToList()
            _pairs = String.Join(",", command.Args.Where(Function(arg) arg.Contains("-") AndAlso Not arg.StartsWith("-")))
        End Sub

        ''' <summary>The begin package of the curve of a flow cell: curve id, flow cell, diode row, time
        ''' between points, then after ";P" class 1 (sensorgram), name 1, window, command, axes and length.</summary>
        Private Function BeginPackage(ByVal flowCell As Integer) As String
            Return String.Format(CultureInfo.InvariantCulture, "B{0};C{0};R{0};S{1};M{2};PT1,N1,W{3},R{4},X1,Y2,L{5}",
                                 flowCell, DeltaX, If(_link.DefaultCrvMean, 1, 0), WindowId, CurveCommandId, _link.DefaultNoCrvPts)
        End Function

        Private ReadOnly Property DeltaX As Integer
            Get
                Return Math.Max(100, _link.DefaultCrvDX)
            End Get
        End Property

        Private Sub Execute(ByVal command As MdlStep)
            ' The sample is loaded while buffer flows on; the injection (and its reference point) starts after that.
            If command.Injection() IsNot Nothing Then AdvanceTo(_time + SampleLoading)
            If command.Reference Then
                _reference += 1
                _referenceTime = _time
                _reportPointOffset = 0
                Dim index As Integer = _reference
                Dim time As Integer = CInt(_time * 1000)
                _link.Post(Sub(sink) sink.RefPt(index, time))
            End If
            Dim injection As Tuple(Of Double, Double) = command.Injection()
            If injection IsNot Nothing Then
                Inject(command, injection.Item1, injection.Item2)
                Return
            End If
            Select Case command.Command
                Case "FLOW"
                    Dim rate As Integer = CInt(command.Numbers().FirstOrDefault())
                    _instrument.SetFlow(rate)
                    _instrument.SendEvent(_time, 28, "f" & rate.ToString(CultureInfo.InvariantCulture))
                Case "FLOWPATH"
                    Dim flowCells As String = String.Join(",", String.Join(",", command.Args).Where(Function(c) c >= "1"c AndAlso c <= ChrW(AscW("0"c) + Instrument.FlowCells)).Distinct())
                    _instrument.FlowPath = flowCells
                    _instrument.SendEvent(_time, 27, "c" & flowCells.Replace(","c, "-"c))
                Case "DETECTION"
                    Detect(command)
                Case "INJECTID"
                    _instrument.SendEvent(_time, 84, "i" & command.Name)
                Case "BUFFER"
                    _instrument.Buffer = command.Name
                Case "FILETAG"
                    Dim tag As String = String.Join(" ", command.Args)
                    _link.Post(Sub(sink) sink.FileTag(tag))
                Case "FILETAGCMD"
                    ' A command tag: "FILETAGCMD Start Desorb" reaches the program as the file tag "CMD=Start_Desorb".
                    Dim tag As String = "CMD=" & String.Join("_", command.Args)
                    _link.Post(Sub(sink) sink.FileTag(tag))
                Case "RPOFS"
                    _reportPointOffset += command.Numbers().FirstOrDefault()
                Case "RPOINT"
                    ReportPoint(command)
                Case "CUSTCMD"
                    CustomCommand(String.Join(" ", command.Args))
                Case "WAIT"
                    AdvanceTo(_time + command.Duration())
            End Select
        End Sub

        Private Sub ReportPoint(ByVal command As MdlStep)
            Dim window As Double
            MdlLine.TryParseTime(If(command.OptionValue("-w"), MdlStep.ReportPointWindow), window)
            _uniqueId += 1
            Dim id As Integer = _uniqueId
            Dim reference As Integer = _reference
            Dim time As Integer = CInt((command.Offset.GetValueOrDefault() + _reportPointOffset) * 1000)
            Dim baseline As Boolean = command.Args.Any(Function(arg) arg.Equals("-b", StringComparison.OrdinalIgnoreCase))
            Dim name As String = command.Name
            AddDump(String.Format(CultureInfo.InvariantCulture, "Report point {0} '{1}' at {2:0.0} s", id, name, _referenceTime + time / 1000.0))
            ' Raised and handled before the method goes on, so the host's LockAProg holds the next command.
            _link.Send(Sub(sink) sink.RPoint(time, reference, CurveCommandId, CInt(window * 1000), baseline, name, id, False), _abort)
        End Sub

        ''' <summary>An injection over the flow cells of the flow path: binding during the contact time
        ''' (regeneration removes it), then dissociation. A solution the method names (the comment before
        ''' the injection, "! -- Inject EDC/NHS") is a reagent or a ligand: EDC/NHS activates the surface and
        ''' ethanolamine deactivates it; a ligand concentrates at a rate of its own, and over an activated
        ''' surface it couples, so its level stays after the injection.</summary>
        Private Sub Inject(ByVal command As MdlStep, ByVal contact As Double, ByVal dissociation As Double)
            Dim regeneration As Boolean = command.Command.EndsWith("REGEN")
            Dim path() As String = _instrument.FlowPath.Split(","c)
            Dim inPath As Func(Of Integer, Boolean) = Function(flowCell) path.Contains(flowCell.ToString(CultureInfo.InvariantCulture))
            Dim named As String = command.Comment.TrimStart("-"c, " "c)
            If command.Comment.StartsWith("--") Then _solutions(command.Name) = If(named.Contains(":"), named.Substring(named.LastIndexOf(":"c) + 1), named.Substring(named.IndexOf(" "c) + 1)).Trim()
            Dim solution As String = If(_solutions.ContainsKey(command.Name), _solutions(command.Name), "")
            Dim reagent As Boolean = {"EDC", "NHS", "ethanolamine"}.Any(Function(word) solution.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0)
            Dim ligand As Boolean = solution <> "" AndAlso Not reagent AndAlso Not regeneration
            ' A ligand rises at 5-15 RU/s, by its name, towards the level of 100 s at that rate.
            Dim ligandRate As Double = 5 + solution.Sum(Function(c) AscW(c)) Mod 11
            _instrument.SendEvent(_time, 33, "p" & command.Name)
            StartPhase(Function(flowCell) If(Not inPath(flowCell), Double.NaN, If(ligand, 100 * ligandRate, If(regeneration, 0, If(reagent, Bound(flowCell, _time), 40.0 * (flowCell - 1))))),
                       If(ligand, 0.01, If(regeneration, 0.2, 0.05)), If(regeneration, 300, 50))
            AdvanceTo(_time + contact)
            _instrument.SendEvent(_time, 34, "p" & command.Name)
            For flowCell As Integer = 1 To Instrument.FlowCells
                If ligand AndAlso inPath(flowCell) AndAlso _activated(flowCell) Then
                    _coupled(flowCell) += Bound(flowCell, _time)
                    _bound(flowCell) = 0
                    _target(flowCell) = 0
                End If
                If reagent AndAlso inPath(flowCell) Then _activated(flowCell) = solution.IndexOf("ethanolamine", StringComparison.OrdinalIgnoreCase) < 0
            Next
            StartPhase(Function(flowCell) 0, 0.005, 0)
            AdvanceTo(_time + dissociation)
        End Sub

        ''' <summary>Starts moving the bound response of the flow cells towards the levels (NaN: the flow cell
        ''' keeps its level) at the rate, with a bulk response for the flow cells that are passed.</summary>
        Private Sub StartPhase(ByVal level As Func(Of Integer, Double), ByVal rate As Double, ByVal bulk As Double)
            For flowCell As Integer = 1 To Instrument.FlowCells
                Dim current As Double = Bound(flowCell, _time)
                Dim target As Double = level(flowCell)
                _bound(flowCell) = current
                _target(flowCell) = If(Double.IsNaN(target), current, target)
                _rate(flowCell) = rate
                _bulk(flowCell) = If(Double.IsNaN(target), 0, bulk)
            Next
            _phaseStart = _time
        End Sub

        Private Function Bound(ByVal flowCell As Integer, ByVal time As Double) As Double
            Return _target(flowCell) + (_bound(flowCell) - _target(flowCell)) * Math.Exp(-_rate(flowCell) * (time - _phaseStart))
        End Function

        ''' <summary>Response units of a flow cell: the surface, the coupled and bound material, the bulk and some noise.</summary>
        Private Function Response(ByVal flowCell As Integer, ByVal time As Double) As Double
            Return 12000 + 800 * flowCell + 0.002 * time + _coupled(flowCell) + Bound(flowCell, time) + _bulk(flowCell) + (_random.NextDouble() - 0.5) * 0.6
        End Function

        ''' <summary>Lets simulated time pass to the given cycle time, sending the sensorgram points on the way.
        ''' Ends early when the run is stopped or aborted.</summary>
        Private Sub AdvanceTo(ByVal time As Double)
            While _time < time - 0.000001 AndAlso Not Ended
                While _link.Pause <> 0 AndAlso Not _abort.WaitOne(100)
                End While
                RunSubSequences()
                ' A sub-sequence run on the way may have passed the time already.
                Dim stepSize As Double = Math.Max(0, Math.Min(time - _time, Math.Max(DeltaX / 1000.0, 0.1 * Instrument.TimeScale)))
                If _abort.WaitOne(Instrument.RealTime(stepSize)) Then Exit While
                _time += stepSize
                SendData()
            End While
        End Sub

        Private Sub SendData()
            Dim points As New List(Of Double)
            While _dataTime + DeltaX / 1000.0 <= _time + 0.000001
                _dataTime += DeltaX / 1000.0
                points.Add(_dataTime)
            End While
            If points.Count = 0 Then Return
            For Each flowCell As Integer In _detected
                Dim cell As Integer = flowCell
                Dim values As IEnumerable(Of String) = points.Select(Function(time) Response(cell, time).ToString("0.00", CultureInfo.InvariantCulture))
                _instrument.SendToClient(_clientId, flowCell.ToString(CultureInfo.InvariantCulture) & ";" & String.Join(" ", values))
            Next
        End Sub

        ''' <summary>Measures on while the host holds the program to evaluate report points (LockAProg), as the
        ''' method server does before a custom command or the end of a sub-sequence, which may read them.</summary>
        Private Sub HoldWhileLocked()
            Dim deadline As Date = Now.AddSeconds(5)
            While Locked AndAlso Now < deadline AndAlso Not _abort.WaitOne(0)
                AdvanceTo(_time + DeltaX / 1000.0)
            End While
        End Sub

        ''' <summary>Hands a CUSTCMD to the host and measures on until the host has ended it.</summary>
        Private Sub CustomCommand(ByVal commandLine As String)
            HoldWhileLocked()
            _customId += 1
            Dim id As Integer = _customId
            Dim exitAction As Integer = MethodCustCmdExitActions.mcceaExitCmd
            _customDone.Reset()
            If Not _link.Send(Sub(sink) sink.CustCmdStart(id, commandLine, exitAction), _abort) Then Return
            While Not _customDone.WaitOne(0) AndAlso Not _abort.WaitOne(0)
                Dim before As Double = _time
                AdvanceTo(_time + DeltaX / 1000.0)
                If _time = before Then _abort.WaitOne(50)
            End While
            Dim premature As Boolean = Not _customDone.WaitOne(0)
            Dim exitcode As Integer = _customExitcode
            _link.Post(Sub(sink) sink.CustCmdExit(id, premature, exitcode))
            Select Case _customAction
                Case MethodCustCmdExitActions.mcceaExitAProg
                    _endCycle = True
                Case MethodCustCmdExitActions.mcceaExitMeth
                    _stop = True
                Case MethodCustCmdExitActions.mcceaErrorExit
                    _failed = True
                    _stop = True
            End Select
        End Sub

        ''' <summary>Runs the queued sub-sequence files at the current position of the method.</summary>
        Private Sub RunSubSequences()
            If _inSubSequence Then Return
            _inSubSequence = True
            Try
                Do
                    Dim file As String
                    SyncLock _subSequences
                        If _subSequences.Count = 0 Then Exit Do
                        file = _subSequences.Dequeue()
                    End SyncLock
                    Dim result As MethodSubSeqErrs = MethodSubSeqErrs.msseOk
                    Dim steps As List(Of MdlStep) = Nothing
                    Try
                        steps = MdlMethod.Statements(IO.File.ReadAllText(file, MethodLink.MethodEncoding)).Select(Function(line) New MdlStep(line, Nothing)).ToList()
                    Catch ex As Exception
                        result = MethodSubSeqErrs.msseCompile
                    End Try
                    If steps IsNot Nothing Then
                        AddDump("Sub-sequence " & file)
                        For Each command As MdlStep In steps
                            If Ended Then Exit For
                            Execute(command)
                        Next
                    End If
                    HoldWhileLocked()
                    _link.Post(Sub(sink) sink.SubSeqReady(file, result))
                Loop
            Finally
                _inSubSequence = False
            End Try
        End Sub

    End Class

End Namespace
