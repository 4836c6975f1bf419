Option Strict On
Option Explicit On 

''' <summary>
''' Main class for the instrument manager component Singleton pattern
''' </summary>
Public Class InstrumentManager

    Private _abort As Boolean
    Private _compressorError As Boolean = False
    Private _resetCompressorError As Boolean = False
    ''' <summary>
    ''' Shared, but assigned by the instance constructor, which runs when the singleton is first
    ''' created.
    ''' </summary>
    Private Shared _log As log4net.ILog

    ' Path
    Private _pathToRootDirectory As String = System.Windows.Forms.Application.StartupPath
    Private _pathToSystem As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "System") & System.IO.Path.DirectorySeparatorChar
    Private _pathToOptions As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "options") & System.IO.Path.DirectorySeparatorChar
    Private _pathToWizard As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "wizards") & System.IO.Path.DirectorySeparatorChar
    Private _pathToApplicationData As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "AppData") & System.IO.Path.DirectorySeparatorChar

    ' NeedlesConfiguration
    Private _needlesConfiguration As New Windows.Forms.RackTray.NeedlesConfiguration(1, 0, Windows.Forms.RackTray.NeedleForkOrientation.Vertical)

    ''' <summary>
    ''' The instrumentConfiguration (from local machine.config).
    ''' It should be hold by the instrument manager
    ''' </summary>
    Friend myInstrumentConfiguration As InstrumentConfiguration

    ''' <summary>
    ''' The configFile hash table holding xml date (from manager.Config)
    ''' It should be hold by the instrument manager
    ''' </summary>
    Private _configFileSettings As Solrato.XmlManagement.XmlHashTable

    ''' <summary>
    ''' The configuration section path
    ''' </summary>
    Private Const CONFIGURATION_SECTION As String = "InstrumentManagement/InstrumentManager"

    ''' <summary>Command parameter file name</summary>
    Private Const _CMD_FILE_NAME As String = "cmd.ini"
    ''' <summary>IFC command parameter file name</summary>
    Private Const _CMDIFC_FILE_NAME As String = "cmdifc.ini"

