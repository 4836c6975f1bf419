#Region " StateMachine (class) "
''' <summary>
''' Class handles the statemachine state changes.
''' </summary>
Public Class StateMachine

  ' This State event shall happen when any thing in the State table changes.

#Region " StateMachine - Constructor "
#End Region

#Region " StateMachine - Declarations "
  ''' <summary>
  ''' Ids of the run events that report state changes of the instrument, the ids that
  ''' RunDataLink logs for the same states at the start of a cycle.
  ''' </summary>
  Public Enum StateFlags
    AnalysisTempControlReference = 14
    AnalysisTempControlOff = 15
    AnalysisTempControlStable = 16
    AnalysisTempControlUnstable = 17
    RackTempReferenceSet = 85
    DegasserState_Run = 87
    DegasserState_Off = 88
    DegasserState_Failure = 89
    VacuumUnitState_PressureOK = 110
    VacuumUnitState_Off = 111
    VacuumUnitState_Failure = 112
  End Enum

  ''' <summary>
  ''' All states start UNDEF except the LED, degasser and vacuum unit, which start off. The
  ''' sensorgram has no initializer, so it starts at its enum's default value.
  ''' </summary>
  Private _instrument As ConnectionState = ConnectionState.UNDEF
  Private _chip As ChipState = ChipState.UNDEF

  ' The different instrument states. Private declarations.
  Private _method As MethodState = MethodState.UNDEF
  Private _sensorgram As SensorgramState
  Private _wizard As WizardState = WizardState.UNDEF
  Private _LED As LEDState = LEDState.LED_OFF
  Private _standby As StandbyState = StandbyState.UNDEF
  Private _degasser As DegasserStates = DegasserStates.Off
  Private _vacuumUnit As VacuumUnitState = VacuumUnitState.Off

  Private Shared _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod.DeclaringType)


#End Region

  ''' <summary>
  ''' This event gets fired when a state changes.
  ''' </summary>
  Friend Event StateChanged(ByVal e As StateChangedEventArgs)

