' Tracks a countdown toward the ready time of a lengthy procedure and formats the remaining time
' as display text. The estimate comes from a TimeLog, or from a fixed number of seconds given by
' the caller. Each constructor starts the log's timer; callers then poll GetCountdownTimerText and
' finish with StopAndSave or StopAndDiscard.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports System.Resources

''' <summary>
''' This class handles timing the countdowns for lengthy procedures.  It also handles
''' formatting the countdown text.
''' </summary>
Public Class CountdownTimerData
    Private _timeLog As TimeLog
    Private _countdownText As String
    Private _countdownWait As String
    Private _readyTime As DateTime
    Private _isTimeReadOnly As Boolean

    Public Sub New(ByVal countdownId As TimeLogIds)
        Dim resMan As MyResourceManager = New MyResourceManager(Me.GetType().Namespace & ".S200StatusBarMessages", Assembly.GetExecutingAssembly())

        _timeLog = New TimeLog(countdownId)
        ' The resource keys are the enum member's name, and that name plus "Wait" for the text
        ' shown once the estimate runs out. The countdown text is used as a format string, with
        ' {0} for the time.
        _countdownText = resMan.GetString(countdownId.ToString)
        _countdownWait = resMan.GetString(countdownId.ToString & "Wait")
        _readyTime = Now().AddSeconds(_timeLog.GetEstimatedTime())

        _timeLog.StartTimer()
    End Sub

    Public Sub New(ByVal countdownMessage As String)
        _timeLog = New TimeLog(countdownMessage)
        _countdownText = countdownMessage & ": {0}"
        _countdownWait = countdownMessage & "..."
        _readyTime = Now().AddSeconds(_timeLog.GetEstimatedTime())

        _timeLog.StartTimer()
    End Sub


    Public Sub New(ByVal countdownMessage As String, _
                   ByVal seconds As Integer)
        ' The "#" prefix gives this log a different key from the one the single-string constructor
        ' uses for the same message. A non-negative seconds value fixes the countdown and marks it
        ' read-only; a negative one falls back to the logged estimate.
        _timeLog = New TimeLog("#" & countdownMessage)
        If (seconds >= 0) Then
            _isTimeReadOnly = True
        Else
            seconds = _timeLog.GetEstimatedTime()
        End If
        _countdownText = countdownMessage & ": {0}"
        _countdownWait = countdownMessage & "..."
        _readyTime = Now().AddSeconds(seconds)

        _timeLog.StartTimer()
    End Sub

    Public Function GetCountdownTimerText() As String
        ' Once the remaining time passes zero the wait text is shown.
        Dim remainingTime As TimeSpan = _readyTime.Subtract(DateTime.Now)
        If (remainingTime.TotalSeconds < 0) Then
            Return _countdownWait
        Else
            Dim time As String
            ' For example, 3725 seconds left gives 1:02:05, 125 gives 2:05 and 45 gives 45.
            ' Fractions are dropped, so less than one second shows 0.
            If (remainingTime.Hours > 0) Then
                time = String.Format("{0}:{1:00}:{2:00}", remainingTime.Hours, remainingTime.Minutes, remainingTime.Seconds)
            ElseIf (remainingTime.Minutes > 0) Then
                time = String.Format("{0}:{1:00}", remainingTime.Minutes, remainingTime.Seconds)
            Else
                time = remainingTime.Seconds.ToString()
            End If
            Return String.Format(_countdownText, time)
        End If
    End Function

    Public Sub StopAndSave()
        ' A fixed countdown passes False, as StopAndDiscard does, so only estimated countdowns
        ' pass True.
        If _isTimeReadOnly Then
            _timeLog.StopTimer(False)
        Else
            _timeLog.StopTimer(True)
        End If
    End Sub

    Public Sub StopAndDiscard()
        _timeLog.StopTimer(False)
    End Sub

End Class