#Region " Instrument controls "
    ''' <summary>
    ''' Singleton instance
    ''' </summary>
    Private Shared _instance As New InstrumentManager()

    ''' <summary>
    ''' WithEvents fields attach their Handles methods on assignment. Assigning a new object
    ''' moves the forwarding to it.
    ''' </summary>
    Friend WithEvents State As StateMachine
    Friend WithEvents InstrumentStateMonitor As InstrumentState
    Public WithEvents MethodControlItem As MethodControl      ' Handle all method related issues
    Friend ChipControlItem As ChipControl           ' Handle all chip related issues
    Friend RackControlItem As RackControl          ' Handle all rack related issues
    Friend WithEvents StandByControlItem As StandbyControl    ' Handle standby/wakeup
    Friend InstrumentFileHandlerItem As InstrumentFileHandler
    Friend AbortHandlerItem As AbortHandler
    Friend IFCItem As IFC
    Friend CommandItem As CommandControl
    Friend CommandConfigurationItem As CommandConfiguration
    Friend WithEvents PowerSavePreventer As PowerSavePreventionForm
#End Region

#Region "Privat variables"

    Friend WithEvents systemInitiation As Solrato.S200.Control.InstrumentManagement.SystemInitation
    ''' <summary>
    ''' -1 until the first connect request and after a failed connect. 0 after DisconnectFromInstrument, which is also the
    ''' simulation port.
    ''' </summary>
    Private _communicationPort As Integer = -1
#End Region

#Region " Events "

    ''' <summary>Event indicating problems in the initiation phase of the instrument</summary>
    Public Event InitiationIssues(ByVal sender As Object, ByVal e As InitiationIssuesEventArgs)
    ''' <summary>Event indicating an state change on state monitor</summary>
    Public Event InstrumentRunState(ByVal sender As Object, ByVal e As InstrumentRunStateEventArgs)
    ''' <summary>Event indicating an unhandled exceptions is raised</summary>
    Public Event Exception(ByVal sender As System.Object, ByVal e As ExceptionEventArgs)
    ''' <summary>Event indicating a run is started</summary>
    Public Event RunStart(ByVal sender As System.Object, ByVal e As RunEventArgs)
    ''' <summary>Event indicating a run is ready</summary>
    Public Event RunReady(ByVal sender As System.Object, ByVal e As RunReadyEventArgs)
    ''' <summary>Event indicating a change in connection state</summary>
    Public Event Connection(ByVal sender As System.Object, ByVal e As ConnectionEventArgs)
    ''' <summary>Event indicating a new trace data block to read</summary>
    Public Event TraceData(ByVal sender As System.Object, ByVal e As EventArgs)
    ''' <summary>Event indicating a new analysis temperature has been reached</summary>
    Public Event AnalysisTemperature(ByVal sender As Object, ByVal e As AnalysisTemperatureEventArgs)
    ''' <summary>Event indicating a new rack temperature has been reached</summary>
    Public Event RackTemperature(ByVal sender As Object, ByVal e As RackTemperatureEventArgs)
    ''' <summary>Forwarded event indicating event has been received on sample compartment sensor</summary>
    Public Event SampleCompartmentLightStateChanged As EventHandler

    ''' <summary>Forwarded event indicating the workspace is to be cleaned</summary>
    Public Event CleanWorkSpace(ByVal sender As System.Object, ByVal e As CleanWorkSpaceEventArgs)
    ''' <summary>Forwarded event indicating lines are to be appended</summary>
    Public Event AppenLines(ByVal sender As System.Object, ByRef e As AppendLinesEventArgs)
    ''' <summary>CustomCommand can be edited and changed</summary>
    Public Event CustomCommandStart(ByVal sender As Object, ByRef e As CustomCommandEventArgs)
    ''' <summary>Used to send a hide message trigger</summary>
    Public Event HideMessage(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ''' <summary>Forwarded event indicating a subsequence is READY</summary>
    Public Event SubSequenceReady(ByVal sender As System.Object, ByVal e As SubSequenceReadyEventArgs)
    ''' <summary>Forwarded event indicating an instrument error</summary>
    Public Event InstrumentException(ByVal sender As Object, ByVal e As InstrumentExceptionEventArgs)
    ''' <summary>Forwarded event requesting a message to be shown</summary>
    Public Event ShowMessage(ByVal sender As Object, ByVal e As ShowMessageEventArgs)
    ''' <summary>Forwarded event requesting an alert to be shown</summary>
    Public Event ShowAlert(ByVal sender As Object, ByVal e As ShowAlertEventArgs)
    ''' <summary>Forwarded event requesting an application to be executed</summary>
    Public Event ExecuteApplication(ByVal sender As Object, ByVal e As ExecuteApplicationEventArgs)
    ''' <summary>Forwarded event requesting a sound to be played</summary>
    Public Event PlaySound(ByVal sender As Object, ByVal e As PlaySoundEventArgs)
    ''' <summary>Forwarded event requesting a scale to be set</summary>
    Public Event SetScale(ByVal sender As Object, ByVal e As SetScaleEventArgs)
    ''' <summary>StandbyEvent informs about standby state transitions</summary>
    Public Event Standby(ByVal sender As System.Object, ByVal e As StandbyEventArgs)
    ''' <summary>State transitions on state monitor</summary>
    Public Event StateChanged(ByVal sender As System.Object, ByVal e As StateChangedEventArgs)
    ''' <summary>Forwarded event that give Abort status</summary>
    Public Event AbortState(ByVal sender As Object, ByVal e As AbortStateEventArgs)
    ''' <summary>Forwarded event indicating a wait for temperature</summary>
    Public Event Wait4Temperature(ByVal sender As Object, ByVal e As Wait4TempEventArgs)
    ''' <summary>Forwarded event indicating a file tag command</summary>
    Public Event FileTagCommand(ByVal sender As Object, ByVal e As FileTagCommandEventArgs)
    ''' <summary>Forwarded event indicating a power save request</summary>
    Public Event PowerSave(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>Event indicating that a cycle has started.</summary>
    Public Event CycleStart(ByVal sender As System.Object, ByVal e As CycleEventArgs)
    ''' <summary>Event indicating that a cycle has ended.</summary>
    Public Event CycleEnd(ByVal sender As System.Object, ByVal e As CycleEventArgs)

#End Region

    ''' <summary>
    ''' Private so that instances come only from the shared _instance initializer. Field
    ''' initializers, including the paths, run before this body, so _pathToSystem is already set
    ''' when the configuration is read.
    ''' </summary>
    Private Sub New()

        'Try Log4Net
        Try
            ' If getting the logger fails, the error goes to the exception manager and
            ' construction continues.
            _log = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.LogException(ex)
        End Try
        Me.myInstrumentConfiguration = New InstrumentConfiguration(_pathToSystem)

        ' Get configFileSetting
        _configFileSettings = CType(ConfigurationManagement.ConfigurationManager.Instance.GetSection(CONFIGURATION_SECTION), XmlManagement.XmlHashTable)

        ' create minimal InstrumentControls
        State = New StateMachine
        ' InstrumentState takes the state machine, so State must be created first.
        InstrumentStateMonitor = New InstrumentState(State)
        MethodControlItem = New MethodControl
        systemInitiation = New SystemInitation
        ChipControlItem = New ChipControl
        RackControlItem = New RackControl
        StandByControlItem = New StandbyControl
        InstrumentFileHandlerItem = New InstrumentFileHandler
        AbortHandlerItem = New AbortHandler
        ' IFCItem has to exist before UpdateCommandConfiguration runs, because that method
        ' reads PathToIFCOptions. CommandConfigurationItem is not built here. It is loaded on
        ' connect or on first CommandConfiguration access.
        IFCItem = IFC.CreateDefaultIFC
        CommandItem = New CommandControl
        PowerSavePreventer = New PowerSavePreventionForm
    End Sub

#Region " Public properties "

    ''' <summary>Holds command configuration used to communicate with the instrument</summary>
    Public ReadOnly Property CommandConfiguration() As CommandConfiguration
        Get
            ' Loaded on first access when no connect has loaded it yet. This can throw the
            ' InstrumentManagerException raised by UpdateCommandConfiguration.
            If CommandConfigurationItem Is Nothing Then UpdateCommandConfiguration()
            Return CommandConfigurationItem
        End Get
    End Property
    ''' <summary>Reference to configuration object</summary>
    Friend ReadOnly Property Configuration() As System.Collections.Hashtable
        Get
            Return _configFileSettings
        End Get
    End Property
    ''' <summary>
    ''' The instrumentConfiguration read from local machine.config file
    ''' </summary>
    Public ReadOnly Property InstrumentConfiguration() As InstrumentConfiguration
        Get
            Return Me.myInstrumentConfiguration
        End Get
    End Property

    ''' <summary>Holds the current abort status (true = Abort is active)</summary>
    Public ReadOnly Property Aborted() As Boolean
        Get
            Return _abort
        End Get
    End Property

    ''' <summary>Holds the current compressor Error status (true = Error)</summary>
    Public ReadOnly Property CompressorError() As Boolean
        Get
            Return _compressorError
        End Get
    End Property

    ''' <summary>Holds reset compressor error</summary>
    Public ReadOnly Property ResetCompressorError() As Boolean
        Get
            Return Me._resetCompressorError
        End Get
    End Property

    ''' <summary>Holds the state monitor object</summary>
    Public ReadOnly Property InstrumentState() As InstrumentState
        Get
            Return Me.InstrumentStateMonitor
        End Get
    End Property

    ''' <summary>Instance accessor for singleton</summary>
    Public Shared ReadOnly Property Instance() As InstrumentManager
        Get
            ' _instance is already created by its shared initializer, so this branch runs only
            ' if that field is ever Nothing.
            If _instance Is Nothing Then
                _instance = New InstrumentManager
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Returns the port last requested, or -1 after a failed connect attempt.
    ''' </summary>
    Public ReadOnly Property comPort() As Integer
        Get
            Return _communicationPort
        End Get
    End Property
    Public Property Trace() As Boolean
        Get
            Return Me.MethodControlItem.methodClient.BMethodLinkTrace
        End Get
        Set(ByVal Value As Boolean)
            Me.MethodControlItem.methodClient.BMethodLinkTrace = Value
        End Set
    End Property

    ''' <summary>Holds needles configuration</summary>
    Public ReadOnly Property NeedlesConfiguration() As Windows.Forms.RackTray.NeedlesConfiguration
        Get
            Return _needlesConfiguration
        End Get
    End Property

    ''' <summary>Indicates recovering state during/after Abort</summary>
    Public ReadOnly Property RecoveringAfterAbort() As Boolean
        Get
            Return Me.AbortHandlerItem.RecoveringAfterAbort
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Close down the instrument for use
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' StopStandby
    ''' Sequence -q term.seq
    ''' </remarks>
    Public Sub CloseDownInstrument()
        ' Only a connected instrument with a docked chip is terminated. In any other state
        ' this method does nothing.
        If Me.State.InstrumentState = ConnectionState.READY And Me.State.ChipState = Control.InstrumentManagement.ChipState.DOCKED Then
            Me.StandByControlItem.StopStandby()
            Me.CommandItem.QueueSpawn("sequence -q term.seq")
            Dim terminateTime As DateTime = Now.Add(New TimeSpan(0, 5, 0))
            ' Polls every 50 ms for at most 5 minutes. It stops early on abort or once the
            ' command is no longer busy. DoEvents keeps the UI message loop running while this
            ' waits on the UI thread.
            While Not _abort And System.DateTime.Compare(Now, terminateTime) < 0 And CommandItem.Busy
                System.Threading.Thread.Sleep(50)
                System.Windows.Forms.Application.DoEvents()
            End While
            ' Only a nonzero LastErrorCode throws. Running out the 5 minute limit or an abort
            ' ends the wait without an exception.
            If CommandItem.LastErrorCode <> 0 Then Throw New InstrumentException(CommandItem.LastErrorCode)
        End If
    End Sub

    ''' <summary>
    ''' If application is terminated abnormally,save state implicitly.
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' InstrumentState.SaveDegasserUsage()
    ''' InstrumentState.SaveVacuumUnitUsage()
    '''</remarks>
    Public Sub FinalCloseAndSaveState()
        ' Uses _instance, which is this same object under the singleton.
        _instance.InstrumentState.SaveDegasserUsage()
        _instance.InstrumentState.SaveVacuumUnitUsage()
    End Sub

    ''' <summary>
    ''' Aborts any active command and method
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' AbortHandlerItem.Abort
    '''</remarks>
    Public Function Abort() As Boolean
        ' Check if there is an reset procedure waiting, do not start another abort in that case
        If _abort AndAlso Not (Me.AbortHandlerItem.RecoveringAfterAbort) Then Return False

        ' Set before the handler runs, so IsAborted and IsBusy already report the abort to
        ' loops polling a link during AbortHandlerItem.Abort.
        _abort = True
        AbortHandlerItem.Abort()
        ' Raised after the handler call, so subscribers see Abort only once the handler has
        ' been started.
        RaiseEvent AbortState(Me, New AbortStateEventArgs(Control.InstrumentManagement.AbortState.Abort))
        Return True
    End Function

    ''' <summary>
    ''' Reset the instrument after an aborted run
    ''' Parameter Wash indicates system wash during recover
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' Abort=false
    ''' Wait4AbortedCommand
    ''' wait4AbortMethod
    ''' AbortHandlerItem.AbortReset
    ''' AbortHandlerItem.StartStatusProcesses
    ''' AbortHandlerItem.Wait4StatusProcesses
    ''' Abort=false
    '''</remarks>
    Public Sub AbortReset(ByVal Wash As Boolean)
        ' If an abort is in progresss wait before performing a reset
        Dim Aborting As Boolean
        ' Nothing happens unless an abort is active. Both waits below always run, because the
        ' Not checks do not short-circuit. Exit Sub still runs the Finally block. That block
        ' raises Finished and clears _abort unless TerminateAbortRecover is set, in which case
        ' _abort stays True.
        If _abort Then
            Try
                _abort = True
                ' _abort is already True inside this branch. Either wait failing leaves the
                ' reset undone and jumps to the Finally block.
                If Not (Me.AbortHandlerItem.Wait4AbortedCommand()) Then Aborting = True
                If Not (Me.AbortHandlerItem.Wait4AbortMethod) Then Aborting = True
                If Aborting Then Exit Sub

                RaiseEvent AbortState(Me, New AbortStateEventArgs(Control.InstrumentManagement.AbortState.Reset))
                AbortHandlerItem.AbortReset(Wash)

                ' A failed reset switches the manager to port 0 through
                ' DisconnectFromInstrument. That makes a later ConnectToInstrument(0) return
                ' True at once.
                If Not Me.AbortHandlerItem.Wait4AbortReset() Then
                    ' Reset failed, try to restart the instrument
                    Instance.DisconnectFromInstrument()
                    ' The reset failure path clears the abort flag here. Finished is still
                    ' raised by the Finally block.
                    _abort = False
                Else
                    ' Reset ok
                    ' Start recovery in order to be able to restart the method for Truncate retry
                    ' or start the chip for InjectSlop
                    Me.AbortHandlerItem.RecoveringAfterAbort = True
                    ' Cleared before recovery starts, so the Finally block reports Finished
                    ' unless something sets it again while the status processes run.
                    Me.AbortHandlerItem.TerminateAbortRecover = False
                    RaiseEvent AbortState(Me, New AbortStateEventArgs(Control.InstrumentManagement.AbortState.Restart))
                    AbortHandlerItem.StartStatusProcesses()
                    ' _abort stays True until the status processes have finished, so links
                    ' polled during recovery still report aborted.
                    Me.AbortHandlerItem.Wait4StatusProcesses()

                    ' Reset finnaly done
                    _abort = False

                    ' Now put system in wash state so that we can do a method prime     
                    RaiseEvent AbortState(Me, New AbortStateEventArgs(Control.InstrumentManagement.AbortState.Wash))
                    ' Runs after _abort is cleared, so the wash step is not treated as aborted
                    ' by IsAborted or IsBusy.
                    AbortHandlerItem.AbortReady()
                End If
            Finally
                ' TerminateAbortRecover is cleared just before the status processes start, so
                ' it is True here only if it was set during recovery or was already set on an
                ' early exit. In that case Finished is not raised and _abort is left as it is.
                If Me.AbortHandlerItem.TerminateAbortRecover Then
                    Me.AbortHandlerItem.DebugLog("Abort reset terminated")
                Else
                    Me.AbortHandlerItem.DebugLog("Abort finished")
                    RaiseEvent AbortState(Me, New AbortStateEventArgs(Control.InstrumentManagement.AbortState.Finished))
                    _abort = False
                End If
                ' Always cleared, whichever path ran, so Abort treats a second abort as new
                ' rather than as one made during recovery.
                Me.AbortHandlerItem.RecoveringAfterAbort = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stops i.e. postpone any further execution of a method until resume is called
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' MethodControlItem.StopMethod
    '''</remarks>
    Public Sub StopRun()
        ' Relies on the MethodState ordering. A method still starting or idle is not stopped,
        ' and the call is silently ignored.
        If Me.State.MethodState > MethodState.IDLE Then Me.MethodControlItem.StopMethod()
    End Sub


    '''<summary> Goto Match label line</summary>
    '''<param name="labelId"> LabelId to go to. </param>
    Public Sub GotoMDLMethodLabelId(ByVal labelId As Integer)
        ' Same rule as StopRun: label jumps are ignored until the method is past IDLE.
        If Me.State.MethodState > MethodState.IDLE Then Me.MethodControlItem.GotoLabelId(labelId)
    End Sub

#Region " Instrument initiation methods "


    ''' <summary>Connects to a particular instrument.</summary>
    ''' <param name="communicationPort">Holds a value of which instument to connect to.
    ''' Use communication port value 0 to enter Simulation mode.
    ''' </param>
    ''' <remarks>
    ''' <item>Indicates connection by an raising an Connection event.</item>
    ''' </remarks>
    Public Function ConnectToInstrument(ByVal communicationPort As Integer) As Boolean

        ' Relies on the ConnectionState ordering: any state past OFFLINE counts as
        ' connected. Switching to another port then needs DisconnectFromInstrument first.
        If Me.State.InstrumentState > ConnectionState.OFFLINE And Not (communicationPort = _communicationPort) Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentAlreadyConnected)
        End If

        ' A repeat call for the current port is a no-op that reports success. The initial -1
        ' means any first call, including 0 for simulation, goes on to connect.
        If communicationPort = _communicationPort Then Return True
        ' The port is stored before the connect attempt. It is cleared again if the attempt
        ' fails, so a later call with the same port connects again.
        _communicationPort = communicationPort
        Dim connected As Boolean = Me.systemInitiation.ConnectToInstrument(communicationPort)
        If Not connected Then _communicationPort = -1
        ' log for the record
        If connected Then
            _log.Info("Connected to instrument on port:" & communicationPort)
        End If
        ' A configuration failure does not fail the connect. It is recorded with
        ' systemInitiation and the connect result is still returned.
        Try
            UpdateCommandConfiguration()
        Catch ex As Exception
            systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.CommandConfiguration, ex))
        End Try
        Return connected

    End Function

    '''<summary>
    ''' Disconnect the instrument
    ''' </summary>
    Public Sub DisconnectFromInstrument()
        ' Setting 0 before the call keeps _communicationPort equal to the port just requested.
        ' Per ConnectToInstrument, 0 is simulation mode.
        _communicationPort = 0
        systemInitiation.ConnectToInstrument(0)
        _log.Info("Disconnect from instrument ready")
    End Sub

#End Region
#Region "Run methods"
    ''' <summary>
    ''' Starts the supplied run method
    ''' </summary>
    ''' <param name="method">Holds the method to start</param>
    ''' <param name="data">Holds object associated with run</param>
    ''' <param name="numberOfCycles">Holds no of cycles to run</param>
    ''' <param name="allowStartWithoutChip">If "true", the Method will be started also if the Chip is undocked, if "false" and the Chop is undocked, it will throw exception</param>
    ''' <remarks>>Sequence to execute:
    ''' MethodControlItem.InitializeRun
    ''' MethodControlItem.StartMethod
    '''</remarks>
    Public Sub StartMethod(ByVal method As String, ByVal data As Solrato.Data.ControlDataManagement.DataManager, ByVal numberOfCycles As Integer, Optional ByVal allowStartWithoutChip As Boolean = False)

        ' Checked in this order, so a disconnected instrument reports InstrumentNotReady
        ' before any chip or method-state error.
        If Me.State.InstrumentState <> ConnectionState.READY Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        ElseIf Me.State.ChipState <> ChipState.DOCKED AndAlso allowStartWithoutChip = False Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.NoChipDocked)
        ElseIf Me.State.MethodState = MethodState.UNDEF Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        ElseIf Me.State.MethodState <> MethodState.IDLE Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentBusy)
        End If

        ' Initialize run
        ' Set up everything for the run (including sampleflow)
        MethodControlItem.InitializeRun(data)

        ' Start method
        MethodControlItem.StartMethod(method, numberOfCycles)

    End Sub

    ''' <summary>
    ''' Starts the supplied run method and preruns it to check for errors
    ''' </summary>
    ''' <param name="method">Holds the method to preruns</param>
    ''' <remarks>Sequence to execute:
    ''' MethodControlItem.PrerunMethod
    '''</remarks>
    Public Sub PrerunMethod(ByVal method As String, ByRef errorFound As Boolean, ByRef errorLine As Integer, ByRef commentedMethod As String)

        ' Busy is raised before the prerun and Idle always after it. Subscribers get a matched
        ' pair even when an exception propagates. The ByRef results are filled by
        ' MethodControlItem.PrerunMethod.
        RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Busy))
        Try
            MethodControlItem.PrerunMethod(method, errorFound, errorLine, commentedMethod)
        Catch ex As Exception
            Throw
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Sub


    ''' <summary>
    ''' Adjusts the supplied run method
    ''' </summary>
    ''' <param name="method">Holds the method to adjust</param>
    ''' <remarks>Sequence to execute:
    ''' MethodControlItem.AdjustMethod
    '''</remarks>
    Public Sub AdjustMethod(ByVal method As String, ByVal secondsMode As Boolean, ByRef adjustedMethod As String)

        ' Same Busy/Idle pairing as PrerunMethod. adjustedMethod is set by
        ' MethodControlItem.AdjustMethod.
        RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Busy))
        Try
            MethodControlItem.AdjustMethod(method, secondsMode, adjustedMethod)
        Catch ex As Exception
            Throw
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Sub

