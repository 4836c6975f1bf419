' Tracks the instrument's live status and sends temperature and error-reset commands to it. A
' long-running status command on stateComLink writes lines that are split on semicolons, and each
' item is routed by its first letter to a handler. Handlers update fields here or in the shared
' StateMachine, add run events, log usage, and raise the temperature and light events. The
' temperature setters and RunErrorReset queue a configured command batch on their own link, then
' poll it with DoEvents and 50 ms sleeps until it is idle or a timeout passes. A degasser or
' vacuum unit failure starts restart attempts on new links that share the status link's COM port,
' capped by a configured maximum. When the status link exits or disconnects, device states are
' reset to off and the accumulated usage is added to the usage log.
Imports System.Threading
Imports System.Globalization
Imports Solrato.S200.SharedModules.Framework
Imports Microsoft.VisualBasic
Imports Solrato.Windows.Forms.RackTray
Imports Solrato.Data.ControlDataManagement

''' <summary>
''' Properties return either fields written by the status handlers below or values held in the
''' StateMachine, so a reader sees whatever the most recent status item set.
''' </summary>
Public Class InstrumentState

    ''' <summary>
    ''' Shared state holder: connection, chip, degasser and vacuum unit states are written to it and
    ''' read back from it rather than stored here.
    ''' </summary>
    Private _stateMachine As StateMachine
    ''' <summary>
    ''' Written only by HandlePaletteStatus; an unrecognised palette letter leaves the previous
    ''' value in place.
    ''' </summary>
    Private _rackStatus As RackStates
    Private _rackBase As RackBase
    Private _prerunRackBase As RackBase

    Private _rackTrayLoaded As Boolean = False
    ''' <summary>
    ''' Becomes True on the first SetRackTrayLoaded call and is never cleared here, so a False
    ''' RackTrayLoaded can be told apart from a tray state that was never reported.
    ''' </summary>
    Private _knownRackTrayLoadedState As Boolean = False

    Private _rack1Id As Integer
    Private _rack2Id As Integer

    ''' <summary>
    ''' Link used by SetAnalysisTemperature; its exit handler sets ComLinkTag to "E" when the
    ''' command ends with an unexpected exit code.
    ''' </summary>
    Friend WithEvents temperatureCommunication As New BCommunicationLink

    Friend WithEvents _errorResetComLink As New BCommunicationLink

    Friend WithEvents _rackTemperatureComLink As New BCommunicationLink

    ''' <summary>
    ''' Set to the requested value by SetRackTemperature and then overwritten by each rack
    ''' temperature ("A") status item; -1 means unknown or unparsable.
    ''' </summary>
    Private _actualRackTemperature As Integer
    Private _referenceRackTemperature As Integer
    ''' <summary>
    ''' True only after a waited SetRackTemperature finished with exit code 0 inside its timeout;
    ''' every new request clears it first.
    ''' </summary>
    Private _rackTemperatureValid As Boolean = False
    ''' <summary>
    ''' Created anew for each degasser restart and set back to Nothing by its exit handler; being
    ''' WithEvents, each assignment moves the exit handler to the new link.
    ''' </summary>
    Friend WithEvents _degasRestartComLink As BCommunicationLink

    ' temperature properties
    Private _referenceTemperature As Single
    Private _actualTemperature As Single
    ''' <summary>
    ''' Both flags come from temperature control ("S") items; an "O" item clears only the active
    ''' flag and leaves the stability flag unchanged.
    ''' </summary>
    Private _temperatureStabile As Boolean
    Private _temperatureControlActive As Boolean
    Private _powerSave As Boolean
    Private _rackIllumination As Boolean = False
    Private _stoppingMethod As Boolean = False
    ''' <summary>
    ''' Compared with the configured MaxRestarts in RestartDegasser; reset by
    ''' ResetDegasserRestartCount and whenever the status link exits.
    ''' </summary>
    Private _degasserRestartAttempts As Integer = 0
    ''' <summary>
    ''' The live monitor reflects the degasser state from status items, while the usage log copy is
    ''' the baseline that SaveDegasserUsage measures against and then replaces.
    ''' </summary>
    Private _degasserMonitor As DegasserMonitor = New DegasserMonitor()
    Private _degasserUsageLog As DegasserMonitor
    Private _vacuumUnitRestartAttempts As Integer = 0
    Private _vacuumUnitMonitor As VacuumUnitMonitor = New VacuumUnitMonitor()
    Private _vacuumUnitUsageLog As VacuumUnitMonitor
    Friend WithEvents _vacuumUnitRestartComLink As BCommunicationLink

    ' current buffer
    Private _bufferId As String = ""

    ''' <summary>
    ''' -1 means unknown or filling and 0 means stopped; otherwise it holds the numeric rate from
    ''' the latest flow item.
    ''' </summary>
    Private _flow As Integer

    Private _flowcell As String

    ''' <summary>
    ''' Link running the status command; every Handle method below is driven by its stdout lines,
    ''' and its exit or loss of connection resets the device states.
    ''' </summary>
    Friend WithEvents stateComLink As New BCommunicationLink

    Private Shared _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private _compressorMonitor As CompressorMonitor

    ''' <summary>
    ''' The -1 values mark temperatures and flow as unknown until status items arrive; temperature
    ''' control is assumed active. Cloning fresh monitors as usage baselines means the first save
    ''' counts from construction.
    ''' </summary>
    Public Sub New(ByVal stateMachine As StateMachine)
        _stateMachine = stateMachine
        _rackStatus = RackStates.NoRack
        _rackTrayLoaded = False
        _rack1Id = 31
        _rack2Id = 31
        _actualRackTemperature = -1
        _rackBase = Nothing
        _prerunRackBase = Nothing

        ' temperature
        _referenceTemperature = -1
        _actualTemperature = -1
        _temperatureStabile = False
        _temperatureControlActive = True

        ' Baselines are separate clones, so later changes to the live monitors do not alter them.
        _degasserUsageLog = _degasserMonitor.Clone()
        _vacuumUnitUsageLog = _vacuumUnitMonitor.Clone()

        _flow = -1
        _flowcell = ""
        _bufferId = ""

        _compressorMonitor = New CompressorMonitor()

    End Sub

    ''' <summary>
    ''' The command line comes from the configuration, with a built-in default when no entry exists;
    ''' assigning it to Spawn starts the link whose output reaches stateComLink_StdoutEvent.
    ''' </summary>
    Friend Sub StartDevState()
        ' Start DevState
        Dim commandLine As String = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting( _
             "Instrument Configuration", "DevstateCommand", "devstate abcdepstfguv -d1", False)

        stateComLink.Spawn = commandLine
        If _log.IsDebugEnabled Then
            _log.Debug("Starting: " + commandLine)
        End If

    End Sub

    ''' <summary>
    ''' Returns False without raising anything when no "Command RackTemp" batch is configured. With
    ''' waitUntilReady False it returns True as soon as the command is queued, and
    ''' _rackTemperatureValid stays False; otherwise it waits up to one minute and returns True only
    ''' if the command was not aborted, exited with 0 and finished in time.
    ''' </summary>
    Friend Function SetRackTemperature(ByVal temperature As Integer, Optional ByVal waitUntilReady As Boolean = True) As Boolean
        Dim command = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch("Command RackTemp", _
            "Temp=" & temperature.ToString(NumberFormatInfo.InvariantInfo))
        If command = "" Then
            Return False
        End If


        Dim timeoutTime As Date
        ' A command still running on this link is killed, and the method waits up to 20 seconds
        ' for it to end. After that the new command is queued whether or not the link became idle.
        If _rackTemperatureComLink.Busy Then
            _rackTemperatureComLink.Kill()
            timeoutTime = Now.Add(New TimeSpan(0, 0, 20))
            While InstrumentManager.IsBusy(_rackTemperatureComLink) And Now < timeoutTime
                ' DoEvents keeps the UI message loop running while this thread polls the link
                ' every 50 ms.
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(50)
            End While
        End If

        ' The flag is cleared before queueing, and the requested value is shown as the actual rack
        ' temperature until the next "A" status item replaces it.
        _rackTemperatureValid = False
        _actualRackTemperature = temperature

        _rackTemperatureComLink.Tag = ""
        _rackTemperatureComLink.QueueSpawn = command

        If Not waitUntilReady Then
            Return True
        End If

        ' A fresh one-minute deadline, counted from the moment the command was queued.
        timeoutTime = Now.Add(New TimeSpan(0, 1, 0))
        While InstrumentManager.IsBusy(_rackTemperatureComLink) And Now < timeoutTime
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(50)
        End While

        ' The checks run in order: abort, then exit code, then timeout. A nonzero last exit code
        ' returns False before the timeout check, so the SetRackTempTimeout exception is raised
        ' only when the exit code is 0.
        If InstrumentManager.IsAborted(_rackTemperatureComLink) Then
            Return False
        End If

        If _rackTemperatureComLink.LastExitcode <> 0 Then
            Return False
        End If

        If Now >= timeoutTime Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException( _
                InstrumentManagerExceptionType.SetRackTempTimeout))
            Return False
        End If

        ' Only this path marks the rack temperature as set.
        _rackTemperatureValid = True
        Return True
    End Function

    ''' <summary>
    ''' The value is first checked with VerifyArgument against the TEMP command's PRM1 rule, and the
    ''' returned error text is raised as InvalidAnalysisTemperature. Unlike SetRackTemperature, a
    ''' missing command batch raises an exception here. The reference temperature changes only after
    ''' a waited, successful run.
    ''' </summary>
    Friend Function SetAnalysisTemperature(ByVal temperature As Single, Optional ByVal waitUntilReady As _
        Boolean = True) As Boolean

        Dim errorString As String = Nothing
        If Not InstrumentManager.Instance.CommandConfiguration.VerifyArgument(temperature.ToString(), "TEMP", _
            "PRM1", errorString) Then

            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException( _
                InstrumentManagerExceptionType.InvalidAnalysisTemperature, New String() {errorString}))
            Return False
        End If


        Dim commandLine = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch("Command SetTemp", _
            "Temp=" & temperature.ToString(NumberFormatInfo.InvariantInfo))
        If "" = commandLine Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException(InstrumentManagerExceptionType.MissingSetTempCmdIfcIniDefinition))
            Return False
        End If
        Dim timeoutTime As Date
        ' Same kill-and-wait as for the rack temperature link: up to 20 seconds, after which the
        ' command is queued regardless.
        If temperatureCommunication.Busy Then
            temperatureCommunication.Kill()

            timeoutTime = Now.Add(New TimeSpan(0, 0, 20))
            While InstrumentManager.IsBusy(temperatureCommunication) And Now < timeoutTime
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(50)
            End While

        End If

        temperatureCommunication.Tag = ""
        temperatureCommunication.QueueSpawn = commandLine

        ' When not waiting, _referenceTemperature is left unchanged; it is updated later by a
        ' reference ("TR…") item from the status link.
        If Not waitUntilReady Then
            Return True
        End If

        timeoutTime = Now.Add(New TimeSpan(0, 1, 0))
        While InstrumentManager.IsBusy(temperatureCommunication) And Now < timeoutTime
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(50)
        End While

        If InstrumentManager.IsAborted(temperatureCommunication) Then
            Return False
        End If

        ' A nonzero exit code returns False silently here; raising the InstrumentException is left
        ' to temperatureCommunication_ExitcodeEvent.
        If temperatureCommunication.LastExitcode <> 0 Then
            Return False
        End If

        If Now >= timeoutTime Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException( _
                InstrumentManagerExceptionType.SetTempTimeout))
            Return False
        End If

        ' Stores the requested value once the device accepted it, before any status item confirms
        ' it.
        _referenceTemperature = temperature

        Return True
    End Function

    ''' <summary>
    ''' Always waits, up to one minute. Exit code 0 and InstrumentRestarted both count as success.
    ''' Any other code raises an InstrumentException carrying that code and returns False, as do an
    ''' abort and a timeout.
    ''' </summary>
    Friend Function RunErrorReset() As Boolean
        Dim commandLine As String = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch( _
            "Error Reset", "")

        If commandLine = "" Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException( _
                InstrumentManagerExceptionType.MissingErrorResetCmdIfcIniDefinition))
            Return False
        End If

        _errorResetComLink.Tag = ""
        _errorResetComLink.QueueSpawn = commandLine

        Dim timeoutTime As Date = Now.Add(New TimeSpan(0, 1, 0))

        While InstrumentManager.IsBusy(_errorResetComLink) And Now < timeoutTime
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(50)
        End While

        If InstrumentManager.IsAborted(_errorResetComLink) Then
            Return False
        End If

        ' For example, if the reset restarts the instrument and the link reports
        ' InstrumentRestarted, this check passes and the method continues to the timeout check.
        If (Not _errorResetComLink.LastExitcode = 0) _
                AndAlso Not _errorResetComLink.LastExitcode = InstrumentExitCode.InstrumentRestarted Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException( _
                _errorResetComLink.LastExitcode))
            Return False
        End If

        If Now >= timeoutTime Then
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException( _
                InstrumentManagerExceptionType.ErrorResetTimeout))
            Return False
        End If

        Return True
    End Function

    Friend Sub SetRackIllumination(ByVal rackIllumination As Boolean)
        _rackIllumination = rackIllumination
    End Sub

    Friend Sub SetPowerSave(ByVal powerSave As Boolean)
        _powerSave = powerSave
    End Sub

    ''' <summary>
    ''' Also records that the tray state is now known; see _knownRackTrayLoadedState.
    ''' </summary>
    Friend Sub SetRackTrayLoaded(ByVal value As Boolean)
        _rackTrayLoaded = value
        _knownRackTrayLoadedState = True
    End Sub

    Friend Sub ResetDegasserRestartCount()
        _degasserRestartAttempts = 0
    End Sub

    Friend Sub ResetVacuumUnitRestartCount()
        _vacuumUnitRestartAttempts = 0
    End Sub

    ''' <summary>
    ''' Writes straight through to the StateMachine; InstrumentConnectionState and InstrumentOnline
    ''' read it back from there.
    ''' </summary>
    Friend Sub SetInstrumentConnectionState(ByVal state As ConnectionState)
        _stateMachine.InstrumentState = state
    End Sub

#Region "instrument states"

    Public ReadOnly Property InstrumentConnectionState() As ConnectionState
        Get
            Return _stateMachine.InstrumentState
        End Get
    End Property

    Public ReadOnly Property InstrumentOnline() As Boolean
        Get
            ' Only READY counts as online; every other connection state returns False.
            Return _stateMachine.InstrumentState = ConnectionState.READY
        End Get
    End Property

    Public ReadOnly Property RackIllumination() As Boolean
        Get
            Return _rackIllumination
        End Get
    End Property

    Public ReadOnly Property PowerSave() As Boolean
        Get
            Return _powerSave
        End Get
    End Property

    Public ReadOnly Property ChipState() As ChipState
        Get
            Return _stateMachine.ChipState
        End Get
    End Property

    Public ReadOnly Property Chip() As Solrato.Data.ControlDataManagement.ChipInformation
        Get
            ' Read from the chip control item on each call, not from the StateMachine.
            Return InstrumentManager.Instance.ChipControlItem.CurrentChip
        End Get
    End Property

    Public ReadOnly Property MethodState() As MethodState
        Get
            Return _stateMachine.MethodState
        End Get
    End Property

    Public ReadOnly Property SensorgramState() As SensorgramState
        Get
            Return _stateMachine.SensorgramState
        End Get
    End Property

    Public ReadOnly Property LEDState() As LEDState
        Get
            Return _stateMachine.LEDState
        End Get
    End Property

    Public ReadOnly Property StandbyState() As StandbyState
        Get
            Return _stateMachine.StandbyState
        End Get
    End Property

    Public ReadOnly Property DegasserState() As DegasserStates
        Get
            Return _stateMachine.DegasserState
        End Get
    End Property

    Public ReadOnly Property VacuumUnitState() As VacuumUnitState
        Get
            Return _stateMachine.VacuumUnitState
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Reflects only an abort in progress or a running system initiation; it does not look at any
    ''' command link in this class.
    ''' </summary>
    Public ReadOnly Property Busy() As Boolean
        Get
            ' aborting
            If InstrumentManager.Instance.Aborted Then
                Return True
            End If
            ' systemInitiation
            If InstrumentManager.Instance.systemInitiation.Busy Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property CompressorMonitor() As CompressorMonitor
        Get
            Return _compressorMonitor
        End Get
    End Property

    Public Property StoppingMethod() As Boolean
        Get
            Return _stoppingMethod
        End Get
        Set(ByVal value As Boolean)
            _stoppingMethod = value
        End Set
    End Property

    Public ReadOnly Property BufferId() As String
        Get
            Return _bufferId
        End Get
    End Property

    Public ReadOnly Property Flowcell() As String
        Get
            Return _flowcell
        End Get
    End Property

    Public ReadOnly Property FlowRate() As Integer
        Get
            Return _flow
        End Get
    End Property

    Public ReadOnly Property ReferenceTemperature() As Single
        Get
            Return _referenceTemperature
        End Get

    End Property

    ' temperature
    Public ReadOnly Property ActualTemperature() As Single
        Get
            Return _actualTemperature
        End Get

    End Property

    Public ReadOnly Property TemperatureStabile() As Boolean
        Get
            Return _temperatureStabile
        End Get
    End Property

    Public ReadOnly Property TemperatureControlActive() As Boolean
        Get
            Return _temperatureControlActive
        End Get
    End Property

    Friend ReadOnly Property RackState() As RackStates
        Get
            Return _rackStatus
        End Get
    End Property

    ''' <summary>
    ''' Created from the default rack base settings on the first read and then returned as the same
    ''' instance each time.
    ''' </summary>
    Public ReadOnly Property RackBase() As RackBase
        Get
            If _rackBase Is Nothing Then
                _rackBase = New RackBase(DefaultSettings.RackBaseSettings)
            End If
            Return _rackBase
        End Get
    End Property

    ''' <summary>
    ''' Assigning Nothing makes the next read build a new instance from the default settings.
    ''' </summary>
    Public Property RackBaseForPrerun() As RackBase
        Get
            If _prerunRackBase Is Nothing Then
                _prerunRackBase = New RackBase(DefaultSettings.RackBaseSettings)
            End If
            Return _prerunRackBase
        End Get
        Set(ByVal value As RackBase)
            _prerunRackBase = value
        End Set
    End Property

    ''' <summary>
    ''' 0 means the status link reported "temp readers off", -1 unknown or unparsable; otherwise it
    ''' is the reading rounded to an integer.
    ''' </summary>
    Public ReadOnly Property ActualRackTemperature() As Integer
        Get
            Return _actualRackTemperature
        End Get
    End Property

    ''' <summary>
    ''' Not set in the constructor, so it reads 0 until the first rack reference item arrives; -1
    ''' after an unparsable reference.
    ''' </summary>
    Public ReadOnly Property ReferenceRackTemperature() As Integer
        Get
            Return _referenceRackTemperature
        End Get
    End Property

    Friend Property Rack1Id() As Integer
        Get
            Return _rack1Id
        End Get
        Set(ByVal value As Integer)
            _rack1Id = value
        End Set
    End Property

    Friend Property Rack2Id() As Integer
        Get
            Return _rack2Id
        End Get
        Set(ByVal value As Integer)
            _rack2Id = value
        End Set
    End Property

    Public ReadOnly Property RackTrayLoaded() As Boolean
        Get
            Return _rackTrayLoaded
        End Get
    End Property

    Public ReadOnly Property KnownRackTrayState() As Boolean
        Get
            Return _knownRackTrayLoadedState
        End Get
    End Property

    ''' <summary>
    ''' A copy of the live monitor with its state forced to Off, used as the new usage baseline
    ''' after each save.
    ''' </summary>
    Public Function GetDegasserLogSnapshot() As DegasserMonitor
        Dim dm As DegasserMonitor = _degasserMonitor.Clone()
        dm.DegasserState = InternalDegasserState.Off
        Return dm
    End Function

    Public Function GetVacuumUnitLogSnapshot() As VacuumUnitMonitor
        Dim vum As VacuumUnitMonitor = _vacuumUnitMonitor.Clone()
        vum.State = VacuumUnitState.Off
        Return vum
    End Function

    ''' <summary>
    ''' The result of SubtractWith between the live monitor and the previous baseline is what gets
    ''' added as days to the usage log. For the "systech" degasser type only working days are
    ''' logged, under a separate key; other types log working and idle days.
    ''' </summary>
    Friend Sub SaveDegasserUsage()
        _degasserUsageLog = _degasserMonitor.SubtractWith(_degasserUsageLog)
        If InstrumentManager.Instance.InstrumentConfiguration.DegasserType = "systech" Then
            UsageLog.IncrementCustomValue("Degasser-Systech", "Working-Days", _
                _degasserUsageLog.WorkingTime.TotalDays)
        Else
            UsageLog.IncrementCustomValue("Degasser", "Working-Days", _degasserUsageLog.WorkingTime.TotalDays)
            UsageLog.IncrementCustomValue("Degasser", "Idle-Days", _degasserUsageLog.IdleTime.TotalDays)
        End If
        ' Replacing the baseline after logging means the next save counts only time after this
        ' point, so repeated saves do not add the same time twice.
        _degasserUsageLog = GetDegasserLogSnapshot()
    End Sub

    Friend Sub SaveVacuumUnitUsage()
        ' Same delta-and-rebaseline scheme as SaveDegasserUsage, always logging both working and
        ' idle days.
        _vacuumUnitUsageLog = _vacuumUnitMonitor.SubtractWith(_vacuumUnitUsageLog)
        UsageLog.IncrementCustomValue("Vacuum unit", "Working-Days", _vacuumUnitUsageLog.WorkingTime.TotalDays)
        UsageLog.IncrementCustomValue("Vacuum unit", "Idle-Days", _vacuumUnitUsageLog.IdleTime.TotalDays)
        _vacuumUnitUsageLog = GetVacuumUnitLogSnapshot()
    End Sub

    ''' <summary>
    ''' Called from HandleDegasserStatus on each failure item. With no RestartCommand configured it
    ''' returns without counting an attempt or turning the degasser off. Example with MaxRestarts 2:
    ''' the first and second failures send the restart command, and the third sends OffCommand and
    ''' marks FailureDegasserTurnedOff. The counter is not reset here, so each later failure sends
    ''' OffCommand again.
    ''' </summary>
    Private Sub RestartDegasser()
        Dim restartCommand As String
        Try
            restartCommand = InstrumentManager.Instance.CommandConfiguration.GetSetting( _
                "Degasser Config", "RestartCommand", False)
            If restartCommand = Nothing OrElse restartCommand.Trim() = "" Then
                Return
            End If

            ' Literal "\n" or "\N" sequences in the configured text become line feeds, so one
            ' setting can hold several command lines.
            restartCommand = restartCommand.Replace("\n", vbLf)
            restartCommand = restartCommand.Replace("\N", vbLf)

            _degasRestartComLink = New BCommunicationLink
            ' The new link reuses the status link's COM port.
            _degasRestartComLink.ComPort = stateComLink.ComPort

            ' A non-numeric MaxRestarts setting makes CInt throw; the exception lands in the Catch
            ' below and is raised, and no command is sent.
            Dim maxRestarts As Integer = CInt(InstrumentManager.Instance.CommandConfiguration. _
                            GetDefaultSetting("Degasser Config", "MaxRestarts", "2", False))
            If _degasserRestartAttempts >= maxRestarts Then
                Dim offCommand As String = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting( _
                    "Degasser Config", "OffCommand", "degas 0", False)
                offCommand = offCommand.Replace("\n", vbLf)
                offCommand = offCommand.Replace("\N", vbLf)

                _degasRestartComLink.QueueSpawn = offCommand
                _stateMachine.DegasserState = DegasserStates.FailureDegasserTurnedOff

                UsageLog.IncrementCustomValue("Degasser", "FailureDegasserTurnedOff", 1)
                Return
            End If

            _degasserRestartAttempts += 1
            _degasRestartComLink.QueueSpawn = restartCommand


        Catch ex As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

