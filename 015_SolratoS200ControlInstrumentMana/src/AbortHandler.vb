Imports System.Windows.Forms
Imports log4net

''' <summary>
''' Carries out InstrumentManager.Abort and AbortReset: aborts the method and the commands running
''' on the instrument, resets the instrument, restarts its status processes and puts it back into
''' standby, where buffer flows until the next method.
''' </summary>
Friend Class AbortHandler

    Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private Shared ReadOnly _timeout As New TimeSpan(0, 1, 0)

    Private _abortCommunicationLink As New BCommunicationLink
    Private _recoveringAfterAbort As Boolean
    Private _terminateAbortRecover As Boolean

    Friend ReadOnly Property GetCommunicationLink() As BCommunicationLink
        Get
            Return _abortCommunicationLink
        End Get
    End Property

    ''' <summary>True while the instrument recovers after a successful abort reset.</summary>
    Friend Property RecoveringAfterAbort() As Boolean
        Get
            Return _recoveringAfterAbort
        End Get
        Set(ByVal value As Boolean)
            _recoveringAfterAbort = value
        End Set
    End Property

    ''' <summary>Set by an abort during the recovery; the recovery then stops.</summary>
    Friend Property TerminateAbortRecover() As Boolean
        Get
            Return _terminateAbortRecover
        End Get
        Set(ByVal value As Boolean)
            _terminateAbortRecover = value
        End Set
    End Property

    ''' <summary>The links that run commands an abort ends.</summary>
    Private Function CommandLinks() As BCommunicationLink()
        With InstrumentManager.Instance
            Return New BCommunicationLink() {.ChipControlItem.dockCommunicationLink, .ChipControlItem.commandCommunicationLink, _
                .RackControlItem.rackCommunicationLink, .StandByControlItem.standbyCommunicationLink, .InstrumentFileHandlerItem.GetCommunicationLink}
        End With
    End Function

    ''' <summary>The links of the status processes (standby monitor, devstate, evpump).</summary>
    Private Function StatusLinks() As BCommunicationLink()
        With InstrumentManager.Instance
            Return New BCommunicationLink() {.StandByControlItem.standbyMonitorCommunicationLink, .InstrumentStateMonitor.stateComLink, _
                .MethodControlItem.runData.eventCommunicationLink}
        End With
    End Function

    ''' <summary>Aborts the running method and kills the commands; an abort during the recovery ends it.</summary>
    Friend Sub Abort()
        DebugLog("Abort")
        If _recoveringAfterAbort Then _terminateAbortRecover = True
        If InstrumentManager.Instance.State.MethodState > MethodState.IDLE Then InstrumentManager.Instance.MethodControlItem.Abort()
        For Each link As BCommunicationLink In CommandLinks()
            If link.Busy Then link.Kill()
        Next
    End Sub

    Friend Function Wait4AbortedCommand() As Boolean
        Return WaitWhile(Function() Array.Exists(CommandLinks(), Function(link) link.Busy))
    End Function

    ''' <summary>Waits until the method server has reported the aborted run ready.</summary>
    Friend Function Wait4AbortMethod() As Boolean
        Return WaitWhile(Function() InstrumentManager.Instance.State.MethodState > MethodState.IDLE)
    End Function

    ''' <summary>Ends the status processes and resets the instrument ("Error Reset" in cmd.ini);
    ''' with wash the docked chip's flow system is primed afterwards.</summary>
    Friend Sub AbortReset(ByVal wash As Boolean)
        DebugLog("Abort reset, wash=" & wash.ToString())
        For Each link As BCommunicationLink In StatusLinks()
            If link.Busy Then link.Kill()
        Next
        Dim command As String = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch("Error Reset", "")
        If wash AndAlso InstrumentManager.Instance.State.ChipState = ChipState.DOCKED Then command &= vbLf & "sequence -q dockprim.seq"
        _abortCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        _abortCommunicationLink.QueueSpawn = command
    End Sub

    ''' <summary>True when the reset has ended in time with exit code 0 and the link still connected.</summary>
    Friend Function Wait4AbortReset() As Boolean
        If Not WaitWhile(Function() _abortCommunicationLink.Busy OrElse Array.Exists(StatusLinks(), Function(link) link.Busy)) Then Return False
        Return _abortCommunicationLink.ConnectionState = BCommunicationLinkConnectionState.Connected AndAlso _abortCommunicationLink.LastExitcode = 0
    End Function

    Friend Sub StartStatusProcesses()
        InstrumentManager.Instance.systemInitiation.StartStatusProcesses()
    End Sub

    ''' <summary>Waits until the status processes run.</summary>
    Friend Sub Wait4StatusProcesses()
        WaitWhile(Function() Not Array.TrueForAll(StatusLinks(), Function(link) link.Busy))
    End Sub

    ''' <summary>Puts the instrument into standby after the recovery.</summary>
    Friend Sub AbortReady()
        InstrumentManager.Instance.StandByControlItem.StartStandby(False)
    End Sub

    Friend Sub DebugLog(ByVal message As String)
        If _log.IsDebugEnabled Then _log.Debug(message)
    End Sub

    ''' <summary>Pumps messages while the condition holds, at most a minute and until an abort
    ''' ends the recovery; True when the condition has ended.</summary>
    Private Function WaitWhile(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadLine As Date = Now.Add(_timeout)
        While condition() AndAlso Now < deadLine
            If _recoveringAfterAbort AndAlso _terminateAbortRecover Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return Not condition()
    End Function

End Class
