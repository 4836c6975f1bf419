' A manual-run command that pauses for a set number of seconds. Start marks it Running, enables
' the stop-wait control, records the ready time and starts a WinForms timer that is stopped on its
' first tick. The tick moves the command to Ready, StopCommand moves it to Ready early, and Abort
' moves it to Bomb. OnStateChanged disables the stop control again once it had been enabled and
' the state becomes Ready or Bomb. Text parsing accepts "Wait <seconds>" between 10 seconds and
' four hours. A placeholder instance shows only "Wait".
Imports System.Globalization
Imports Solrato.ApplicationSupport
Imports Solrato.Data.ControlDataManagement
Imports Solrato.DataManagement.DataSet
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

Public Class WaitCommand
    Inherits CommandBase

    Private Const _WAIT_COMMAND As String = "Wait"
    Private Const _WAIT_MIN As Integer = 10
    ''' <summary>
    ''' 4 * 60 * 60 = 14400 seconds, so the timer interval stays at or below 14,400,000 ms and fits
    ''' in an Integer.
    ''' </summary>
    Private Const _WAIT_MAX As Integer = 4 * 60 * 60 'four hours

    ' helpers
    Private _emptyPlacholder As Boolean = False ' is a placeholder object

    ' parameters:
    Private _waitTime As Integer

    ' execution:
    Private _stopEnabled As Boolean = False
    Private _readyTime As DateTime

    Friend WithEvents _waitTimer As System.Windows.Forms.Timer

#Region " Public Properties  "

    ''' <summary>
    ''' Returns zero whenever the command is not Running; otherwise it is the time left until the
    ''' recorded ready time.
    ''' </summary>
    Public ReadOnly Property RemainingTime() As TimeSpan
        Get
            If State <> CommandStates.Running Then
                Return TimeSpan.Zero
            End If

            Return _readyTime.Subtract(DateTime.Now)
        End Get
    End Property

#End Region


