' Dispatches custom commands that arrive through start and exit callbacks. Each start creates a
' CustomCommand, records it by id in a running table and queues it. A 10 ms Windows Forms timer
' then takes one queued command per tick and picks its procedure: a built-in handler from the name
' map, a handler from a supplier assembly listed in the "Custom Commands" configuration section,
' or otherwise a start event raised through InstrumentManager. Initialize must run first so both
' maps are filled. Exit callbacks find the command by id, notify it and drop it; the temperature
' commands share one communication link whose port is set through ComPort.
Imports System.Threading
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows.Forms
Imports System.IO
Imports Solrato.IO
Imports Solrato.Framework.Instrument

Friend Class CustomCommandManager

#Region " Nested classes "

    ''' <summary>
    ''' Wraps a StartCustomCommand delegate so it can be stored as a Hashtable value and read back
    ''' through Procedure.
    ''' </summary>
    Private Class CustomCommandDelegate

        Private _procedure As CustomCommand.StartCustomCommand

        Public ReadOnly Property Procedure() As CustomCommand.StartCustomCommand
            Get
                Procedure = _procedure
            End Get
        End Property

        Public Sub New(ByVal procedure As CustomCommand.StartCustomCommand)
            _procedure = procedure
        End Sub

    End Class

#End Region

#Region " Fields "

    ''' <summary>
    ''' Created on the first read of Instance; the constructor is private, so Instance is the only
    ''' way to get one.
    ''' </summary>
    Private Shared _instance As CustomCommandManager

    ''' <summary>
    ''' A Windows Forms timer raises Tick on the thread running the message loop, so command
    ''' procedures run there and not inside the start callback.
    ''' </summary>
    Private WithEvents _customCommandTimer As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Holds the command most recently started; the tick handler clears it once a command has been
    ''' dequeued.
    ''' </summary>
    Private _newCustomCommand As CustomCommand
    ''' <summary>
    ''' FIFO of commands that have started but have not yet been given a procedure.
    ''' </summary>
    Private _pendingCustomCommands As New Queue()

    ''' <summary>
    ''' Shared by SETTEMP/SETRACKTEMP, which queue command batches on it, and by WAIT4TEMP, which
    ''' hands it to each Wait4TempCommand.
    ''' </summary>
    Private WithEvents _temperatureCommunicationLink As New BCommunicationLink()
    ''' <summary>
    ''' Only the latest WAIT4TEMP waiter is held here; WithEvents wires its Ready event to the
    ''' handler below.
    ''' </summary>
    Private WithEvents _wait4TempCommand As Wait4TempCommand

    ''' <summary>
    ''' Keyed by command id; entries are added in OnCustomCommandStart and removed only in
    ''' OnCustomCommandExit.
    ''' </summary>
    Private _runningCustomCommands As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

    ''' <summary>
    ''' Built-in command name to CustomCommandDelegate; the case-insensitive comparer makes
    ''' "settemp" and "SETTEMP" the same key.
    ''' </summary>
    Private _customCommandMap As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
    ''' <summary>
    ''' Command name to supplier id, in the form "assembly path;type name" taken from the
    ''' configuration section.
    ''' </summary>
    Private _customCommandSupplierMap As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

    Private Shared _log As log4net.ILog

#End Region

#Region " Properties "

    Public Shared ReadOnly Property Instance() As CustomCommandManager
        Get
            If _instance Is Nothing Then _instance = New CustomCommandManager()
            Instance = _instance
        End Get
    End Property

    ''' <summary>
    ''' The root directory is copied from InstrumentManager before the port is assigned.
    ''' </summary>
    Friend WriteOnly Property ComPort() As Integer
        Set(ByVal value As Integer)
            _temperatureCommunicationLink.AppRootDir = InstrumentManager.Instance.PathToRootDirectory
            _temperatureCommunicationLink.ComPort = value
        End Set
    End Property

#End Region

#Region " Constructor "

    Private Sub New()
        _log = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

#End Region


