' Runs the instrument's standby mode by queuing "standby" commands on a communication link and
' turning the status lines it prints into shared state and StandbyEvent notifications.
' StartStandby and StopStandby queue the commands. In their waiting paths they pump the UI message
' loop every 50 ms until the link is idle, then turn a nonzero exit code into an
' InstrumentManagerException. Stdout from both links goes through one parser, which writes
' InstrumentManager.Instance.State.StandbyState and raises StandbyEvent. Exit codes that arrive as
' events are passed to InstrumentManager's unhandled-exception event instead of being thrown.
#Region " StandbyControl "

Public Class StandbyControl

  ' Communication link events handled by this application
  Friend WithEvents standbyCommunicationLink As BCommunicationLink
  Friend WithEvents standbyMonitorCommunicationLink As BCommunicationLink

  Private Shared _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod.DeclaringType)


  ''' <summary>
  ''' Set True only by a non-waiting start, so failures of the command link are then reported
  ''' through standbyCommunicationLink_ExitcodeEvent. The waiting paths set it False because they
  ''' check LastExitcode themselves and throw; this keeps one failure from being reported twice.
  ''' </summary>
  Private _reportInstrumentErrors As Boolean = False

#Region " Constructor "

  Public Sub New()

    ' Standby
    standbyCommunicationLink = New BCommunicationLink
    standbyMonitorCommunicationLink = New BCommunicationLink

  End Sub

#End Region

#Region " Events "


  ''' <summary>
  ''' The event that is fired when the standby state changes.
  ''' </summary>
  Public Event StandbyEvent(ByVal sender As Object, ByVal e As StandbyEventArgs)


#End Region    ' Events 

#Region " Standby "


  ' Starts monitoring the instrument's standby status
  Friend Sub StartStandby(ByVal waitUntilStarted As Boolean)
    If Not waitUntilStarted Then
      _reportInstrumentErrors = True

      ' Start monitoring standby
      standbyCommunicationLink.QueueSpawn = "standby s"
    Else
      _reportInstrumentErrors = False
      ' When standby is already RUN or STARTING, both "standby s" and "standby m" are queued and
      ' awaited, and this branch does not check the exit code.
      If InstrumentManager.Instance.State.StandbyState = StandbyState.RUN Or InstrumentManager.Instance.State.StandbyState = StandbyState.STARTING Then
        standbyCommunicationLink.QueueSpawn = "standby s"
        standbyCommunicationLink.QueueSpawn = "standby m"
        ' Polls every 50 ms while DoEvents keeps the window responsive, so the caller blocks until
        ' the queued commands finish.
        While InstrumentManager.IsBusy(standbyCommunicationLink)
          System.Windows.Forms.Application.DoEvents()
          Threading.Thread.Sleep(50)
        End While
      Else
        standbyCommunicationLink.QueueSpawn = "standby s"
        While InstrumentManager.IsBusy(standbyCommunicationLink)
          System.Windows.Forms.Application.DoEvents()
          Threading.Thread.Sleep(50)
        End While
        ' A nonzero exit code becomes a StandbyFailure exception that wraps an InstrumentException
        ' built from that code; the "Standby Started" log is then skipped.
        If standbyCommunicationLink.LastExitcode <> 0 Then

          Dim instrumentError As Solrato.S200.Control.InstrumentManagement.InstrumentException
          instrumentError = New Solrato.S200.Control.InstrumentManagement.InstrumentException(standbyCommunicationLink.LastExitcode)

          Throw New InstrumentManagerException(InstrumentManagerExceptionType.StandbyFailure, instrumentError)

        End If
        If _log.IsInfoEnabled Then _log.Info("Standby Started")
      End If
    End If
  End Sub

  ' Stops monitoring the instrument's standby status
  Friend Sub StopStandby()
    ' When the state is already IDLE, nothing is queued, nothing is logged and no exception can
    ' occur.
    If InstrumentManager.Instance.State.StandbyState <> StandbyState.IDLE Then
      _reportInstrumentErrors = False
      standbyCommunicationLink.QueueSpawn = "standby e"
      While InstrumentManager.IsBusy(standbyCommunicationLink)
        System.Windows.Forms.Application.DoEvents()
        Threading.Thread.Sleep(50)
      End While
      If standbyCommunicationLink.LastExitcode <> 0 Then

        Dim instrumentError As Solrato.S200.Control.InstrumentManagement.InstrumentException
        instrumentError = New Solrato.S200.Control.InstrumentManagement.InstrumentException(standbyCommunicationLink.LastExitcode)

        Throw New InstrumentManagerException(InstrumentManagerExceptionType.StandbyFailure, instrumentError)

      End If
      If _log.IsInfoEnabled Then _log.Info("Standby Ended")
    End If
  End Sub

#End Region

