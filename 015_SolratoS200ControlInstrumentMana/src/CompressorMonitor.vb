' Watches compressor start and stop notifications and raises two latched alarms: too many starts
' within a configured time window, and a single run longer than a configured duration. The
' constructor loads both checks from the configuration section. CompressorStarted and
' CompressorStopped update the counters and timestamps, then call CheckStatus, which sets each
' flag at most once and logs a warning. The flags stay set until ResetCompressorProblems clears
' them, and CompressorProblemExists reports whether either is set.
Imports System.Threading
Imports Solrato.ConfigurationManagement
Imports Solrato.ExceptionManagement
Imports log4net

Public Class CompressorMonitor
    Private Class CompressorMonitorConfiguration
        Public StartCountCheckEnabled As Boolean
        Public StartCountTimespan As TimeSpan
        Public StartCountErrorThreshold As Integer

        Public RunTimeCheckEnabled As Boolean
        Public RunTimeErrorThreshold As TimeSpan
    End Class
    ''' <summary>
    ''' Shared across instances, yet each constructor assigns it again with the same logger.
    ''' </summary>
    Private Shared _log As ILog
    Private ReadOnly _lockObject As New Object
    Private ReadOnly _configuration As New CompressorMonitorConfiguration
    Private _firstCompressorStartTime As DateTime = DateTime.MinValue
    Private _lastCompressorStartTime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Counts the starts in the current window and is reset to 1 whenever a new window opens.
    ''' </summary>
    Private _numberOfCompressorStartsFromTimerStart As Integer
    Private _lastCompressorRunTime As TimeSpan
    Private _hasToManyCompressorStarts As Boolean
    Private _hasTooLongCompressorRunTime As Boolean

    Private Const CompressorMonitorConfigurationSection As String = "InstrumentManagement/CompressorMonitor"
    Private Const CheckNumberOfCompressorStarts As String = "CheckNumberOfCompressorStarts"
    Private Const TimerPeriodInSeconds As String = "TimerPeriodInSeconds"
    Private Const MaxNumberOfCompressorStarts As String = "MaxNumberOfCompressorStarts"
    Private Const CheckToLongCompressorRuntime As String = "CheckToLongCompressorRunTime"
    Private Const MaxCompressorRuntime As String = "MaxCompressorRunTime"

    Public Sub New()
        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        Try
            Dim configSection As XmlManagement.XmlHashTable = DirectCast(ConfigurationManagement.ConfigurationManager.Instance.GetSection(CompressorMonitorConfigurationSection), XmlManagement.XmlHashTable)

            _configuration.StartCountCheckEnabled = Boolean.Parse(configSection.Item(CheckNumberOfCompressorStarts))
            ' The window length is read as whole seconds, while the maximum run time below goes
            ' through TimeSpan.Parse, so it uses the TimeSpan text form, for example "00:10:00"
            ' for ten minutes.
            _configuration.StartCountTimespan = TimeSpan.FromSeconds(Integer.Parse(configSection.Item(TimerPeriodInSeconds)))
            _configuration.StartCountErrorThreshold = Integer.Parse(configSection.Item(MaxNumberOfCompressorStarts))

            _configuration.RunTimeCheckEnabled = Boolean.Parse(configSection.Item(CheckToLongCompressorRuntime))
            _configuration.RunTimeErrorThreshold = TimeSpan.Parse(configSection.Item(MaxCompressorRuntime))
        Catch ex As Exception
            _log.Error("Failed to initialize the CompressorMonitor from the configuration settings. Compressor monitor is disabled")
            ExceptionManager.Instance.LogException(ex)
            _configuration.StartCountCheckEnabled = False
            _configuration.RunTimeCheckEnabled = False
        End Try
    End Sub

    Public Sub CompressorStarted()
        If _configuration.StartCountCheckEnabled Then
            SyncLock _lockObject
                _numberOfCompressorStartsFromTimerStart += 1
                ' The first start opens the window. A later start, while the count is still
                ' below the threshold and the window has elapsed, opens a new window and is
                ' counted as its first start. Once the count
                ' reaches the threshold, the window is no longer reset.
                If _numberOfCompressorStartsFromTimerStart = 1 Then
                    _firstCompressorStartTime = DateTime.Now
                ElseIf _numberOfCompressorStartsFromTimerStart < _configuration.StartCountErrorThreshold And Now.Subtract(_firstCompressorStartTime) > _configuration.StartCountTimespan Then
                    _numberOfCompressorStartsFromTimerStart = 1
                    _firstCompressorStartTime = DateTime.Now
                End If
            End SyncLock
        End If

        If _configuration.RunTimeCheckEnabled Then
            ' This start time is recorded only while the run-time check is enabled, so
            ' CompressorStopped has nothing to measure when the check is off.
            _lastCompressorStartTime = DateTime.Now
        End If

        ' This runs even when both checks are disabled, in which case CheckStatus changes nothing.
        CheckStatus()

        _log.Debug("Compressor started. No of starts: " & _numberOfCompressorStartsFromTimerStart.ToString())
    End Sub

    Public Sub CompressorStopped()
        ' The MinValue guard ignores a stop that has no recorded start. A repeated stop is also
        ' measured only once, because the start time is cleared below.
        If _configuration.RunTimeCheckEnabled AndAlso _lastCompressorStartTime <> DateTime.MinValue Then
            _lastCompressorRunTime = DateTime.Now.Subtract(_lastCompressorStartTime)
            _lastCompressorStartTime = DateTime.MinValue
            CheckStatus()

            _log.Debug("Compressor stopped. Run time: " & _lastCompressorRunTime.Duration.ToString())
        End If
    End Sub

    Private Sub CheckStatus()
        SyncLock _lockObject

            If _configuration.StartCountCheckEnabled Then
                If Not _hasToManyCompressorStarts Then
                    ' This is a strict comparison. With a threshold of 5, the flag is set on the
                    ' sixth start within a window.
                    _hasToManyCompressorStarts = (_configuration.StartCountErrorThreshold < _numberOfCompressorStartsFromTimerStart)
                    If _hasToManyCompressorStarts Then
                        _log.Warn("Compressor error: To many starts! Current number of starts " & _numberOfCompressorStartsFromTimerStart.ToString())
                    End If
                End If
            End If

            If _configuration.RunTimeCheckEnabled AndAlso Not _hasTooLongCompressorRunTime Then
                ' TimeSpan.Zero means no run has been measured, which is the state after a reset,
                ' so it never trips the flag.
                _hasTooLongCompressorRunTime = (_configuration.RunTimeCheckEnabled AndAlso _lastCompressorRunTime <> TimeSpan.Zero AndAlso _lastCompressorRunTime > _configuration.RunTimeErrorThreshold)
                If _hasTooLongCompressorRunTime Then
                    _log.Warn("Compressor: To long run time! Last run time " & _lastCompressorRunTime.Duration.ToString())
                End If
            End If
        End SyncLock

    End Sub

    Public ReadOnly Property CompressorProblemExists() As Boolean
        Get
            ' Reads the flags without taking the lock.
            Return _hasToManyCompressorStarts OrElse _hasTooLongCompressorRunTime
        End Get
    End Property

    ''' <summary>
    ''' Clears the state of both checks.
    ''' </summary>
    Public Sub ResetCompressorProblems()
        _firstCompressorStartTime = DateTime.MinValue
        _lastCompressorStartTime = DateTime.MinValue
        _hasToManyCompressorStarts = False
        _numberOfCompressorStartsFromTimerStart = 0
        ' Nothing assigns TimeSpan.Zero, the value CheckStatus treats as no recorded run.
        _lastCompressorRunTime = Nothing
        _hasTooLongCompressorRunTime = False
        _log.Debug("CompressorMonitor status have been reset")
    End Sub
End Class