#End Region


#Region "Chip methods"
    ''' <summary>
    ''' Undocks the chip
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' ChipControlItem.Undock
    ''' </remarks>
    Public Sub UndockChip()
        ' Undocking an already undocked chip is a no-op and raises no event. Otherwise Idle is
        ' raised whether the undock succeeds or throws.
        If Me.State.ChipState <> ChipState.UNDOCKED Then
            Try
                Me.ChipControlItem.Undock()
            Catch
                Throw
            Finally
                RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Send signal to move out the chip
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' ChipControlItem.PrepareDockChip
    ''' </remarks>
    Public Sub PrepareToDockChip()
        ' Only a docked chip is rejected. Any other chip state is passed to ChipControlItem.
        If (Me.State.ChipState = ChipState.DOCKED) Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.ChipAlreadyDocked)
        End If
        Try
            Me.ChipControlItem.PrepareToDockChip()
        Catch
            Throw
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Sub

    ''' <summary>
    ''' Docks the chip
    ''' </summary>
    ''' <param name="chipInfo">Holds information about the chip</param>
    ''' <remarks>Sequence to execute:
    ''' ChipControlItem.Dock(c)
    ''' </remarks>
    Public Sub DockChip(ByVal chipInfo As Data.ControlDataManagement.ChipInformation)
        ' Docking twice throws before the chip control is called. Idle is raised after both
        ' success and failure.
        If (Me.State.ChipState = ChipState.DOCKED) Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.ChipAlreadyDocked)
        End If
        Try
            Me.ChipControlItem.Dock(chipInfo)
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Sub

    ''' <summary>
    ''' Set current chip data (for updating sensorchipnumber)
    ''' </summary>
    ''' <param name="newChipData">id = current chip number</param>
    ''' <remarks>Sequence to execute:
    ''' ChipControlItem.SetCurrentChip
    ''' </remarks>
    Public Sub UpdateChipInformation(ByVal newChipData As Data.ControlDataManagement.ChipInformation)
        ' Changing chip data requires the full idle check, not just a docked chip.
        If Not SystemIdle() Then Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentBusy)

        Me.ChipControlItem.SetCurrentChip(newChipData)
    End Sub