#Region "state changes from Devstate"

#Region "Parse DevState event"

    ''' <summary>
    ''' Palette item: one letter maps to a rack state, and anything else is logged as an error and
    ''' leaves the state unchanged.
    ''' </summary>
    Private Sub HandlePaletteStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Palette: " + line)
        End If

        Select Case UCase(Trim(line))
            Case "E"
                _rackStatus = RackStates.RackError
            Case "B"
                _rackStatus = RackStates.BadPlacement
            Case "O"
                _rackStatus = RackStates.NoRack
            Case "I"
                _rackStatus = RackStates.RackInPlace
            Case Else
                _log.Error("DEVSTATE P:" + line)
        End Select
    End Sub

    ''' <summary>
    ''' Only the first character after trimming is used. An empty item makes Substring throw, and
    ''' stateComLink_StdoutEvent catches and raises that exception.
    ''' </summary>
    Private Sub HandleDegasserStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Degasser: " + line)
        End If
        Dim previousDegasserState As DegasserStates = _stateMachine.DegasserState
        Select Case UCase(Trim(line).Substring(0, 1))
            ' Failure is recorded as a run event, a usage count and a state change before the
            ' restart attempt, so the restart sees the failed state already set.
            Case "E"
                ' Degasser state is in fail
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.DegasserState_Failure, "")
                _degasserMonitor.DegasserState = InternalDegasserState.Failure
                _stateMachine.DegasserState = DegasserStates.Failure

                UsageLog.IncrementCustomValue("Degasser", "Failures", 1)
                RestartDegasser()

            Case "O"
                ' Degasser state is off
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.DegasserState_Off, "")
                _degasserMonitor.DegasserState = InternalDegasserState.Off
                _stateMachine.DegasserState = DegasserStates.Off

            ' The internal monitor state depends on the configured degasser type, while the
            ' StateMachine sees Run for both types.
            Case "P"
                ' Degasser state is run
                If InstrumentManager.Instance.InstrumentConfiguration.DegasserType = "systech" Then
                    _degasserMonitor.DegasserState = InternalDegasserState.Working
                Else
                    _degasserMonitor.DegasserState = InternalDegasserState.Ok
                End If
                _stateMachine.DegasserState = DegasserStates.Run

            Case "W"
                ' Systech type degasser: "working"
                ' assuming systech degasser only supports "on" and "off" commands
                _degasserMonitor.DegasserState = InternalDegasserState.Working
                _stateMachine.DegasserState = DegasserStates.Run

            Case Else
                _log.Error("DEVSTATE G:" + line)
        End Select
        ' The Run event is added only on a transition into Run. Failure and Off events are added
        ' on every matching item, even when the state is repeated.
        If _stateMachine.DegasserState = DegasserStates.Run Then
            If previousDegasserState <> _stateMachine.DegasserState Then
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.DegasserState_Run, "")
            End If
        End If
    End Sub

    Private Sub HandleVacuumStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Vacuum: " + line)
        End If
        Dim previousVacuumUnitState As VacuumUnitState = _stateMachine.VacuumUnitState
        ' As for the degasser, only the first character is used, and an empty item throws into the
        ' caller's Catch.
        Select Case UCase(Trim(line).Substring(0, 1))
            Case "E"
                ' Vacuum unit state is in fail
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.VacuumUnitState_Failure, "")
                _vacuumUnitMonitor.State = VacuumUnitState.Failure
                _stateMachine.VacuumUnitState = VacuumUnitState.Failure

                UsageLog.IncrementCustomValue("Vacuum unit", "Failures", 1)
                ' Queues a status query rather than a restart; the query's reply decides in
                ' vacuumUnitRestart_StdoutEvent.
                RestartVacuumUnit()

            Case "O"
                ' Vacuum unit state is off
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.VacuumUnitState_Off, "")
                _vacuumUnitMonitor.State = VacuumUnitState.Off
                _stateMachine.VacuumUnitState = VacuumUnitState.Off

            Case "P"
                ' Vacuum unit state is run
                _vacuumUnitMonitor.State = VacuumUnitState.PressureOk
                _stateMachine.VacuumUnitState = VacuumUnitState.PressureOk

            Case "W"
                _vacuumUnitMonitor.State = VacuumUnitState.Working
                _stateMachine.VacuumUnitState = VacuumUnitState.Working

            Case Else
                _log.Error("DEVSTATE V:" + line)
        End Select
        ' Since AndAlso binds tighter than Or, the PressureOK event is added when the new state is
        ' PressureOk (on every "P" item), when Working follows Off, or whenever the previous state
        ' was Failure, whatever this item set. Example: Off then "W" adds it; Working then "W"
        ' does not.
        If _stateMachine.VacuumUnitState = VacuumUnitState.PressureOk _
                Or (_stateMachine.VacuumUnitState = VacuumUnitState.Working _
                    AndAlso previousVacuumUnitState = VacuumUnitState.Off) _
                    Or previousVacuumUnitState = VacuumUnitState.Failure Then
            InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
            StateMachine.StateFlags.VacuumUnitState_PressureOK, "")
        End If
    End Sub

    ''' <summary>
    ''' Only a change of the illumination flag raises SampleCompartmentLightStateChanged; a repeated
    ''' or unrecognised letter raises nothing.
    ''' </summary>
    Private Sub HandleSampleCompartmentLigthStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Sample compartment light: " + line)
        End If
        Dim previousState As Boolean = _rackIllumination
        Select Case UCase(Trim(line).Substring(0, 1))
            Case "L"
                _rackIllumination = True
            Case "D"
                _rackIllumination = False
            Case Else
                _log.Error("DEVSTATE E:" + line)
        End Select
        If Not previousState.Equals(_rackIllumination) Then
            RaiseEvent SampleCompartmentLightStateChanged(Me, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Creates a new link on the status link's COM port and queues the configured status command on
    ''' it. Replies arrive in vacuumUnitRestart_StdoutEvent, and the link is released in its exit
    ''' handler.
    ''' </summary>
    Private Sub RestartVacuumUnit()
        Dim statusCommand As String = _
            InstrumentManager.Instance.CommandConfiguration. _
            GetDefaultSetting("Vacuum Unit Config", "GetStatusCommand", "devstate v", False)

        _vacuumUnitRestartComLink = New BCommunicationLink
        _vacuumUnitRestartComLink.ComPort = stateComLink.ComPort
        _vacuumUnitRestartComLink.QueueSpawn = statusCommand

    End Sub

    ''' <summary>
    ''' Lines shorter than two characters after trimming are ignored. Only the second character is
    ''' examined, so a reply such as "VE" counts as a failure. Below MaxRestarts (default 2) it
    ''' counts an attempt and queues the off command and then the on command. At the limit it queues
    ''' only the off command, sets FailureTurnedOff and resets the counter to 0, unlike the degasser
    ''' path.
    ''' </summary>
    Private Sub vacuumUnitRestart_StdoutEvent(ByVal Line As String) Handles _vacuumUnitRestartComLink.StdoutEvent
        Try
            If _log.IsDebugEnabled Then
                _log.Debug("RestartVacuumUnitDevState: " + Line)
            End If

            If Trim(Line).Length < 2 Then
                Return
            End If

            If UCase(Trim(Line).Substring(1, 1)) = "E" Then
                ' vacuum unit state is in fail
                Dim maxRestarts As Integer = CInt(InstrumentManager.Instance.CommandConfiguration. _
                    GetDefaultSetting("Vacuum Unit Config", "MaxRestarts", "2", False))

                Dim vacuumUnitOffCommand As String = InstrumentManager.Instance.CommandConfiguration. _
                    GetDefaultSetting("Vacuum Unit Config", "OffCommand", "Vacuum 0", False)
                Dim vacuumUnitOnCommand As String = InstrumentManager.Instance.CommandConfiguration. _
                    GetDefaultSetting("Vacuum Unit Config", "OnCommand", "Vacuum 1", False)

                If _vacuumUnitRestartAttempts >= maxRestarts Then
                    _vacuumUnitRestartComLink.QueueSpawn = vacuumUnitOffCommand
                    _stateMachine.VacuumUnitState = VacuumUnitState.FailureTurnedOff

                    UsageLog.IncrementCustomValue("Vacuum unit", "FailureTurnedOff", 1)
                    _vacuumUnitRestartAttempts = 0
                Else
                    _vacuumUnitRestartAttempts += 1
                    _vacuumUnitRestartComLink.QueueSpawn = vacuumUnitOffCommand
                    _vacuumUnitRestartComLink.QueueSpawn = vacuumUnitOnCommand
                End If

            End If
        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

    ''' <summary>
    ''' Flow item: a leading digit, optionally after "-", is parsed with Val, which reads the
    ''' leading number, so "-120" gives -120 and "35 x" gives 35. Otherwise "S" sets 0, "F" sets -1
    ''' and logs a fill, "R" keeps the current value, and anything else is logged as an error.
    ''' </summary>
    Private Sub HandleFlowStatus(ByVal line As String)
        line = Trim(line)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Flow: " + line)
        End If
        Dim rate As Integer

        ' Pump is moving from rate to rate and is nearly at destination rate,
        ' look only at first digit
        Dim firstDigit As String = Left(line, 1)
        If firstDigit = "-" Then
            firstDigit = Mid(line, 2, 1)
        End If
        ' firstDigit holds at most one character, so this string range matches only "0" through
        ' "9". An empty item gives "", which does not match and falls through to the error log.
        Select Case firstDigit
            Case "0" To "9"
                ' pump is idling (stopped or running at lowest possible speed)
                rate = Val(line)
                _flow = rate
                Return
        End Select

        Err.Clear()

        Select Case line
            Case "S"
                ' Stop == idle?
                _flow = 0
            Case "F"
                ' Fill 
                _flow = -1
                UsageLog.LogUsage("Flow Fill", LogClass.USAGE, LogType.COUNT)
            Case "R"
                ' Ramp to...
            Case Else
                _log.Error("DEVSTATE B:" + line)
        End Select
    End Sub

    ''' <summary>
    ''' "0" ends usage timing and notifies the compressor monitor that it stopped; "1" counts a
    ''' start and begins timing. Any other value is logged as an error.
    ''' </summary>
    Private Sub HandleCompressorStatus(ByVal line As String)
        line = line.Trim
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Compressor: " + line)
        End If

        Select Case line
            Case "0"
                UsageLog.LogUsage("Compressor", LogClass.USAGE, LogType.TIMINGEND)
                If Not _compressorMonitor Is Nothing Then
                    _compressorMonitor.CompressorStopped()
                End If

            Case "1"
                UsageLog.LogUsage("Compressor", LogClass.USAGE, LogType.COUNT Or LogType.TIMINGSTART)
                If Not _compressorMonitor Is Nothing Then
                    _compressorMonitor.CompressorStarted()
                End If

            Case Else
                _log.Error("DEVSTATE C:" + line)
        End Select
    End Sub

    ''' <summary>
    ''' The chip state is written through InstrumentManager.Instance.State rather than the local
    ''' StateMachine field. "E" and any unknown value both leave the chip state UNDEF.
    ''' </summary>
    Private Sub HandleDockStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Dock: " + line)
        End If

        Select Case UCase(Trim(line))
            Case "D"
                ' chip state is docked
                InstrumentManager.Instance.State.ChipState = ChipState.DOCKED
                Return
            Case "U"
                ' chip state is undocked
                InstrumentManager.Instance.State.ChipState = ChipState.UNDOCKED
                Return
            Case "E"
                ' chip state is in fail
                If stateComLink.Tag Is "" Then
                    InstrumentManager.Instance.RaiseUnhandledExceptionsEvent( _
                        New InstrumentManagerException(InstrumentManagerExceptionType.InvalidDockStatus))
                End If
                InstrumentManager.Instance.State.ChipState = ChipState.UNDEF
            Case Else
                _log.Error("DEVSTATE D:" + line)
                InstrumentManager.Instance.State.ChipState = ChipState.UNDEF
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Each recognised letter also adds a run event, so repeated identical items are recorded
    ''' repeatedly. "O" leaves the last stability flag as it was.
    ''' </summary>
    Private Sub HandleTempControlStatus(ByVal line As String)
        line = Trim(line)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Temperature Control: " + line)
        End If

        Select Case UCase(line)

            Case "U"
                ' Temperature control is unstable
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.AnalysisTempControlUnstable, "")
                _temperatureStabile = False
                _temperatureControlActive = True
            Case "S"
                ' Temperature control is stable
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.AnalysisTempControlStable, "")
                _temperatureStabile = True
                _temperatureControlActive = True
            Case "O"
                ' Temperature control is off
                InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                    StateMachine.StateFlags.AnalysisTempControlOff, "")
                _temperatureControlActive = False
            Case Else
                _log.Error("DEVSTATE S:" + line)
        End Select
    End Sub

    ''' <summary>
    ''' An item starting with R or r carries the reference; anything else is the actual reading. A
    ''' run event with a "t" prefix is added only when the rounded reference changes.
    ''' RackTemperatureEvent is raised after every item, including unparsable ones, with -1 in the
    ''' affected value.
    ''' </summary>
    Private Sub HandleRackTemperaturStatus(ByVal line As String)
        line = line.Trim
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Rack Temperature: " + line)
        End If
        If line.StartsWith("R") OrElse line.StartsWith("r") Then
            Dim newRef As Double
            If Double.TryParse(line.Substring(1), NumberStyles.Float, NumberFormatInfo.InvariantInfo, newRef) Then
                ' CInt rounds half to even, so a reference of 36.5 becomes 36 and 37.5 becomes 38
                ' before the comparison.
                Dim newRefRack As Integer = CInt(newRef)
                If newRefRack <> _referenceRackTemperature Then
                    InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                        StateMachine.StateFlags.RackTempReferenceSet, "t" & _
                            newRefRack.ToString(NumberFormatInfo.InvariantInfo))
                End If
                _referenceRackTemperature = newRefRack
            Else
                _referenceRackTemperature = -1
            End If
        Else
            Dim newActual As Double
            If Double.TryParse(line, NumberStyles.Float, NumberFormatInfo.InvariantInfo, newActual) Then
                _actualRackTemperature = CInt(newActual)
            ElseIf 0 = String.Compare(line, "temp readers off", True) Then
                _actualRackTemperature = 0
            Else
                _log.Error("DEVSTATE A:" + line)
                _actualRackTemperature = -1
            End If
        End If
        Dim eventArgs As New RackTemperatureEventArgs(_referenceRackTemperature, _actualRackTemperature)
        RaiseEvent RackTemperatureEvent(Me, eventArgs)
    End Sub

    ''' <summary>
    ''' Same parsing as the rack temperature, kept as Single, so a reference of 25.5 stays 25.5 and
    ''' the event text reads "t25.5". TemperatureEvent is raised after every item and also carries
    ''' the stability and active flags set by the last "S" item.
    ''' </summary>
    Private Sub HandleAnalysisTemperatureStatus(ByVal line As String)
        line = line.Trim
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Temperature: " + line)
        End If
        If line.StartsWith("R") OrElse line.StartsWith("r") Then
            Dim newRef As Double
            If Double.TryParse(line.Substring(1), NumberStyles.Float, NumberFormatInfo.InvariantInfo, newRef) Then
                Dim newRefSingle As Single = CSng(newRef)
                If newRefSingle <> _referenceTemperature Then
                    InstrumentManager.Instance.MethodControlItem.runData.AddEvent( _
                        StateMachine.StateFlags.AnalysisTempControlReference, "t" & _
                            newRefSingle.ToString(NumberFormatInfo.InvariantInfo))
                End If
                _referenceTemperature = newRefSingle
            Else
                _referenceTemperature = -1
            End If
        Else
            Dim newActual As Double
            If Double.TryParse(line, NumberStyles.Float, NumberFormatInfo.InvariantInfo, newActual) Then
                _actualTemperature = CSng(newActual)
            ElseIf 0 = String.Compare(line, "temp readers off", True) Then
                _actualTemperature = 0
            Else
                _log.Error("DEVSTATE T:" + line)
                _actualTemperature = -1
            End If
        End If
        Dim eventArgs As New AnalysisTemperatureEventArgs(_referenceTemperature, _actualTemperature, _
            _temperatureStabile, _temperatureControlActive)

        RaiseEvent TemperatureEvent(Me, eventArgs)

    End Sub

    ''' <summary>
    ''' "U" clears the flowcell, and any other text is stored trimmed with commas replaced by
    ''' hyphens, so "1,2" becomes "1-2".
    ''' </summary>
    Private Sub HandleFlowcellStatus(ByVal line As String)
        If _log.IsDebugEnabled Then
            _log.Debug("Devstate Flowcell: " + line)
        End If

        If UCase(Trim(line)) = "U" Then
            _flowcell = ""
        Else
            _flowcell = Trim(line)
        End If
        If InStr(_flowcell, ",") <> 0 Then
            _flowcell = _flowcell.Replace(",", "-")
        End If
    End Sub

    ''' <summary>
    ''' Stored as received, without trimming.
    ''' </summary>
    Private Sub HandleBufferStatus(ByVal line As String)
        _bufferId = line
    End Sub

    Private Sub HandleStandbyStatus(ByVal line As String)
    End Sub

#End Region

    ''' <summary>
    ''' Any connection value other than Connected is handled like exit code 2 without shutdown: states
    ''' are reset, but nothing is logged as an error.
    ''' </summary>
    Private Sub stateComLink_ConnectionEvent(ByVal Connection As Integer) Handles stateComLink.ConnectionEvent
        If Connection <> BCommunicationLinkConnectionState.Connected Then
            stateComLink_ExitcodeEvent(2, False)
        End If
    End Sub

    ''' <summary>
    ''' Shutdown and exit codes 2 and 3 are not logged as errors; every other code is logged and
    ''' recorded in the usage log. In all cases flow, degasser and vacuum unit states and both
    ''' restart counters are reset. The usage saves run after the monitors are set to Off.
    ''' </summary>
    Private Sub stateComLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) _
        Handles stateComLink.ExitcodeEvent
        Try
            If Not Shutdown AndAlso Not Exitcode = 2 And Not Exitcode = 3 Then
                _log.Error("exitcode: " + InstrumentManager.FormatedExitcode(Exitcode))
                UsageLog.LogOS9Exitcode(Exitcode)
            End If
            ' change in state of state communication link means that everything is unknown.
            _flow = 0
            _degasserRestartAttempts = 0
            _degasserMonitor.DegasserState = InternalDegasserState.Off
            _stateMachine.DegasserState = DegasserStates.Off

            _vacuumUnitRestartAttempts = 0
            _vacuumUnitMonitor.State = VacuumUnitState.Off
            _stateMachine.VacuumUnitState = VacuumUnitState.Off

            SaveDegasserUsage()
            SaveVacuumUnitUsage()
        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

    ''' <summary>
    ''' Example: "A25;T25.0;SS" calls the rack temperature handler with "25", the analysis
    ''' temperature handler with "25.0" and the temperature control handler with "S". The letter
    ''' match ignores case, and "B" and "R" both go to the flow handler. An exception in one handler
    ''' skips the remaining items on that line and is raised.
    ''' </summary>
    Private Sub stateComLink_StdoutEvent(ByVal Line As String) Handles stateComLink.StdoutEvent
        Try
            If _log.IsDebugEnabled Then
                _log.Debug("DevState: " + Line)
            End If

            For Each item As String In Line.Split(";".ToCharArray)
                If item.Length > 0 Then
                    Select Case UCase(item.Substring(0, 1))
                        Case "A"
                            HandleRackTemperaturStatus(item.Substring(1))
                        Case "B"
                            HandleFlowStatus(item.Substring(1))
                            ' the rest of this line should contain status, right justified
                        Case "R"
                            HandleFlowStatus(item.Substring(1))
                            ' the rest of this line should contain status, right justified
                        Case "C"
                            HandleCompressorStatus(item.Substring(1))
                        Case "D"
                            HandleDockStatus(item.Substring(1))
                        Case "S"
                            HandleTempControlStatus(item.Substring(1))
                        Case "T"
                            HandleAnalysisTemperatureStatus(item.Substring(1))
                        Case "F"
                            HandleFlowcellStatus(item.Substring(1))
                        Case "P"
                            HandlePaletteStatus(item.Substring(1))
                        Case "G"
                            HandleDegasserStatus(item.Substring(1))
                        Case "U"
                            HandleBufferStatus(item.Substring(1))
                        Case "V"
                            HandleVacuumStatus(item.Substring(1))
                        Case "E"
                            HandleSampleCompartmentLigthStatus(item.Substring(1))
                        Case Else
                            ' The whole line is logged, not only the unrecognised item.
                            _log.Error("DEVSTATE: " + Line)

                    End Select
                End If
            Next


        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Exit codes 0 and 2 are accepted. Any other code raises an InstrumentException and sets
    ''' ComLinkTag to "E". An aborted command returns right after the tag is cleared.
    ''' </summary>
    Private Sub temperatureCommunication_ExitcodeEvent(ByVal exitcode As Integer, ByVal shutdown As Boolean) _
        Handles temperatureCommunication.ExitcodeEvent

        Try
            temperatureCommunication.ComLinkTag = ""

            If InstrumentManager.IsAborted(temperatureCommunication) Then
                Return
            End If

            Select Case exitcode
                Case 0
                Case 2
                Case Else
                    InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(exitcode))
                    temperatureCommunication.ComLinkTag = "E"
            End Select

        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

    ''' <summary>
    ''' Only positive codes other than InstrumentRestarted are treated as errors; 0 and negative
    ''' codes leave ComLinkTag empty.
    ''' </summary>
    Private Sub _rackTemperatureComLink_ExitcodeEvent(ByVal Exitcode As Integer, _
        ByVal Shutdown As Boolean) Handles _rackTemperatureComLink.ExitcodeEvent
        Try
            _rackTemperatureComLink.ComLinkTag = ""

            If InstrumentManager.IsAborted(_rackTemperatureComLink) Then
                Return
            End If

            If Exitcode > 0 Then
                If Exitcode = InstrumentExitCode.InstrumentRestarted Then
                    Return ' don't consider instrument restarting an error
                End If

                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(Exitcode))
                _rackTemperatureComLink.ComLinkTag = "E"
                Return
            End If


        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

    ''' <summary>
    ''' The link is set to Nothing after every non-aborted exit, so the next RestartDegasser starts
    ''' with a new link. After an abort it returns early and the field keeps the old link.
    ''' </summary>
    Private Sub _degasRestartComLink_ExitcodeEvent(ByVal Exitcode As Integer, _
                                                    ByVal Shutdown As Boolean) Handles _degasRestartComLink.ExitcodeEvent
        Try
            If InstrumentManager.IsAborted(_degasRestartComLink) Then
                Return
            End If

            If Exitcode > 0 Then
                If Not Exitcode = InstrumentExitCode.InstrumentRestarted Then
                    InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(Exitcode))
                End If
            End If
            _degasRestartComLink = Nothing

        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as the degasser restart link: errors other than InstrumentRestarted are
    ''' raised, and the link is released unless the command was aborted.
    ''' </summary>
    Private Sub _vacuumUnitRestartComLink_ExitcodeEvent(ByVal Exitcode As Integer, _
                                            ByVal Shutdown As Boolean) Handles _vacuumUnitRestartComLink.ExitcodeEvent
        Try
            If InstrumentManager.IsAborted(_vacuumUnitRestartComLink) Then
                Return
            End If

            If Exitcode > 0 Then
                If Not Exitcode = InstrumentExitCode.InstrumentRestarted Then
                    InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(Exitcode))
                End If
            End If
            _vacuumUnitRestartComLink = Nothing

        Catch e As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)
        End Try
    End Sub


    ''' <summary>
    ''' Raised after every analysis temperature item; RackTemperatureEvent follows every rack
    ''' temperature item, and SampleCompartmentLightStateChanged fires only on a change of
    ''' illumination.
    ''' </summary>
    Public Event TemperatureEvent(ByVal sender As Object, ByVal e As AnalysisTemperatureEventArgs)
    Public Event RackTemperatureEvent(ByVal sender As Object, ByVal e As RackTemperatureEventArgs)
    Public Event SampleCompartmentLightStateChanged As EventHandler
End Class
