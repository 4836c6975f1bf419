' Stands in for the communication link control BComLnk (BCOMLNKLib.BComLnkClass): a link to the
' simulated instrument on its COM port. It runs the spawned commands one after the other as
' processes of the instrument and reports their output and exit codes through its events.

Imports BCOMLNKLib

Namespace SimulatedInstrument

    Public Class ComLink
        Implements _DBComLnk, IConnectionPointContainer, IDisposable

        ''' <summary>The value of ConnectionState while the link is connected.</summary>
        Friend Const Connected As Short = 3
        ''' <summary>The Connection event value while a new connection starts up.</summary>
        Friend Const Initiating As Short = 2

        Private Shared _lastClientId As Integer
        Private ReadOnly _dispatcher As Dispatcher = Dispatcher.Current
        Private ReadOnly _events As ConnectionPoint
        Private ReadOnly _queue As New Queue(Of Job)
        Private _instrument As Instrument
        Private _comPort As Short
        Private _current As Job
        Private _lastExitcode As Integer
        Private _clientId As String
        Private _appRootDir As String = ""
        Private _lastSpawn As String = ""
        Private _priority As Boolean
        Private _killed As Boolean
        Private _processingEvent As Boolean
        Private _capture As Boolean
        Private _captured As String = ""

        Public Sub New()
            _clientId = "CL" & Interlocked.Increment(_lastClientId).ToString(CultureInfo.InvariantCulture)
            _events = New ConnectionPoint(Me, GetType(_DBComLnkEvents))
        End Sub

