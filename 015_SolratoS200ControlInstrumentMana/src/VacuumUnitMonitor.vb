''' <summary>
''' Tracks how long a vacuum unit spends idle (PressureOk) and working, and counts failures, by
''' charging the time since the last state change to the state being left. Clone copies every
''' counter, and SubtractWith builds on it to give the difference between this monitor and an
''' earlier snapshot, so a caller can clone now and subtract later to get usage over an interval.
''' Time in the current state is not counted until the next State assignment.
''' </summary>
Public Class VacuumUnitMonitor

    Private _workingTime As TimeSpan
    Private _idleTime As TimeSpan

    'Monitor the state to calculate increments
    Private _monitorState As VacuumUnitState = VacuumUnitState.Off
    Private _stateStartTime As DateTime
    Private _errorCount As Integer

    Friend Property State() As VacuumUnitState
        Get
            Return _monitorState
        End Get
        Set(ByVal value As VacuumUnitState)
            ' Elapsed time is credited to the old state before switching. For example, Working set
            ' at 10:00 and PressureOk set at 10:05 adds 5 minutes to WorkingTime.
            Dim now As DateTime = DateTime.Now
            Select Case _monitorState
                Case VacuumUnitState.PressureOk
                    _idleTime = _idleTime.Add(now.Subtract(_stateStartTime))
                Case VacuumUnitState.Working
                    _workingTime = _workingTime.Add(now.Subtract(_stateStartTime))
                ' A failure is counted when the Failure state is left, not when it is entered, so
                ' a failure still in progress is not yet in ErrorCount.
                Case VacuumUnitState.Failure
                    _errorCount += 1
            End Select
            ' Assigning the same state again still credits the elapsed time and restarts the
            ' clock, so no time is lost.
            _stateStartTime = now
            _monitorState = value
        End Set
    End Property

    Public ReadOnly Property IdleTime() As TimeSpan
        Get
            Return _idleTime
        End Get
    End Property

    Public ReadOnly Property WorkingTime() As TimeSpan
        Get
            Return _workingTime
        End Get
    End Property

    Public ReadOnly Property ErrorCount() As Integer
        Get
            Return _errorCount
        End Get
    End Property

    Friend Sub New()
        _monitorState = VacuumUnitState.Off
        _workingTime = TimeSpan.Zero
        _idleTime = TimeSpan.Zero

        _monitorState = VacuumUnitState.Off
        _stateStartTime = DateTime.Now
        _errorCount = 0
    End Sub

    Friend Function Clone() As VacuumUnitMonitor
        Return New VacuumUnitMonitor() With {._workingTime = _workingTime, _
                                            ._idleTime = _idleTime, ._monitorState = _monitorState, _
                                            ._stateStartTime = _stateStartTime, _
                                            ._errorCount = _errorCount}
    End Function

    Public Function SubtractWith(ByVal vacuumUnitSnapshot As VacuumUnitMonitor) As VacuumUnitMonitor
        ' The clone keeps this monitor's state and start time, and only the three counters become
        ' differences. For example, 30 working minutes minus a snapshot's 20 gives 10.
        Dim tmpSnaphshot As VacuumUnitMonitor = Clone()
        tmpSnaphshot._workingTime = _workingTime.Subtract(vacuumUnitSnapshot._workingTime)
        tmpSnaphshot._idleTime = _idleTime.Subtract(vacuumUnitSnapshot._idleTime)
        tmpSnaphshot._errorCount = _errorCount - vacuumUnitSnapshot._errorCount

        Return tmpSnaphshot
    End Function

End Class