#End Region

#Region "Rack Methods"
    ''' <summary>
    ''' Eject the rack
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' RackControlItem.EjectRack
    ''' </remarks>
    Public Sub EjectRack()
        ' Eject, insert and check are passed on without any state check here.
        Me.RackControlItem.EjectRack()
    End Sub

    ''' <summary>
    ''' Insert the rack
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' RackControlItem.InsertRack
    ''' </remarks>
    Public Sub InsertRack(ByVal rackBase As RackBase)
        Me.RackControlItem.InsertRack(rackBase)
    End Sub

    ''' <summary>Downloads sample description data in the rackbase to instrument by generating instrument specific setpositiontexts accroding to data contents</summary>
    ''' <remarks>
    ''' Sequence to execute:
    ''' RackcontrolItem.DownloadRackBase
    ''' </remarks>
    Public Sub DownloadRackBase(ByVal rackBase As RackBase)
        ' The idle check comes before Busy is raised, so a busy instrument gets an exception
        ' with no Busy/Idle events.
        If Not SystemIdle() Then Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentBusy)

        RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Busy))
        Try
            Me.RackControlItem.DownloadRackBase(rackBase)
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Sub

    ''' <summary>
    ''' Checks if the supplied data is possible to download to the current rack
    ''' </summary>
    ''' <param name="rackBase">Holds the data to check if possible to download to instrument</param>
    ''' <returns>True if possible to download, else false. False means that NO tray at a selected position</returns>
    ''' <remarks>Sequence to execute:
    ''' RackcontrolItem.CheckRackBase
    ''' </remarks>
    Public Function CheckRackBase(ByVal rackBase As RackBase) As Boolean
        Return Me.RackControlItem.CheckRackBase(rackBase)
    End Function

#End Region

#Region "Standby"
    ''' <summary>
    ''' Start Standby System function
    ''' </summary>
    ''' <param name="waitUntilStarted">Indicates if to wait until method is started</param>
    ''' <remarks>Sequence to execute:
    ''' StandByControlItem.StartStandby
    ''' </remarks>
    Public Sub StartStandby(ByVal waitUntilStarted As Boolean)
        ' Entering or leaving standby requires SystemIdle. A running method, sensorgram,
        ' wizard or a non-READY connection throws InstrumentBusy.
        If Not SystemIdle() Then Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentBusy)
        Me.StandByControlItem.StartStandby(waitUntilStarted)
    End Sub

    ''' <summary>
    ''' Stop Standby System function
    ''' </summary>
    ''' <remarks>Sequence to execute:
    ''' StandByControlItem.StopStandby
    ''' </remarks>
    Public Sub StopStandby()
        If Not SystemIdle() Then Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentBusy)
        Me.StandByControlItem.StopStandby()
    End Sub