#Region " Properties "

        Public Property Spawn As String Implements _DBComLnk.Spawn, _DBComLnk._Spawn, _DBComLnk.QueueSpawn, _DBComLnk.OS9Spawn
            Get
                Return _lastSpawn
            End Get
            Set(ByVal value As String)
                _lastSpawn = value
                Enqueue(New Job(Me, value, Nothing))
            End Set
        End Property

        Public Property Priority As Boolean Implements _DBComLnk.Priority
            Get
                Return _priority
            End Get
            Set(ByVal value As Boolean)
                _priority = value
            End Set
        End Property

        Public Property AppRootDir As String Implements _DBComLnk.AppRootDir
            Get
                Return _appRootDir
            End Get
            Set(ByVal value As String)
                _appRootDir = If(value, "")
            End Set
        End Property

        ''' <summary>Setting a port connects the link to the instrument on it; 0 disconnects.</summary>
        Public Property ComPort As Short Implements _DBComLnk.ComPort
            Get
                Return _comPort
            End Get
            Set(ByVal value As Short)
                Connect(value)
            End Set
        End Property

        ''' <summary>True while a process runs or waits in the queue; not settable from outside.</summary>
        Public Property Busy As Boolean Implements _DBComLnk.Busy
            Get
                Return _current IsNot Nothing OrElse _queue.Count > 0
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>3 while connected, 0 otherwise; follows ComPort.</summary>
        Public Property ConnectionState As Short Implements _DBComLnk.ConnectionState
            Get
                Return If(_instrument Is Nothing, 0S, Connected)
            End Get
            Set(ByVal value As Short)
            End Set
        End Property

        Public Property Killed As Boolean Implements _DBComLnk.Killed
            Get
                Return _killed
            End Get
            Set(ByVal value As Boolean)
                _killed = value
            End Set
        End Property

        ''' <summary>The id other processes name as the last argument to send their output here.</summary>
        Public Property ClientId As String Implements _DBComLnk.ClientId
            Get
                Return _clientId
            End Get
            Set(ByVal value As String)
                Dim instrument As Instrument = _instrument
                If instrument IsNot Nothing Then instrument.Unregister(Me)
                _clientId = value
                If instrument IsNot Nothing Then instrument.Register(Me)
            End Set
        End Property

        Public Property ProcessingEvent As Boolean Implements _DBComLnk.ProcessingEvent
            Get
                Return _processingEvent
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public Property Capture As Boolean Implements _DBComLnk.Capture
            Get
                Return _capture
            End Get
            Set(ByVal value As Boolean)
                _capture = value
            End Set
        End Property

        Public Property CapturedStdout As String Implements _DBComLnk.CapturedStdout
            Get
                Return _captured
            End Get
            Set(ByVal value As String)
                _captured = If(value, "")
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>Ends the running process (exit code 2) and drops the queued ones.</summary>
        Public Sub Kill() Implements _DBComLnk.Kill
            _queue.Clear()
            If _current IsNot Nothing Then _current.Cancel()
            _killed = True
        End Sub

        ''' <summary>The simulated instrument never locks a link, so there is nothing to release.</summary>
        Public Sub Unlock() Implements _DBComLnk.Unlock
        End Sub

        Public Function ConnectIfUnoccupied(ByVal nComPort As Short) As Boolean Implements _DBComLnk.ConnectIfUnoccupied
            If nComPort <= 0 Then Return False
            ComPort = nComPort
            Return True
        End Function

        ''' <summary>A signal to the running process ends it, as the abort signal of OS-9 does.</summary>
        Public Sub Signal(ByVal lSignal As Integer) Implements _DBComLnk.Signal
            If _current IsNot Nothing Then _current.Cancel()
        End Sub

        Public Sub CtrlC() Implements _DBComLnk.CtrlC
            Signal(2)
        End Sub

        ''' <summary>The processes of the simulated instrument read no input.</summary>
        Public Sub Xmit(ByVal iChar As Short) Implements _DBComLnk.Xmit
        End Sub

        Public Sub DownloadText(ByVal pszPCFile As String, ByVal pszOS9File As String, ByVal bAppend As Boolean) Implements _DBComLnk.DownloadText, _DBComLnk.DownloadBinary
            Enqueue(New Job(Me, "download " & pszOS9File, Function(job) job.Instrument.Download(pszPCFile, pszOS9File, bAppend)))
        End Sub

        Public Sub UploadText(ByVal pszOS9File As String, ByVal pszPCFile As String, ByVal bAppend As Boolean) Implements _DBComLnk.UploadText, _DBComLnk.UploadBinary
            Enqueue(New Job(Me, "upload " & pszOS9File, Function(job) job.Instrument.Upload(pszOS9File, pszPCFile, bAppend)))
        End Sub

        Public Function LastExitcode() As Integer Implements _DBComLnk.LastExitcode
            Return _lastExitcode
        End Function

        Public Sub AboutBox() Implements _DBComLnk.AboutBox
            MessageBox.Show("Communication link to the simulated instrument.", "BComLnk")
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            Throw New NotSupportedException()
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            _events.Find(riid, ppCP)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connect(0)
        End Sub

#End Region