#Region " StateMachine - Properties "
  ''' <summary>
  ''' The State of the instrument.
  ''' </summary>
  Public Property InstrumentState() As ConnectionState
    Get
      Return _instrument
    End Get
    Set(ByVal Value As ConnectionState)
      Dim rc As Integer

      If _log.IsInfoEnabled Then _log.Info("InstrumentState: " + Value.ToString())

      ' The comparison must be made before the assignment. Setting the same value again raises
      ' no event, but it still logs and still repeats the power call below.
      Dim blHasChanged As Boolean = (Value <> _instrument)

      _instrument = Value

      If blHasChanged Then
        ' The connection event is raised before the dependent states are reset. Listeners
        ' therefore see it first, then one event for each dependent state that actually changed.
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.ConnectionState))
      End If

      ' Any state other than READY, including OFFLINE, clears the chip, method, sensorgram,
      ' wizard and standby states. The wizard reset raises no event because that setter never
      ' raises one.
      If Value <> ConnectionState.READY Then
        Me.ChipState = ChipState.UNDEF
        Me.MethodState = MethodState.UNDEF
        Me.SensorgramState = SensorgramState.UNDEF
        Me.WizardState = WizardState.UNDEF
        Me.StandbyState = StandbyState.UNDEF
      End If

      ' Every state except OFFLINE keeps the system awake, not only READY.
      If Value = ConnectionState.OFFLINE Then
        ' when going offline, to a non-instrument operation set, allow the 
        ' power options settings to restore itself
        rc = RestorePowerOptions()
        If _log.IsInfoEnabled Then _log.Info("RestorePowerOptions(): " + rc.ToString())
      Else
        ' when going online, prevent the laptop from turning off
        rc = PreventPowerOptionTurnOffSystem()
        If _log.IsInfoEnabled Then _log.Info("PreventPowerOptionTurnOffSystem(): " + rc.ToString())
      End If
    End Set
  End Property

  ''' <summary>
  ''' The state of the chip.
  ''' </summary>
  Public Property ChipState() As ChipState
    Get
      Return _chip
    End Get
    Set(ByVal Value As ChipState)

      If _log.IsInfoEnabled Then _log.Info("ChipState: " + Value.ToString())
      Dim blHasChanged As Boolean = (_chip <> Value)

      _chip = Value
      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.ChipState))
      End If
    End Set
  End Property


  ''' <summary>
  ''' The state of the Method Type.
  ''' </summary>
  Public Property MethodState() As MethodState
    Get
      Return _method
    End Get
    Set(ByVal Value As MethodState)
      If _log.IsInfoEnabled Then _log.Info("MethodState: " + Value.ToString())
      Dim blHasChanged As Boolean = (_method <> Value)

      _method = Value

      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.MethodState))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The state of the sensorgram.
  ''' </summary>
  Public Property SensorgramState() As SensorgramState
    Get
      Return _sensorgram
    End Get
    Set(ByVal Value As SensorgramState)
      If _log.IsInfoEnabled Then _log.Info("SensorgramState: " + Value.ToString())
      Dim blHasChanged As Boolean = (_sensorgram <> Value)
      _sensorgram = Value
      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.SensorgramState))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The state of the WizardState.
  ''' </summary>
  Public Property WizardState() As WizardState
    Get
      Return _wizard
    End Get
    Set(ByVal Value As WizardState)
      ' Unlike the other setters, this one raises no StateChanged event, so listeners are not
      ' told of wizard changes.
      _log.Debug("WizardState: " + Value.ToString())
      'Set the backing store variable
      _wizard = Value

    End Set
  End Property


  ''' <summary>
  ''' The state of the LEDState.
  ''' </summary>
  Public Property LEDState() As LEDState
    Get
      Return _LED
    End Get
    Set(ByVal Value As LEDState)
      _log.Debug("LEDState: " + Value.ToString())
      Dim blHasChanged As Boolean = (_LED <> Value)
      _LED = Value
      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.LEDState))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The state of the StandbyState.
  ''' </summary>
  Public Property StandbyState() As StandbyState
    Get
      Return _standby
    End Get
    Set(ByVal Value As StandbyState)
      If _log.IsInfoEnabled Then _log.Info("StandbyState: " + Value.ToString())

      Dim blHasChanged As Boolean = (_standby <> Value)

      _standby = Value

      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.StandbyState))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The state of the DegasserState.
  ''' </summary>
  Public Property DegasserState() As DegasserStates
    Get
      Return _degasser
    End Get
    Set(ByVal Value As DegasserStates)
      If _log.IsInfoEnabled Then _log.Info("DegasserState: " + Value.ToString())

      Dim blHasChanged As Boolean = (_degasser <> Value)

      _degasser = Value

      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.DegasserState))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The Vacuum Unit State has changed.
  ''' </summary>
  Public Property VacuumUnitState() As VacuumUnitState
    Get
      Return _vacuumUnit
    End Get
    Set(ByVal value As VacuumUnitState)
      If _log.IsInfoEnabled Then _log.Info("VacuumUnitState: " + value.ToString())

      Dim blHasChanged As Boolean = (_vacuumUnit <> value)

      _vacuumUnit = value

      If blHasChanged Then
        RaiseEvent StateChanged(New StateChangedEventArgs(StateId.VacuumUnitState))
      End If
    End Set
  End Property
#End Region

#Region " StateMachine - Methods "

  ''' <summary>
  ''' These are Win32 EXECUTION_STATE flags. &amp;H80000000 does not fit a positive Integer, so
  ''' ES_CONTINUOUS holds Integer.MinValue, which has the same bit pattern.
  ''' </summary>
  Private Enum EXECUTION_STATE As Integer
    ES_CONTINUOUS = &H80000000
    ES_SYSTEM_REQUIRED = &H1
    ES_DISPLAY_REQUIRED = &H2
    ' Windows Vista ONLY
    ES_AWAYMODE_REQUIRED = &H40
  End Enum

  ''' <summary>
  ''' The execution state belongs to the calling thread. RestorePowerOptions must run on the
  ''' thread that called PreventPowerOptionTurnOffSystem to undo it. The return value is the
  ''' previous state, or 0 if the call failed. Outside Windows kernel32 has no such call: the
  ''' power settings stay as they are and 0 is returned.
  ''' </summary>
  Private Declare Function SetThreadExecutionStateApi Lib "kernel32" Alias "SetThreadExecutionState" (ByVal esFlags As Integer) As Integer
  Private Shared Function SetThreadExecutionState(ByVal esFlags As Integer) As Integer
    Try
      Return SetThreadExecutionStateApi(esFlags)
    Catch ex As EntryPointNotFoundException
    Catch ex As DllNotFoundException
    End Try
    Return 0
  End Function

  ''' <summary>
  ''' Used to block the LAPTOP of entering suspend, sleeping, or screen blanking
  ''' </summary>
  '''<remarks>
  ''' The calling thread is responsible for setting the appropriate flags.</remarks>
  ''' <returns>the previous state for the thread.</returns>
  Public Function PreventPowerOptionTurnOffSystem() As Integer

    Dim rc As Integer
    ' ES_AWAYMODE_REQUIRED is only passed when the major version is 6 or later. Older systems
    ' get only the system flag.
    If Environment.OSVersion.Version.Major >= 6 Then
      ' ES_CONTINUOUS keeps the flags in force until the next call instead of resetting the idle
      ' timer once. ES_DISPLAY_REQUIRED is not set, so the screen may still turn off.
      rc = SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED Or EXECUTION_STATE.ES_AWAYMODE_REQUIRED Or EXECUTION_STATE.ES_CONTINUOUS)
    Else
      rc = SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED Or EXECUTION_STATE.ES_CONTINUOUS)
    End If

    Return rc

  End Function

  ''' <summary>
  ''' Used to restore the power options for the LAPTOP
  ''' </summary>
  '''<remarks>
  ''' The calling thread is responsible for setting the appropriate flags.
  ''' PowerOptions will be externally managed.</remarks>
  ''' <returns>the previous state for the thread.</returns>
  Public Function RestorePowerOptions() As Integer
    Dim rc As Integer
    ' ES_CONTINUOUS on its own clears the flags set earlier on this thread, so normal sleep
    ' rules apply again.
    rc = SetThreadExecutionState(EXECUTION_STATE.ES_CONTINUOUS)
    Return rc
  End Function

#End Region

End Class
#End Region