#End Region

#Region "Set temperature"

    ''' <summary>
    ''' Set the analysis temperature
    ''' </summary>
    ''' <param name="temperature">Holds the temperature to set</param>
    ''' <returns>Components true if Temperature is set</returns>
    ''' <remarks>Sequence to execute:
    ''' InstrumentStateMonitor.SetAnalysisTemperature
    ''' </remarks>
    Public Function SetAnalysisTemperature(ByVal temperature As Single) As Boolean
        ' Busy is raised before the ready check, so the not-ready path raises Idle itself
        ' before throwing to keep the events paired.
        RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Busy))
        If Me.State.InstrumentState <> ConnectionState.READY Then
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If
        Try
            Return Me.InstrumentStateMonitor.SetAnalysisTemperature(temperature, True)
        Catch
            Throw
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try

    End Function
    ''' <summary>
    ''' Resets Run temperature and sets Error state to False
    ''' </summary>
    ''' <returns>Components true if ErrorReset is done</returns>
    ''' <remarks>Sequence to execute:
    ''' InstrumentStateMonitor.RunErrorReset
    ''' </remarks>
    Public Function RunErrorReset() As Boolean
        ' Not ready returns False without raising Busy or Idle.
        If Me.State.InstrumentState <> ConnectionState.READY Then
            Return False
        End If
        RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Busy))
        Try
            Return Me.InstrumentStateMonitor.RunErrorReset()
        Catch
            Throw
        Finally
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
        End Try
    End Function

    ''' <summary>
    ''' Set the rack temperature
    ''' </summary>
    ''' <param name="temperature">Holds the new temperature to set</param>
    ''' <returns>Components true if Temperature is set</returns>
    ''' <remarks>Sequence to execute:
    ''' InstrumentStateMonitor.SetRackTemperature
    ''' </remarks>
    Public Function SetRackTemperature(ByVal temperature As Integer) As Boolean
        ' Idle is raised before the exception, as in SetAnalysisTemperature. The call itself
        ' raises no Busy/Idle events.
        If Me.State.InstrumentState <> ConnectionState.READY Then
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        Return InstrumentStateMonitor.SetRackTemperature(temperature, True)
    End Function

    ''' <summary>
    ''' Set the rack illumination intensity
    ''' </summary>
    ''' <param name="percent">Holds the new intensity</param>
    ''' <remarks>Sequence to execute:
    ''' RackControlItem.SetRackIlluminationIntensity
    ''' </remarks>
    Public Sub SetRackIlluminationIntensity(ByVal percent As Integer)
        ' Same ready check as SetRackTemperature.
        If Me.State.InstrumentState <> ConnectionState.READY Then
            RaiseEvent InstrumentRunState(Me, New InstrumentRunStateEventArgs(Control.InstrumentManagement.InstrumentRunState.Idle))
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        Me.RackControlItem.SetRackIlluminationIntensity(percent)
    End Sub