#Region " Processes "

        Private Sub Connect(ByVal port As Short)
            If port = _comPort Then Return
            If _instrument IsNot Nothing Then
                ' The instrument ends the processes of a closed connection; the link reports code 3.
                _instrument.Unregister(Me)
                _instrument = Nothing
                _queue.Clear()
                If _current IsNot Nothing Then
                    _current.Cancel()
                    _current = Nothing
                    _lastExitcode = Instrument.ExitDisconnected
                    _dispatcher.Post(Sub() Raise(Sub(sink) sink.Exitcode(Instrument.ExitDisconnected, False)))
                End If
            End If
            _comPort = port
            If port > 0 Then
                _instrument = Instrument.OnPort(port)
                _instrument.Register(Me)
            End If
            Dim state As Short = ConnectionState
            ' A new connection is first reported as initiating (2), then as connected.
            If state = Connected Then _dispatcher.Post(Sub() Raise(Sub(sink) sink.Connection(Initiating)))
            _dispatcher.Post(Sub() Raise(Sub(sink) sink.Connection(state)))
        End Sub

        Private Sub Enqueue(ByVal job As Job)
            _killed = False
            _queue.Enqueue(job)
            StartNext()
        End Sub

        Private Sub StartNext()
            If _current IsNot Nothing OrElse _queue.Count = 0 Then Return
            Dim job As Job = _queue.Dequeue()
            _current = job
            If _instrument Is Nothing Then
                _dispatcher.Post(Sub() Finish(job, Instrument.ExitDisconnected))
            Else
                job.Start(_instrument)
            End If
        End Sub

        ''' <summary>Called by the process when it has ended, on its own thread.</summary>
        Friend Sub Completed(ByVal job As Job, ByVal exitcode As Integer)
            _dispatcher.Post(Sub() Finish(job, exitcode))
        End Sub

        Private Sub Finish(ByVal job As Job, ByVal exitcode As Integer)
            If job IsNot _current Then Return
            _current = Nothing
            _lastExitcode = exitcode
            Raise(Sub(sink) sink.Exitcode(exitcode, False))
            StartNext()
        End Sub

        ''' <summary>A line of output of a process for this link, from any thread.</summary>
        Friend Sub PostStdout(ByVal line As String)
            _dispatcher.Post(Sub()
                                 ' Captured lines are separated by line feeds, with none after the last.
                                 If _capture Then _captured &= If(_captured = "", "", vbLf) & line
                                 Raise(Sub(sink) sink.Stdout(line))
                             End Sub)
        End Sub

        Private Sub Raise(ByVal fire As Action(Of _DBComLnkEvents))
            _processingEvent = True
            Try
                For Each sink As _DBComLnkEvents In _events.Sinks(Of _DBComLnkEvents)()
                    fire(sink)
                Next
            Finally
                _processingEvent = False
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>A process of the instrument, started for a link: a command line or a file transfer.</summary>
    Friend Class Job
        Friend ReadOnly Link As ComLink
        Friend ReadOnly Text As String
        Private ReadOnly _body As Func(Of Job, Integer)
        Private ReadOnly _cancel As New ManualResetEvent(False)

        ''' <summary>The link that receives the output: the starting link, or the one whose client id ends the command.</summary>
        Friend Target As ComLink
        Friend Instrument As Instrument

        ''' <param name="body">The work; Nothing runs <paramref name="text"/> as a command line.</param>
        Friend Sub New(ByVal link As ComLink, ByVal text As String, ByVal body As Func(Of Job, Integer))
            Me.Link = link
            Me.Text = If(text, "")
            _body = body
            Target = link
        End Sub

        Friend ReadOnly Property Cancelled As Boolean
            Get
                Return _cancel.WaitOne(0)
            End Get
        End Property

        Friend Sub Cancel()
            _cancel.Set()
        End Sub

        Friend Sub Start(ByVal instrument As Instrument)
            Me.Instrument = instrument
            Dim worker As New Thread(AddressOf Run) With {.IsBackground = True, .Name = "Instrument process " & Text}
            worker.Start()
        End Sub

        Private Sub Run()
            Dim exitcode As Integer
            Try
                exitcode = If(_body Is Nothing, Instrument.Execute(Me), _body(Me))
            Catch ex As Exception
                Trace.WriteLine("Instrument process '" & Text & "' failed: " & ex.ToString())
                exitcode = Instrument.ExitBadArgument
            End Try
            If Cancelled Then exitcode = Instrument.ExitKilled
            Link.Completed(Me, exitcode)
        End Sub

        ''' <summary>Waits the given simulated time; False when the process was ended meanwhile.</summary>
        Friend Function Sleep(ByVal seconds As Double) As Boolean
            Return Not _cancel.WaitOne(Instrument.RealTime(seconds))
        End Function

        Friend Sub Output(ByVal line As String)
            If Not Cancelled Then Target.PostStdout(line)
        End Sub
    End Class

End Namespace
