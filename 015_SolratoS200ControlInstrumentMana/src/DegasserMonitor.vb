''' -----------------------------------------------------------------------------
''' <summary>
''' Public class that returns information about the degasser unit
'''     monitor information.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class DegasserMonitor
    ' Member variables
    Private _workingTime As TimeSpan
    Private _idleTime As TimeSpan
    Private _currentState As InternalDegasserState
    Private _stateStartTime As DateTime
    Private _errorCount As Integer

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This returns the state of the degasser process.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Property DegasserState() As InternalDegasserState
        Get
            ' Setting the state closes the interval of the state being left and starts a new
            ' one. Time in Off is never accumulated.
            DegasserState = _currentState
        End Get
        Set(ByVal Value As InternalDegasserState)
            Dim currentTime As DateTime = DateTime.Now
            Select Case _currentState
                Case InternalDegasserState.Ok
                    ' Example: Ok from 10:00:00 until a change at 10:05:30 adds 5 min 30 s to
                    ' IdleTime.
                    _idleTime = _idleTime.Add(currentTime.Subtract(_stateStartTime))
                Case InternalDegasserState.Working
                    _workingTime = _workingTime.Add(currentTime.Subtract(_stateStartTime))
                Case InternalDegasserState.Failure
                    ' A failure is counted when the state leaves Failure, not when it enters
                    ' it, and time in Failure is not accumulated. Setting Failure again while
                    ' already in Failure counts one more error.
                    _errorCount += 1
            End Select

            _stateStartTime = currentTime
            _currentState = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This retrieves the time in Idle during a run.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property IdleTime() As TimeSpan
        Get
            IdleTime = _idleTime
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This retrieves the time in Working during a run.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property WorkingTime() As TimeSpan
        Get
            WorkingTime = _workingTime
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This retrieves the number of errors during run.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ErrorCount() As Integer
        Get
            ErrorCount = _errorCount
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub New()
        _currentState = InternalDegasserState.Off
        _workingTime = TimeSpan.Zero
        _idleTime = TimeSpan.Zero
        _currentState = InternalDegasserState.Off
        _stateStartTime = DateTime.Now
        _errorCount = 0
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create new instance of DegasserMonitor, copied from current one
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function Clone() As DegasserMonitor
        ' Copies the start time of the open interval, so the clone closes that interval from
        ' the same moment.
        Return New DegasserMonitor() With { _
                ._workingTime = _workingTime, _
                ._idleTime = _idleTime, _
                ._currentState = _currentState, _
                ._stateStartTime = _stateStartTime, _
                ._errorCount = _errorCount _
                }
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Subtract DegasserMonitors and return the result in a new DegasserMonitor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function SubtractWith(ByVal degasserSnapshot As DegasserMonitor) As DegasserMonitor
        ' Times and error count are this value minus the snapshot; state and start time come
        ' from this instance. Example: 12 min working now and 5 min in the snapshot gives 7
        ' min. Time in a still-open interval is in neither until the state changes.
        Dim diff As DegasserMonitor = Clone()
        diff._workingTime = _workingTime.Subtract(degasserSnapshot._workingTime)
        diff._idleTime = _idleTime.Subtract(degasserSnapshot._idleTime)
        diff._errorCount = _errorCount - degasserSnapshot._errorCount
        Return diff
    End Function

End Class
