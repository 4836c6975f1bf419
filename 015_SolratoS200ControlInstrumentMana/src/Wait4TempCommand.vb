' Runs a custom command's wait-for-temperature step by spawning a configured command batch on a
' communication link, then ends the custom command when the link reports an exit code. The
' constructor starts at once or, if the link is busy, stays Pending until the link's next exit
' code event starts it. Exit codes 0, 2 and 3 end the custom command with ExitCommand, and any
' other code ends it with that code as an error. A "standby e" batch may be queued after the wait,
' and its own exit code then ends the command. On reaching Ready the link reference is dropped, so
' exit codes from the link no longer reach this object.
Imports System.Reflection
Imports Solrato.LogManagement

Public Class Wait4TempCommand
	''' <summary>
	''' Shared logger, also used by the shared Log method so other code can write under this class's
	''' logger.
	''' </summary>
	Private Shared _log As log4net.ILog = LogManager.GetLogger(MethodInfo.GetCurrentMethod.DeclaringType)
	Public Event Ready(ByVal sender As Object, ByVal e As EventArgs)
	''' <summary>
	''' The link passed to the constructor replaces this one, and because the field is WithEvents,
	''' assigning Nothing detaches the ExitcodeEvent handler.
	''' </summary>
	Private WithEvents _temperatureCommunicationLink As New BCommunicationLink
	Private WithEvents _customCommand As CustomCommand
	Private _temperature As String
	Private _wait4TempState As Wait4TempStates = Wait4TempStates.Pending
	''' <summary>
	''' Records why the wait ended. It is set before the link is killed or the command ended, so the
	''' exit code handler can tell a requested termination from a timeout or failure.
	''' </summary>
	Private _wait4TempStopReason As Wait4TempStopReasons = Wait4TempStopReasons.None
	''' <summary>
	''' Set in StartWait4Temp from the standby state and consumed once by the exit code handler.
	''' </summary>
	Private _needsToStopStandby As Boolean = False
	Private Enum Wait4TempStopReasons
		None
		Terminated
		Failure
		Ready
	End Enum

#Region " Properties"
	''' <summary>
	''' StoppingStandby and Ready count as not busy, so Busy turns false as soon as "standby e" is
	''' queued.
	''' </summary>
	Public ReadOnly Property Busy() As Boolean
		Get
			Return (_wait4TempState = Wait4TempStates.Pending OrElse _wait4TempState = Wait4TempStates.WaitingForTemperature)
		End Get
	End Property

	Public ReadOnly Property State() As Wait4TempStates
		Get
			Return _wait4TempState
		End Get
	End Property
#End Region

#Region " Public methods "
	''' <summary>
	''' If the link is busy, the start is deferred: the state is Pending and the next ExitcodeEvent
	''' calls StartWait4Temp.
	''' </summary>
	Friend Sub New(ByVal customCommand As CustomCommand, ByVal temperature As String, ByVal temperatureCommunicationLink As BCommunicationLink)
		_customCommand = customCommand
		_temperature = temperature
		_temperatureCommunicationLink = temperatureCommunicationLink
		If _log.IsDebugEnabled Then _log.Debug(String.Format("New Wait4Temp CustomCommandId={0}, hashcode={1}", customCommand.Id, Me.GetHashCode.ToString))
		With temperatureCommunicationLink
			If Not .Busy Then
				StartWait4Temp()
			Else
				SetWait4TempState(Wait4TempStates.Pending)
			End If
		End With
	End Sub

	''' <summary>
	''' Acts only while the wait runs in the instrument. It marks the reason Terminated and kills
	''' the link, and the resulting exit code event ends the custom command.
	''' </summary>
	Public Sub Terminate()

		If Not _customCommand.IsRunning Then
			_log.Info("Teminate wait4temp not possible")
			Exit Sub
		End If
		Select Case _wait4TempState
			Case Wait4TempStates.WaitingForTemperature
				With _temperatureCommunicationLink
					If .Busy Then
						_log.Info("Teminate")
						_wait4TempStopReason = Wait4TempStopReasons.Terminated
						.Kill()
					Else
						_log.Info("Terminate wait4temp not running in the instrument")
					End If
				End With
			Case Else
				_log.Error("Teminate cannot be performed in state = " & _wait4TempState.ToString)
		End Select
	End Sub

	Friend Shared Sub Log(ByVal logString As String)
		_log.Debug(logString)
	End Sub

#End Region

#Region " Private methods "

	''' <summary>
	''' Clearing the WithEvents link on Ready unhooks the exit code handler, so Ready is final for
	''' this object.
	''' </summary>
	Private Sub SetWait4TempState(ByVal newState As Wait4TempStates)
		_log.Debug("State=" & newState.ToString)
		_wait4TempState = newState
		If newState = Wait4TempStates.Ready Then
			_temperatureCommunicationLink = Nothing
		End If
	End Sub

	''' <summary>
	''' When the custom command is no longer running it only logs, so Ready is not raised twice.
	''' With a nonzero exit code the exit action is ignored and the command ends with that error
	''' code.
	''' </summary>
	Private Sub KillCustomCommand(ByVal exitCode As Integer, ByVal exitAction As CustomCommandExitAction)
		If _customCommand.IsRunning Then
			If _log.IsDebugEnabled Then _log.Debug(String.Format("KillCustomCommand: ExitCode={0}, ExitAction={1}", exitCode, exitAction.ToString))
			If exitCode = CustomCommandOS9ExitCode.None Then
				_customCommand.Terminate(exitAction)
			Else
				_customCommand.TerminateWithErrorCode(exitCode)
			End If
			SetWait4TempState(Wait4TempStates.Ready)
			RaiseEvent Ready(Me, New EventArgs)
		Else
			_log.Info("Ignoring KillCustomCommand: ExitCode=" & exitCode.ToString & " ExitAction=" & exitAction.ToString)
		End If
	End Sub

	''' <summary>
	''' Exit codes 0, 2 and 3 are not failures. Any other last code, e.g. 5, ends the command with
	''' error code 5 and ExitMethod, and the function returns True; otherwise it returns False.
	''' </summary>
	Private Function CheckForInstrumentFailure() As Boolean
		With _temperatureCommunicationLink
			If .LastExitcode <> 0 AndAlso (.LastExitcode <> 2 AndAlso .LastExitcode <> 3) Then
				' An instrument error has occurred.
				_log.Error("CheckForFailure: " & _temperatureCommunicationLink.LastExitcode)
				_wait4TempStopReason = Wait4TempStopReasons.Failure
				KillCustomCommand(.LastExitcode, CustomCommandExitAction.ExitMethod)
				Return True
			End If
		End With
	End Function

	Private Sub StartWait4Temp()
		Try
			_log.Debug("->StartWait4Temp")
			Dim instrumentManager As InstrumentManager = InstrumentManager.Instance
			With instrumentManager
				If CheckForInstrumentFailure() Then
					' Kill pending Wait4Temp
					Exit Sub
				End If
				' Is the set temperature set and is stable?
				If .InstrumentState.TemperatureStabile AndAlso System.Math.Abs(System.Convert.ToSingle(_temperature) - .InstrumentState.ReferenceTemperature) < 0.001 Then
					' Example: requested "25" against a stable reference of 25.0004 differs by
					' less than 0.001, so nothing is spawned and the command ends with
					' ExitCommand.
					_wait4TempStopReason = Wait4TempStopReasons.Ready
					_log.Debug("Temperature is already correctly set and stabile, ignore wait4temp")
					KillCustomCommand(CustomCommandOS9ExitCode.None, CustomCommandExitAction.ExitCommand)
					Exit Sub
				End If
				' Stop standby if it is running => stop it before start waiting for temp
				Select Case .InstrumentState.StandbyState
					' Is <= IDLE matches UNDEF and IDLE by enum order, and ENDING is matched
					' explicitly.
					Case Is <= StandbyState.IDLE, StandbyState.ENDING
						_needsToStopStandby = True
						_log.Debug("Needs to stop standby")
				End Select
				' An empty batch means the command configuration has no "Command Wait4Temp"
				' definition.
				Dim wait4TempCommand As String = .CommandConfiguration.GetCommandBatch("Command Wait4Temp", "Temp=" & _temperature)
				If wait4TempCommand.Equals("") Then
					_log.Error("Missing command definition")
					_wait4TempStopReason = Wait4TempStopReasons.Failure
					KillCustomCommand(CustomCommandOS9ExitCode.Wait4TempMissingCommandDefinition, CustomCommandExitAction.ExitMethod)
					Exit Sub
				End If
				_log.Debug("Starting wait for temperature sequence: " & wait4TempCommand)
				' Set before queuing, because the exit code handler starts a wait only from
				' Pending.
				SetWait4TempState(Wait4TempStates.WaitingForTemperature)
				' Start wait4temp
				_temperatureCommunicationLink.QueueSpawn = wait4TempCommand
				Try
					_log.Debug("->Wait4Temp event")
					InstrumentManager.Instance.FireWait4TempEvent(Me)
				Finally
					_log.Debug("<-Wait4Temp event")
				End Try
			End With
		Catch ex As Exception
			' Any exception, including non-numeric temperature text in Convert.ToSingle, ends the
			' command with Wait4TempException and ExitMethod.
			_log.Error("**Exception")
			InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
			' Exitcode = Wait4TempException, exitaction = ExitMethod
			KillCustomCommand(CustomCommandOS9ExitCode.Wait4TempException, CustomCommandExitAction.ExitMethod)
		Finally
			_log.Debug("<-StartWait4Temp")
		End Try

	End Sub

	''' <summary>
	''' Handles the exit code of whatever batch the link last ran: a foreign batch while Pending,
	''' the wait batch itself, or the "standby e" batch.
	''' </summary>
	Private Sub _temperatureCommunicationLink_ExitcodeEvent(ByVal exitcode As Integer, ByVal shutdown As Boolean) Handles _temperatureCommunicationLink.ExitcodeEvent
		' Started wait4temp has ended
		Try
			_log.Debug("->ExitcodeEvent hashcode=" & GetHashCode.ToString)
			Select Case _wait4TempState
				' The link was busy at construction; its earlier batch has just ended, so the wait
				' can start now.
				Case Wait4TempStates.Pending
					' Command has not been sent yet (wait4temp is probably initiated from qc or set temp from browser)
					StartWait4Temp()
				Case Else
					' Command is running
					' Its possible that wait4temp has ended when the custcmd is terminated
					If Not _customCommand.IsRunning Then
						_log.Debug("Custom command already terminated.")
						Exit Try
					End If
					' On shutdown no batch is queued and the command is not terminated here;
					' listeners only get Ready.
					If shutdown Then
						' Instrument shutdown: do not send commands or anything
						_log.Debug("Instrument shutdown, don't try to stop custcmd")
						' Kill is done without exitcode and with exitaction = ExitMethod in OnConnectionstateReady in InstrumentManager
						_wait4TempStopReason = Wait4TempStopReasons.Failure
						RaiseEvent Ready(Me, New EventArgs)
						Exit Try
					End If
					' True for codes 2 or 3 unless Terminate caused them, e.g. 3 with reason None
					' gives True.
					Dim timeoutOrError As Boolean = ((exitcode = 2 OrElse exitcode = 3) AndAlso Not (_wait4TempStopReason = Wait4TempStopReasons.Terminated))
					' After a normal end (0) or a Terminate-caused abort (2), "standby e" is
					' queued once. Clearing the flag makes the standby batch's exit code fall
					' through to the mapping below and end the command.
					If _needsToStopStandby AndAlso _wait4TempState = Wait4TempStates.WaitingForTemperature Then
						_needsToStopStandby = False
						If Not timeoutOrError Then
							If exitcode = 2 OrElse exitcode = CustomCommandOS9ExitCode.None Then
								If exitcode = 2 Then	' aborted
									_wait4TempStopReason = Wait4TempStopReasons.Terminated
								Else
									_wait4TempStopReason = Wait4TempStopReasons.Ready
								End If
								SetWait4TempState(Wait4TempStates.StoppingStandby)
								_temperatureCommunicationLink.QueueSpawn = "standby e"
								Exit Try
							End If
						End If
					End If
					' Codes 2 and 3 keep an already recorded reason. Otherwise it becomes
					' Terminated, and the command still exits with ExitCommand only.
					If exitcode = 2 OrElse exitcode = 3 Then
						' Terminated, timeout or error
						If _wait4TempStopReason = Wait4TempStopReasons.None Then
							' Only set if not set to error in CheckForInstrumentFailure()
							_wait4TempStopReason = Wait4TempStopReasons.Terminated
						End If
						KillCustomCommand(CustomCommandOS9ExitCode.None, CustomCommandExitAction.ExitCommand)
					ElseIf exitcode = CustomCommandOS9ExitCode.None Then
						' Ready
						If _wait4TempStopReason = Wait4TempStopReasons.None Then
							_wait4TempStopReason = Wait4TempStopReasons.Ready
						End If
						KillCustomCommand(CustomCommandOS9ExitCode.None, CustomCommandExitAction.ExitCommand)
					Else
						' Error reason other than above
						_wait4TempStopReason = Wait4TempStopReasons.Failure
						' Unknown codes are passed on as the error code, which ends the whole
						' method.
						KillCustomCommand(exitcode, CustomCommandExitAction.ExitMethod)
					End If
			End Select
		Catch ex As Exception
			' Exceptions are reported wrapped as Wait4TempOS9ExitCode rather than rethrown into
			' the link's event source.
			InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException(InstrumentManagerExceptionType.Wait4TempOS9ExitCode, ex))
		Finally
			_log.Debug("<-ExitcodeEvent hashcode=" & GetHashCode.ToString)
		End Try
	End Sub

	''' <summary>
	''' Runs when the method server has already aborted the custom command. It only stops the
	''' instrument batch and finishes without calling KillCustomCommand.
	''' </summary>
	Private Sub _customCommand_OnAborted(ByVal sender As Object, ByVal e As CustomCommandEventArgs) Handles _customCommand.OnAborted
		_log.Debug("Terminated from method server")
		With _temperatureCommunicationLink
			If .Busy Then
				_log.Info("Teminate instrument")
				.Kill()
			Else
				_log.Info("Wait4temp not running in the instrument")
			End If
		End With
		SetWait4TempState(Wait4TempStates.Ready)
		RaiseEvent Ready(Me, New EventArgs)
	End Sub

#End Region

End Class
