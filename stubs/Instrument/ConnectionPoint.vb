' Stands in for the COM connection point of the controls BComLnk and BMethLnk (the outgoing event
' interfaces _DBComLnkEvents and _DBMethLnkEvents), and for the apartment of those controls: their
' events reach the sinks on the thread that created the control, through its message queue.

Namespace SimulatedInstrument

    Friend Class ConnectionPoint
        Implements IConnectionPoint

        Private ReadOnly _container As IConnectionPointContainer
        Private ReadOnly _iid As Guid
        Private ReadOnly _sinks As New Dictionary(Of Integer, Object)
        Private _nextCookie As Integer = 1

        Friend Sub New(ByVal container As IConnectionPointContainer, ByVal eventInterface As Type)
            _container = container
            _iid = eventInterface.GUID
        End Sub

        Friend ReadOnly Property InterfaceId As Guid
            Get
                Return _iid
            End Get
        End Property

        ''' <summary>A copy of the sinks, so a handler may advise or unadvise while the event is raised.</summary>
        Friend Function Sinks(Of T)() As List(Of T)
            SyncLock _sinks
                Return _sinks.Values.Cast(Of T)().ToList()
            End SyncLock
        End Function

        Public Sub Advise(ByVal pUnkSink As Object, ByRef pdwCookie As Integer) Implements IConnectionPoint.Advise
            SyncLock _sinks
                pdwCookie = _nextCookie
                _nextCookie += 1
                _sinks.Add(pdwCookie, pUnkSink)
            End SyncLock
        End Sub

        Public Sub Unadvise(ByVal dwCookie As Integer) Implements IConnectionPoint.Unadvise
            SyncLock _sinks
                _sinks.Remove(dwCookie)
            End SyncLock
        End Sub

        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements IConnectionPoint.GetConnectionInterface
            pIID = _iid
        End Sub

        Public Sub GetConnectionPointContainer(ByRef ppCPC As IConnectionPointContainer) Implements IConnectionPoint.GetConnectionPointContainer
            ppCPC = _container
        End Sub

        Public Sub EnumConnections(ByRef ppEnum As IEnumConnections) Implements IConnectionPoint.EnumConnections
            Throw New NotSupportedException()
        End Sub

        ''' <summary>The lookup of IConnectionPointContainer.FindConnectionPoint for a control with this one point.</summary>
        Friend Sub Find(ByVal riid As Guid, ByRef ppCP As IConnectionPoint)
            If riid <> _iid Then Throw New System.Runtime.InteropServices.COMException("No such connection point.", &H80040200)
            ppCP = Me
        End Sub
    End Class

    ''' <summary>Runs calls on the thread that created the control, from its message queue, in the order they
    ''' were posted. A handler that pumps messages (DoEvents) receives the calls posted after its own.</summary>
    Friend Class Dispatcher
        <ThreadStatic> Private Shared _current As Dispatcher
        Private ReadOnly _pump As Control
        Private ReadOnly _calls As New Queue(Of Action)
        Private _drainPosted As Boolean

        Private Sub New()
            _pump = New Control()
            _pump.CreateControl()
            If Not _pump.IsHandleCreated Then
                Dim handle As IntPtr = _pump.Handle
            End If
        End Sub

        ''' <summary>The dispatcher of the calling thread.</summary>
        Friend Shared ReadOnly Property Current As Dispatcher
            Get
                If _current Is Nothing Then _current = New Dispatcher()
                Return _current
            End Get
        End Property

        ''' <summary>Queues the call; an exception of a handler goes back to the control, which ignores it, as with COM.</summary>
        Friend Sub Post(ByVal action As Action)
            SyncLock _calls
                _calls.Enqueue(action)
                If Not _drainPosted Then
                    _drainPosted = True
                    _pump.BeginInvoke(New MethodInvoker(AddressOf RunNext))
                End If
            End SyncLock
        End Sub

        ''' <summary>Runs the oldest call; another request stays queued while calls remain.</summary>
        Private Sub RunNext()
            Dim action As Action
            SyncLock _calls
                action = _calls.Dequeue()
                _drainPosted = _calls.Count > 0
                If _drainPosted Then _pump.BeginInvoke(New MethodInvoker(AddressOf RunNext))
            End SyncLock
            Try
                action()
            Catch ex As Exception
                Trace.WriteLine("Event handler failed: " & ex.ToString())
            End Try
        End Sub

        ''' <summary>Runs the call on the owner thread and waits for it, for events with ByRef arguments.
        ''' Returns False when <paramref name="cancel"/> was set first.</summary>
        Friend Function Send(ByVal action As Action, ByVal cancel As WaitHandle) As Boolean
            If Not _pump.InvokeRequired Then
                action()
                Return True
            End If
            Dim done As New ManualResetEvent(False)
            Post(Sub()
                     Try
                         action()
                     Finally
                         done.Set()
                     End Try
                 End Sub)
            Return WaitHandle.WaitAny({done, cancel}) = 0
        End Function
    End Class

End Namespace