#End Region

#Region "Set Compressor Error"

    Public Function SetCompressorError(ByVal hasError As Boolean) As Boolean
        ' Only stores the flag. It is read back through CompressorError.
        _compressorError = hasError
    End Function

    Public Function SetResetCompressError(ByVal resetValue As Boolean) As Boolean
        Me._resetCompressorError = resetValue
    End Function

#End Region

    ''' <summary>
    ''' ReloadCommandConfiguration and MethodserverCommandConfiguration
    ''' </summary>
    Public Sub ReloadCommandConfiguration()
        ' Reloads local command configuration first, then the method server's own command
        ' configuration.
        Me.UpdateCommandConfiguration()
        Me.MethodControlItem.ReloadMethodServerCommandConfiguration()
    End Sub

    ''' <summary>Starts execution of sub sequnence</summary>
    Public Function RunSubSequence(ByVal sequenceId As String, ByVal sequence As String, ByVal sequenceType As Control.InstrumentManagement.SubSequenceType) As Boolean
        Return Me.MethodControlItem.RunSubSequence(sequenceId, sequence, sequenceType)
    End Function


    ''' <summary>
    ''' Path to the root directory where the instrument manager, applications and health checks are located
    ''' </summary>
    ''' <remarks>Set at StartUp</remarks>
    Friend ReadOnly Property PathToRootDirectory() As String
        Get
            Return _pathToRootDirectory
        End Get
    End Property

    ''' <summary>
    ''' Path to current directory where instrument, settings and hardware data are located.
    ''' </summary>
    ''' <remarks>Set at StartUp
    ''' Proper Readonly property for pathToSystem</remarks>
    Public ReadOnly Property PathToSystem() As String
        Get
            Return _pathToSystem
        End Get
    End Property

    ''' <summary>
    ''' Path to instrument options file e.g. wizard_option.ini
    ''' </summary>
    ''' <remarks>Set at StartUp
    ''' Readonly property for pathToOptions</remarks>
    Friend ReadOnly Property PathToOptions() As String
        Get
            Return _pathToOptions
        End Get
    End Property

    ''' <summary>
    ''' Path to current directory where ifc is located
    ''' </summary>
    Public ReadOnly Property PathToIFCOptions() As String
        Get
            Return Me.IFCItem.PathToIFCOptions
        End Get
    End Property

    ''' <summary>
    ''' Path to current directory where wizard data are located.
    ''' </summary>
    ''' <remarks>Set at StartUp
    ''' Proper Readonly property for PathToWizard</remarks>
    Friend ReadOnly Property PathToWizard() As String
        Get
            Return _pathToWizard
        End Get
    End Property

    ''' <summary>
    ''' Path to current directory where application data are located.
    ''' </summary>
    ''' <remarks>Set at StartUp
    ''' Proper Readonly property for PathToApplicationData</remarks>
    Public ReadOnly Property PathToApplicationData() As String
        Get
            Return _pathToApplicationData
        End Get
    End Property

    ''' <summary>Loads command parameter information and IFC data from options directory and adds cmdifc.ini from the instrument directory to message path for configuration of the instrument command library</summary>
    Friend Sub UpdateCommandConfiguration()
        ' cmd.ini is always read from the system directory. cmdifc.ini is taken from the IFC
        ' options directory when it exists there, otherwise from the system directory.
        ' PathToIFCOptions is joined directly to the file name, so it must end with a
        ' separator.
        Dim cmdPath As String = _pathToSystem & _CMD_FILE_NAME
        Dim cmdIfcPath As String = Me.IFCItem.PathToIFCOptions & _CMDIFC_FILE_NAME
        If Not System.IO.File.Exists(cmdIfcPath) Then
            cmdIfcPath = _pathToSystem & _CMDIFC_FILE_NAME
        End If
        Try
            ' CommandConfigurationItem is replaced before the IFC and method-server steps. If
            ' one of them fails, the new item stays in place and the error is rethrown with
            ' both file paths.
            CommandConfigurationItem = New CommandConfiguration(cmdPath, cmdIfcPath, Me.myInstrumentConfiguration.InstrumentType)
            Me.IFCItem.LoadIfcInformation(CommandConfigurationItem)
            ' Update command definitions on method server also
            Me.MethodControlItem.ConfigureMethodServer()
        Catch ex As Exception
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidInstrumentConfiguration, ex, cmdPath, cmdIfcPath)
        End Try
    End Sub

    ''' <summary>
    ''' Determines if a command or run have been aborted.
    ''' </summary>
    ''' <param name="link">Commant that succeded or failed with abort</param>
    ''' <returns>True if command successfully aborted, else false</returns>
    Friend Shared Function IsAborted(ByVal link As BCommunicationLink) As Boolean

        ' A link that has left READY counts as aborted even when no abort was requested, so a
        ' lost connection ends waits the same way as an abort.
        Return (link.ConnectionState <> ConnectionState.READY) OrElse Instance._abort

    End Function

    ''' <summary>
    ''' Determines if a command or run is busy.
    ''' </summary>
    ''' <param name="link">Link to check for busy status</param>
    ''' <returns>True if method running, else false</returns>
    Friend Shared Function IsBusy(ByVal link As BCommunicationLink) As Boolean

        ' All three conditions must hold. A disconnect or a global abort makes waiting loops
        ' stop even while the link still reports Busy.
        Return link.Busy AndAlso link.ConnectionState = ConnectionState.READY AndAlso Not Instance._abort

    End Function

    ''' <summary>Format errorcode for logging</summary>
    Friend Shared Function FormatedExitcode(ByVal exitcode As Integer) As String
        ' Splits the code into high and low parts of 256. For example, 1234 gives 1234 \ 256 =
        ' 4 and 1234 Mod 256 = 210, so the result is "004:210". Codes of 65536 and more give
        ' more than three digits in the first part, e.g. 70000 gives "273:112".
        Return String.Format("{0:000}:{1:000}", exitcode \ 256, exitcode Mod 256)
    End Function

    ''' <summary>Raises unhandled instrument manager exception, Fatal exceptions should result in application shutdown</summary>
    Friend Sub RaiseUnhandledExceptionsEvent(ByVal ex As Exception)
        RaiseEvent Exception(Me, New ExceptionEventArgs(ex))
    End Sub

    ''' <summary>
    ''' Check if system is idle
    ''' </summary>
    Private Function SystemIdle() As Boolean
        ' Check state machine for busy status
        If Me.State.InstrumentState <> ConnectionState.READY Then
            ' instrument busy
            Return False
        ElseIf Me.State.MethodState <> MethodState.IDLE Then
            ' Run is active
            Return False
        ElseIf Me.State.SensorgramState <> SensorgramState.IDLE Then
            ' Fraction collection is active
            Return False
        ElseIf Me.State.WizardState <> WizardState.IDLE Then
            ' Wizardis busy
            Return False
        End If

        ' Nothing is busy !!!
        Return True
    End Function

    Private Sub myMethodControl_FileTagCommand(ByVal sender As Object, ByVal e As FileTagCommandEventArgs) Handles MethodControlItem.FileTagCommand
        RaiseEvent FileTagCommand(Me, e)
    End Sub

    Private Sub systemInitiation_InitiationIssuesEvent(ByVal sender As Object, ByVal e As InitiationIssuesEventArgs) Handles systemInitiation.InitiationIssuesEvent
        RaiseEvent InitiationIssues(Me, e)
    End Sub

    Private Sub myStandByControl_StandbyEvent(ByVal sender As Object, ByVal e As StandbyEventArgs) Handles StandByControlItem.StandbyEvent
        RaiseEvent Standby(Me, e)
    End Sub


    'Monitor event
    Private Sub state_StateChanged(ByVal e As StateChangedEventArgs) Handles State.StateChanged
        ' Forwarded events use this manager as sender in place of the originating component.
        RaiseEvent StateChanged(Me, e)
    End Sub


    'MethodControl event
    Private Sub myMethodControl_RunStartEvent(ByVal sender As Object, ByVal e As RunEventArgs) Handles MethodControlItem.RunStartEvent
        ' The IsInfoEnabled check avoids the log call when info logging is off. The event is
        ' raised either way.
        If _log.IsInfoEnabled Then _log.Info("RunStart")
        RaiseEvent RunStart(Me, e)
    End Sub

    Private Sub myMethodControl_RunReadyEvent(ByVal sender As Object, ByVal e As RunReadyEventArgs) Handles MethodControlItem.RunReadyEvent
        If _log.IsInfoEnabled Then _log.Info("RunReady")
        RaiseEvent RunReady(Me, e)
    End Sub
    ' SystemInitiation events
    Private Sub systemInitiation_ConnectionEvent(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles systemInitiation.ConnectionEvent
        ' The abnormal end reason is set before forwarding, so Connection subscribers already
        ' see ConnectionLost on the run data.
        If e.Connection = InstrumentConnectionState.ConnectionLost Then MethodControlItem.runData.SetAbnormalRunEndReason(RunDataLink.AbnormalRunEndReason.ConnectionLost)
        RaiseEvent Connection(Me, e)
    End Sub
    ' MehodController events
    Private Sub myMethodControl_TraceEvent(ByVal sender As Object, ByVal e As EventArgs) Handles MethodControlItem.TraceEvent
        RaiseEvent TraceData(Me, e)
    End Sub
    ' InstrumentStateMonitor events
    Private Sub InstrumentStateMonitor_TemperatureEvent(ByVal sender As Object, ByVal e As AnalysisTemperatureEventArgs) Handles InstrumentStateMonitor.TemperatureEvent
        RaiseEvent AnalysisTemperature(Me, e)
    End Sub
    ' InstrumentStateMonitor events
    Private Sub InstrumentStateMonitor_RackTemperatureEvent(ByVal sender As Object, ByVal e As RackTemperatureEventArgs) Handles InstrumentStateMonitor.RackTemperatureEvent
        RaiseEvent RackTemperature(Me, e)
    End Sub

    Private Sub InstrumentStateMonitor_SampleCompartmentLightOnChanged(ByVal sender As Object, ByVal e As EventArgs) Handles InstrumentStateMonitor.SampleCompartmentLightStateChanged
        ' A new EventArgs is sent, so the original arguments are not passed on.
        RaiseEvent SampleCompartmentLightStateChanged(Me, New EventArgs)
    End Sub

    ' Clean workspace event
    Private Sub myMethodControl_CleanWorkSpaceEvent(ByVal sender As Object, ByVal e As CleanWorkSpaceEventArgs) Handles MethodControlItem.CleanWorkSpaceEvent
        If _log.IsInfoEnabled Then _log.Info("CleanWorkSpace")
        RaiseEvent CleanWorkSpace(Me, e)
    End Sub
    Private Sub myMethodControl_AppendLinesEvent(ByVal sender As Object, ByRef e As AppendLinesEventArgs) Handles MethodControlItem.AppendLinesEvent
        ' e is passed ByRef in both events, so a subscriber that replaces e hands the new
        ' object back to MethodControl.
        RaiseEvent AppenLines(Me, e)
    End Sub
    ''' <summary>Hide instrument manager messages</summary>
    Private Sub myMethodControl_HideMessageEvent(ByVal sender As Object, ByVal e As EventArgs) Handles MethodControlItem.HideMessageEvent
        RaiseEvent HideMessage(Me, e)
    End Sub
    ' SubSequenceReady
    Private Sub myMethodControl_SubSequenceReadyEvent(ByVal sender As Object, ByVal e As Control.InstrumentManagement.SubSequenceReadyEventArgs) Handles MethodControlItem.SubSequenceReadyEvent
        RaiseEvent SubSequenceReady(Me, e)
    End Sub


    ' Instrument Error box events (will be shown from the HardWare BCommunicationLink in bioapplications).
    Private Sub myMethodControl_ErrorBoxEvent(ByVal sender As Object, ByRef e As ErrorBoxEventArgs) Handles MethodControlItem.ErrorBoxEvent
        ' Error boxes are answered with OK here, so no dialog blocks the method server. This
        ' kind is raised through the Exception event, not InstrumentException.
        Dim ex As New InstrumentManagerException(e.Message)
        ExceptionManagement.ExceptionManager.Instance.LogException(ex)
        Instance.RaiseUnhandledExceptionsEvent(ex)
        e.ReplyButton = System.Windows.Forms.DialogResult.OK
        MethodControlItem.runData.SetAbnormalRunEndReason(RunDataLink.AbnormalRunEndReason.InstrumentError)
    End Sub
    Private Sub myMethodControl_OS9ErrorBoxEvent(ByVal sender As Object, ByRef e As OS9ErrorBoxEventArgs) Handles MethodControlItem.OS9ErrorBoxEvent
        ' OS9 and sequence error boxes are forwarded as InstrumentException and also marked as
        ' an instrument-error run end.
        Dim ex As New InstrumentException(e.ErrorCode)
        ExceptionManagement.ExceptionManager.Instance.LogException(ex)
        RaiseEvent InstrumentException(Me, New InstrumentExceptionEventArgs(ex))
        e.ReplyButton = System.Windows.Forms.DialogResult.OK
        MethodControlItem.runData.SetAbnormalRunEndReason(RunDataLink.AbnormalRunEndReason.InstrumentError)
    End Sub
    Private Sub myMethodControl_SequenceErrorBoxEvent(ByVal sender As Object, ByRef e As SequenceErrorBoxEventArgs) Handles MethodControlItem.SequenceErrorBoxEvent
        Dim ex As New InstrumentException(e.ErrorCode, e.ErrorLine)
        ExceptionManagement.ExceptionManager.Instance.LogException(ex)
        RaiseEvent InstrumentException(Me, New InstrumentExceptionEventArgs(ex))
        e.ReplyButton = System.Windows.Forms.DialogResult.OK
        MethodControlItem.runData.SetAbnormalRunEndReason(RunDataLink.AbnormalRunEndReason.InstrumentError)
    End Sub

    ' Messagebox events from the method server
    Private Sub myMethodControl_ShowMessageEvent(ByVal sender As Object, ByVal e As ShowMessageEventArgs) Handles MethodControlItem.ShowMessageEvent
        RaiseEvent ShowMessage(Me, e)
    End Sub

    Private Sub myMethodControl_ShowAlertEvent(ByVal sender As Object, ByVal e As ShowAlertEventArgs) Handles MethodControlItem.ShowAlertEvent
        RaiseEvent ShowAlert(Me, e)
    End Sub

    Private Sub myMethodControl_ExecuteApplicationEvent(ByVal sender As Object, ByVal e As ExecuteApplicationEventArgs) Handles MethodControlItem.ExecuteApplicationEvent
        RaiseEvent ExecuteApplication(Me, e)
    End Sub

    Private Sub myMethodControl_PlaySoundEvent(ByVal sender As Object, ByVal e As PlaySoundEventArgs) Handles MethodControlItem.PlaySoundEvent
        RaiseEvent PlaySound(Me, e)
    End Sub

    Private Sub myMethodControl_SetScaleEvent(ByVal sender As Object, ByVal e As SetScaleEventArgs) Handles MethodControlItem.SetScaleEvent
        RaiseEvent SetScale(Me, e)
    End Sub

    ' Cycle start/end events
    Private Sub myMethodControl_CycleStartEvent(ByVal sender As Object, ByVal e As CycleEventArgs) Handles MethodControlItem.CycleStartEvent
        RaiseEvent CycleStart(Me, e)
    End Sub
    Private Sub myMethodControl_CycleEndEvent(ByVal sender As Object, ByVal e As CycleEventArgs) Handles MethodControlItem.CycleEndEvent
        RaiseEvent CycleEnd(Me, e)
    End Sub
    Private Sub myPowerSavePreventer_PowerSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PowerSavePreventer.PowerSave
        RaiseEvent PowerSave(Me, e)
    End Sub

    ''' <summary>Raise custom command start event, the subscribers can alter or accept command</summary>
    Friend Sub FireCustomCommandStartEvent(ByVal e As CustomCommandEventArgs)
        ' e is ByVal here. Subscribers can change the object's contents, but replacing e does
        ' not reach the caller.
        RaiseEvent CustomCommandStart(Me, e)
    End Sub

    ''' <summary>Called from method control to forward wait4temp event</summary>
    Friend Sub FireWait4TempEvent(ByVal wait4TempCommand As Wait4TempCommand)
        '' Log for the record
        _log.Debug("Fire Wait4Temperature")
        ' Each forward wraps the command in a new Wait4TempEventArgs.
        RaiseEvent Wait4Temperature(Me, New Wait4TempEventArgs(wait4TempCommand))
    End Sub
End Class