#Region " Private Methods "

    ''' <summary>
    ''' Resolves a supplier id to a new ICustomCommandSupplier instance. For example,
    ''' "Plugins\Foo;Ns.Supplier" gives assembly path "Plugins\Foo" and type "Ns.Supplier". The path
    ''' is taken relative to the application startup folder. Each failure throws an
    ''' InstrumentManagerException with its own type.
    ''' </summary>
    Private Function LoadCustomCommandSupplierObject(ByVal objectId As String) As ICustomCommandSupplier

        Dim assemblyPath As String
        Dim objectName As String

        '
        ' Extract the assembly path and the object name from the object name parameter.
        '
        Dim pos As Integer = objectId.LastIndexOf(";"c)
        ' The last semicolon is used, so everything before it counts as the path; an id without a
        ' semicolon is rejected.
        If pos >= 0 Then
            assemblyPath = objectId.Substring(0, pos)
            objectName = objectId.Substring(pos + 1)
        Else
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidCustomCommandSupplierId, New String() {objectId})
        End If

        '
        ' Extract the actual name of the assembly file.  It might have
        ' the extension dll or not.  Try to load both to work around these
        ' two scenarios.
        '
        Dim fullAssemblyPath As String = Path.Combine(Application.StartupPath, assemblyPath)
        ' For "Plugins\Foo", StartupPath\Plugins\Foo is tried first, then
        ' StartupPath\Plugins\Foo.dll; if neither exists the exception lists both the given and
        ' the tried path.
        If Not File.Exists(fullAssemblyPath) Then
            fullAssemblyPath = fullAssemblyPath & ".dll"
            If Not File.Exists(fullAssemblyPath) Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.CannotFindCustomCommandSupplierDll, New String() {assemblyPath, fullAssemblyPath})
            End If
        End If
        assemblyPath = fullAssemblyPath

        '
        ' Load the assembly.
        '
        Dim customCommandSupplierAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        If customCommandSupplierAssembly Is Nothing Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToLoadAssembly, New String() {assemblyPath})
        End If

        '
        ' Create the object.
        '
        Dim customCommandSupplierObject As ICustomCommandSupplier
        Try
            ' CType throws if the created object does not implement the interface, which is
            ' reported as a load failure; a type name not found in the assembly yields Nothing,
            ' which is handled below.
            customCommandSupplierObject = CType(customCommandSupplierAssembly.CreateInstance(objectName), ICustomCommandSupplier)
        Catch ex As Exception
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToLoadCustomCommandSupplier, New String() {assemblyPath, objectName})
        End Try

        If customCommandSupplierObject Is Nothing Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToCreateCustomCommandSupplierObject, New String() {assemblyPath, objectName})
        End If

        '
        ' Done - return the object.
        '
        LoadCustomCommandSupplierObject = customCommandSupplierObject

    End Function

#End Region

#Region " Friend Methods "

    ''' <summary>
    ''' Rebuilds both maps. Errors go into the caller's list instead of being thrown, so one bad
    ''' supplier line does not stop the lines after it.
    ''' </summary>
    Friend Sub Initialize(ByVal _exceptionCollection As ArrayList)

        Try
            ' Clearing first lets Initialize be called again without Add failing on duplicate
            ' keys.
            _customCommandMap.Clear()
            _customCommandMap.Add("STANDBY_START", New CustomCommandDelegate(AddressOf RunStandbyStartCustomCommand))
            _customCommandMap.Add("STANDBY_STOP", New CustomCommandDelegate(AddressOf RunStandbyStopCustomCommand))
            ' Both names share one handler, which tells them apart by the command name.
            _customCommandMap.Add("SETTEMP", New CustomCommandDelegate(AddressOf RunSetTempOrSetRackTempCustomCommand))
            _customCommandMap.Add("SETRACKTEMP", New CustomCommandDelegate(AddressOf RunSetTempOrSetRackTempCustomCommand))
            _customCommandMap.Add("WAIT4TEMP", New CustomCommandDelegate(AddressOf RunWait4TempCustomCommand))
            _customCommandMap.Add("CLEARCHIPINFO", New CustomCommandDelegate(AddressOf RunClearChipInfoCustomCommand))
            _customCommandMap.Add("READDIP", New CustomCommandDelegate(AddressOf RunReadDipCustomCommand))

            _customCommandSupplierMap.Clear()

            ' The value returned is the section text, not a name; it is split on line feeds and
            ' each line is trimmed, which also removes carriage returns.
            Dim sectionName As String = InstrumentManager.Instance.CommandConfiguration.GetSection("Custom Commands")
            If sectionName Is Nothing Then Exit Sub

            Dim strCommand As String
            Dim strArray() As String
            Dim commands() As String = sectionName.Split(ControlChars.Lf)
            For Each myCommand As String In commands
                strCommand = myCommand.Trim
                ' Blank lines and lines starting with ';' are skipped. Each other line is split at
                ' its first '='. For example, "MYCMD=Plugins\Foo;Ns.Supplier" maps MYCMD to
                ' "Plugins\Foo;Ns.Supplier". A line without '=' fails on strArray(1), and a
                ' repeated name fails on Add; both errors are collected.
                If strCommand.Length > 0 AndAlso Not strCommand.StartsWith(";") Then
                    strArray = strCommand.Split("=".ToCharArray(), 2)

                    Try
                        ' Loading here only checks that the supplier can be created; the instance
                        ' is discarded, and a fresh one is loaded on each use.
                        LoadCustomCommandSupplierObject(strArray(1))
                        _customCommandSupplierMap.Add(strArray(0), strArray(1))
                    Catch ex As Exception
                        _exceptionCollection.Add(ex)
                    End Try

                End If
            Next


        Catch ex As Exception
            _exceptionCollection.Add(ex)
        End Try
    End Sub