#Region " Public Shared Methods  "

    Public Shared Function ParseAndVerifyWaitTime(ByVal waitTimeString As String, ByRef returnedWaitTime As Integer, ByRef returnedErrorMessage As String) As Boolean
        Dim tmpWaitTime As Double

        ' Text that does not parse becomes 0, which fails the minimum check, so the caller gets
        ' the range message rather than a separate parse error; decimals are rejected by
        ' NumberStyles.Integer.
        If Double.TryParse(waitTimeString, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, tmpWaitTime) = False Then
            tmpWaitTime = 0
        End If

        'Check valid number
        If (tmpWaitTime < _WAIT_MIN) OrElse (tmpWaitTime > _WAIT_MAX) Then
            returnedErrorMessage = "Invalid wait time. Valid range: " & _WAIT_MIN & " - " & _WAIT_MAX

            Return False
        End If

        returnedWaitTime = CInt(tmpWaitTime)
        Return True
    End Function

    ''' <summary>
    ''' A placeholder keeps a wait time of 0 and displays just the command keyword.
    ''' </summary>
    Public Shared Function CreatePlaceholderObject() As WaitCommand
        Return New WaitCommand()
    End Function

#End Region


#Region " Public Methods  "

    ''' <summary>
    ''' public constructor
    ''' </summary>
    ''' <param name="waitTime">wait time in seconds</param>
    Public Sub New(ByVal waitTime As Integer)
        MyBase.New(CommandTypes.Wait)

        ' Parameters:
        _waitTime = waitTime

        UpdateCommandText()
    End Sub

    ''' <summary>
    ''' private constructor used by placeholder factory method
    ''' </summary>
    Private Sub New()
        MyBase.New(CommandTypes.Wait)

        ' Helpers:
        _emptyPlacholder = True

        UpdateCommandText()
    End Sub

    ''' <summary>
    ''' start command execution
    ''' </summary>
    Public Overrides Sub Start()
        Try
            State = CommandStates.Running

            ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopWait, True)
            _stopEnabled = True

            ' The ready time comes from the same wait time as the timer interval, so RemainingTime
            ' counts down to the expected tick.
            _readyTime = DateTime.Now.Add(TimeSpan.FromSeconds(_waitTime))

            _waitTimer = New System.Windows.Forms.Timer
            ' The interval is in milliseconds; for example, a wait of 90 gives 90000.
            _waitTimer.Interval = _waitTime * 1000
            _waitTimer.Start()

            ' log usage
            UsageLog.LogUsage(_WAIT_COMMAND, LogClass.WIZARD, LogType.COUNT)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)

            ' If the exception came before _stopEnabled was set, OnStateChanged leaves the stop
            ' control alone.
            State = CommandStates.Bomb
        End Try
    End Sub

    ''' <summary>
    ''' called by base class when state has changed
    ''' </summary>
    Public Overrides Sub OnStateChanged()
        ' The flag ensures the stop control is disabled only by a command that actually enabled
        ' it.
        If _stopEnabled Then
            If (State = CommandStates.Bomb) OrElse
                    (State = CommandStates.Ready) Then
                ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopWait, False)
            End If
        End If
    End Sub

    Public Overrides Sub Abort()
        If State = CommandStates.Running Then
            ' Abort ends in Bomb while StopCommand ends in Ready, which lets a user stop be told
            ' apart from an abort; both discard the timer so a late tick cannot change the state.
            State = CommandStates.Bomb
        End If

        ' stop running timer, if any
        If (_waitTimer IsNot Nothing) Then
            _waitTimer.Stop()
            _waitTimer = Nothing
        End If
    End Sub

    Public Sub StopCommand() ' execute a stop
        If State = CommandStates.Running Then
            State = CommandStates.Ready
        End If

        ' stop running timer, if any
        If (_waitTimer IsNot Nothing) Then
            _waitTimer.Stop()
            _waitTimer = Nothing
        End If
    End Sub

    Public Overrides Function EditCommand(ByVal parent As System.Windows.Forms.Form) As Boolean
        Try
            ' Freeze is set for the duration of the dialog and cleared in Finally even if the
            ' dialog throws.
            Freeze = True
            If WaitDialogBox.EditCommand(parent, _waitTime) Then
                UpdateCommandText()

                Return True
            End If

            Return False
        Finally
            Freeze = False
        End Try
    End Function

    Public Overrides Sub UpdateCommandText()
        If _emptyPlacholder Then
            CommandText = _WAIT_COMMAND
        Else
            CommandText = "Wait " & _waitTime.ToString()
        End If
    End Sub

#End Region


#Region " Command Parsing  "

    Public Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean
        ' The keyword match ignores case. Returning True means the text was claimed as a Wait
        ' command: command stays Nothing and errorMessage is set when the parameters are bad,
        ' while False means another parser should try.
        If text.ToUpper.StartsWith(_WAIT_COMMAND.ToUpper) Then
            ' remove spaces at beginning and end
            text = text.Trim()
            command = Nothing

            ' parse parameters
            Dim separator() As Char = {" "c}
            ' The text is split on single spaces, so extra spaces between the keyword and the
            ' number produce more than two parts and are rejected.
            Dim splitText() As String = text.Split(separator)

            If splitText.Length <> 2 Then
                errorMessage = "Invalid number of Wait parameters, expects a single parameter"

                Return True
            End If

            ' parse time
            Dim tmpWaitTime As Integer

            If Not ParseAndVerifyWaitTime(splitText(1), tmpWaitTime, errorMessage) Then
                Return True
            End If

            ' A command is created only when the parameter count and the range checks both pass.
            command = New WaitCommand(tmpWaitTime)

            Return True
        End If

        Return False
    End Function
#End Region


#Region " Private Methods  "

    Private Sub _waitTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _waitTimer.Tick
        Try
            ' The timer is stopped and dropped on the first tick, which makes it one-shot; if a
            ' stop or abort already changed the state, the tick makes no further change.
            _waitTimer.Stop()
            _waitTimer = Nothing

            If State <> CommandStates.Running Then
                Return
            End If

            State = CommandStates.Ready
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region


End Class