#Region " Standby Communication "

  Private Sub standbyMonitorCommunicationLink_StdoutEvent(ByVal Line As String) Handles standbyMonitorCommunicationLink.StdoutEvent
    Dim Sec As Integer
    If _log.IsDebugEnabled Then _log.Debug("standbyMonitorCommunicationLink_StdoutEvent=" + Line)

    ' The line should be "SX" where X is the standby state
    If StrComp(Left(Line, 1), "S", CompareMethod.Text) = 0 Then
      ' Drops the leading letter, so "SR" leaves "R" and maps to RUN. The first letter is compared
      ' case-insensitively and the rest is uppercased, so "sr" also maps to RUN.
      Line = Mid(Line, 2)
      Select Case Line.ToUpper
        Case "N" : InstrumentManager.Instance.State.StandbyState = StandbyState.IDLE
        Case "S" : InstrumentManager.Instance.State.StandbyState = StandbyState.STARTING
        Case "R" : InstrumentManager.Instance.State.StandbyState = StandbyState.RUN
        Case "E" : InstrumentManager.Instance.State.StandbyState = StandbyState.ENDING
        Case Else
          If _log.IsErrorEnabled Then _log.Error("StandbyMonitorHL_Stdout: Unexpected standby status 'S" + Line + "'")
      End Select

      ' The line should be "TX" where X is the time in seconds left before 
      '          the instrument shuts down if standby is activated
    ElseIf StrComp(Left(Line, 1), "T", CompareMethod.Text) = 0 Then
      ' The text after "T" is converted implicitly to Integer, so "T30" gives 30. For "S" lines
      ' Sec stays 0.
      Sec = Mid(Line, 2)
    End If

    ' The line shall not be treated if the status is RUN and the time has not ended.
    If Not (InstrumentManager.Instance.State.StandbyState = StandbyState.RUN And Sec = 0) Then
      ' Reached unless the state is RUN and Sec is 0. In RUN, an "SR" line (Sec 0) raises nothing,
      ' while "T30" raises RUN with 30. Every other state raises the event for both S and T lines.
      If _log.IsDebugEnabled Then _log.Debug("Standby state=" + InstrumentManager.Instance.State.StandbyState.ToString + " Time=" + Sec.ToString)
      RaiseEvent StandbyEvent(Me, New StandbyEventArgs(InstrumentManager.Instance.State.StandbyState, Sec))
    End If

  End Sub

  Private Sub standbyCommunicationLink_StdoutEvent(ByVal Line As String) Handles standbyCommunicationLink.StdoutEvent
    ' Output from the command link is parsed exactly like monitor output, so command replies also
    ' update the shared state.
    standbyMonitorCommunicationLink_StdoutEvent(Line)
  End Sub


  Private Sub standbyMonitorCommunicationLink_ExitcodeEvent(ByVal [Exitcode] As Integer, ByVal [Shutdown] As Boolean) Handles standbyMonitorCommunicationLink.ExitcodeEvent
    Select Case [Exitcode]
      ' Codes 0, 2 and 3 are ignored. Any other code is reported only when Shutdown is False.
      Case 0, 2, 3    ' Normal shutdown ok, canceled, warning

      Case Else
        If Not [Shutdown] Then
          If _log.IsDebugEnabled Then _log.Debug("standbyMonitorCommunicationLink_ExitcodeEvent=" + [Exitcode].ToString + " Shutdown=" + [Shutdown].ToString)
          Dim instrumentError As Solrato.S200.Control.InstrumentManagement.InstrumentException
          instrumentError = New Solrato.S200.Control.InstrumentManagement.InstrumentException([Exitcode])

          'RaiseEvent Unhandled Exceptions
          InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(instrumentError)

        End If
    End Select
  End Sub

  Private Sub standbyCommunicationLink_ExitcodeEvent(ByVal [Exitcode] As Integer, ByVal [Shutdown] As Boolean) Handles standbyCommunicationLink.ExitcodeEvent
    Try
      ' When reporting is on, unlike the monitor handler, code 3 is reported here; only 0 and 2
      ' are ignored.
      If Not _reportInstrumentErrors Then Exit Sub

      Select Case [Exitcode]
        Case 0, 2    ' Normal shutdown ok, canceled
          Exit Sub
        Case Else
          ' For any code other than 0 or 2, a True Shutdown flag suppresses the report.
          If [Shutdown] Then Exit Sub

      End Select

      Dim instrumentError As Solrato.S200.Control.InstrumentManagement.InstrumentException
      instrumentError = New Solrato.S200.Control.InstrumentManagement.InstrumentException([Exitcode])

      'RaiseEvent Unhandled Exceptions
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(instrumentError)

    Catch ex As Exception
      'RaiseEvent Unhandled Exceptions
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
    End Try

  End Sub

#End Region

End Class

#End Region