#End Region

#Region " ISIFCCallback Implementation "

    ''' <summary>
    ''' Only records and queues the command; Hashtable.Add throws if the id is already running.
    ''' </summary>
    Friend Sub OnCustomCommandStart(ByVal id As Integer, ByVal commandLine As String)
        _newCustomCommand = New CustomCommand(id, commandLine)
        _runningCustomCommands.Add(_newCustomCommand.Id, _newCustomCommand)
        _pendingCustomCommands.Enqueue(_newCustomCommand)
        '
        ' Start polling for the custom command
        '
        _customCommandTimer.Interval = 10
        _customCommandTimer.Start()
    End Sub

    Friend Sub OnCustomCommandExit(ByVal id As Integer, ByVal premature As Boolean, ByVal exitCode As Integer)
        '
        ' Tell the custom command that it exited.
        '
        If _log.IsDebugEnabled Then _log.Debug(String.Format("Exit custom command: {0}, # commands: {1}", id, _runningCustomCommands.Count))
        ' An unknown id is only logged.
        If _runningCustomCommands.ContainsKey(id) Then
            Dim customCommand As CustomCommand = CType(_runningCustomCommands(id), CustomCommand)
            ' Errors from the command's own exit handling are reported, and the entry is still
            ' removed afterwards.
            Try
                customCommand.OnCustomCommandExit(premature, exitCode)
            Catch ex As Exception
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
            End Try

            _runningCustomCommands.Remove(id)
        Else
            _log.Error("Exit unrecognized custom command id: " & id)
        End If
    End Sub

#End Region

#Region " Private and defined event handlers "

    Private Sub _customCommandTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _customCommandTimer.Tick
        Try
            ' Stopping first keeps the timer from firing again while a procedure runs; it restarts
            ' only if more commands wait, so three queued commands take three ticks.
            _customCommandTimer.Stop()
            Dim customCommand As CustomCommand = CType(_pendingCustomCommands.Dequeue(), CustomCommand)
            If _pendingCustomCommands.Count > 0 Then _customCommandTimer.Start()
            _newCustomCommand = Nothing
            Dim procedure As CustomCommand.StartCustomCommand

            ' Built-in names are checked before supplier names, so a supplier cannot replace a
            ' built-in; any other name falls through to the start event.
            If _customCommandMap.ContainsKey(customCommand.Command) Then
                procedure = CType(_customCommandMap(customCommand.Command), CustomCommandDelegate).Procedure
            ElseIf _customCommandSupplierMap.ContainsKey(customCommand.Command) Then
                procedure = AddressOf RunDynamicallySuppliedCustomCommand
            Else
                procedure = AddressOf RunRaiseEventCustomCommand
            End If

            customCommand.OnCustomCommandStart(procedure)
            procedure = Nothing
        Catch ex As Exception
            ' Errors from dequeuing or starting are reported through InstrumentManager rather than
            ' left to escape the timer event.
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try

    End Sub

    Private Sub _wait4TempCommand_Ready(ByVal sender As Object, ByVal e As EventArgs) Handles _wait4TempCommand.Ready
        _log.Debug("Wait4Temp is ready")
        '
        ' This will make it eligible for GC.
        '
        _wait4TempCommand = Nothing
    End Sub

#End Region

#Region " Private Command Procedures "

    Private Sub RunRaiseEventCustomCommand(ByVal customCommand As CustomCommand)
        InstrumentManager.Instance.FireCustomCommandStartEvent(New CustomCommandEventArgs(customCommand))
    End Sub

    ''' <summary>
    ''' A new supplier object is loaded on every call, so nothing carries over from one command to
    ''' the next.
    ''' </summary>
    Private Sub RunDynamicallySuppliedCustomCommand(ByVal customCommand As CustomCommand)

        Dim customCommandSupplier As ICustomCommandSupplier
        Dim commandName As String = _customCommandSupplierMap(customCommand.Command)
        customCommandSupplier = LoadCustomCommandSupplierObject(commandName)

        Try
            customCommandSupplier.CustomCommandStart(customCommand)
        Finally
            customCommandSupplier = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Puts the instrument into standby with a False argument and ends the command at once.
    ''' </summary>
    Private Sub RunStandbyStartCustomCommand(ByVal customCommand As CustomCommand)

        InstrumentManager.Instance.StandByControlItem.StartStandby(False)
        customCommand.Terminate(CustomCommandExitAction.ExitCommand)

    End Sub

    Private Sub RunStandbyStopCustomCommand(ByVal customCommand As CustomCommand)

        InstrumentManager.Instance.StandByControlItem.StopStandby()
        customCommand.Terminate(CustomCommandExitAction.ExitCommand)

    End Sub

    Private Sub RunSetTempOrSetRackTempCustomCommand(ByVal customCommand As CustomCommand)
        ' Case-insensitive, so "settemp" also counts as SETTEMP.
        Dim isSetTempCustomCommand As Boolean = String.Compare(customCommand.Command, "SETTEMP", True) = 0
        Dim temperature As String
        ' Exactly one argument is accepted; none or several end the command with the error code
        ' for SETTEMP or SETRACKTEMP.
        If customCommand.Arguments.Count = 1 Then
            temperature = customCommand.Arguments(0)
        Else
            Dim exitCode As CustomCommandOS9ExitCode
            If isSetTempCustomCommand Then
                exitCode = CustomCommandOS9ExitCode.SetTempInvalidOrMissingArgument
            Else
                exitCode = CustomCommandOS9ExitCode.SetRackTempInvalidOrMissingArgument
            End If

            customCommand.TerminateWithErrorCode(exitCode)
            Exit Sub
        End If

        Dim command As String
        If isSetTempCustomCommand Then
            ' The argument is passed as a substitution, so an argument of "37" passes "Temp=37";
            ' an empty result means the section has no command definition.
            command = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch("Command SetTemp", "Temp=" & temperature)
        Else
            command = InstrumentManager.Instance.CommandConfiguration.GetCommandBatch("Command RackTemp", "Temp=" & temperature)
        End If
        If command.Equals("") Then
            Dim exitCode As CustomCommandOS9ExitCode
            If isSetTempCustomCommand Then
                exitCode = CustomCommandOS9ExitCode.SetTempMissingCommandDefinition
            Else
                exitCode = CustomCommandOS9ExitCode.SetRackTempMissingCommandDefinition
            End If

            customCommand.TerminateWithErrorCode(exitCode)
            Exit Sub
        End If

        ' The batch is only queued on the link, and the command ends without waiting for it to be
        ' sent.
        _temperatureCommunicationLink.QueueSpawn = command
        customCommand.Terminate(CustomCommandExitAction.ExitCommand)

    End Sub

    Private Sub RunWait4TempCustomCommand(ByVal customCommand As CustomCommand)
        Try
            Wait4TempCommand.Log("->CUSTCMD WAIT4TEMP")
            ' Set before the argument check and before the waiter is built, so that the command is
            ' not treated as finished when this procedure returns.
            customCommand.KeepRunning = True
            If customCommand.Arguments.Count = 1 Then
                Dim temperature As String
                temperature = customCommand.Arguments(0)
                ' Replaces any earlier waiter reference; the new one gets the command, the target
                ' temperature and the shared link.
                _wait4TempCommand = New Wait4TempCommand(customCommand, temperature, _temperatureCommunicationLink)
            Else
                customCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.Wait4TempInvalidOrMissingArgument)
            End If
        Catch ex As Exception
            ' Any error ends the command with its own exit code and is wrapped and reported.
            customCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.Wait4TempException)
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException(InstrumentManagerExceptionType.CustomCommandException, ex))
        Finally
            Wait4TempCommand.Log("<-CUSTCMD WAIT4TEMP")
        End Try
    End Sub

    Private Sub RunClearChipInfoCustomCommand(ByVal customCommand As CustomCommand)
        ' Clears the current chip information and ends the command at once.
        InstrumentManager.Instance.ChipControlItem.CurrentChip.Clear()
        customCommand.Terminate(CustomCommandExitAction.ExitCommand)
    End Sub

    Private Sub RunReadDipCustomCommand(ByVal customCommand As CustomCommand)
        ' The command is kept open and passed to ReadDips along with the read.
        customCommand.KeepRunning = True
        InstrumentManager.Instance.MethodControlItem.runData.ReadDips(customCommand)
    End Sub

#End Region

End Class
