Imports System.Text
Imports log4net

''' <summary>
''' Represents a custom command.
''' </summary>
Public Class CustomCommand
    ''' <summary>
    ''' Signature of the start procedure that OnCustomCommandStart invokes with this instance.
    ''' </summary>
    Friend Delegate Sub StartCustomCommand(ByVal customCommand As CustomCommand)
    Private _id As Integer
    Private _commandLine As String = ""
    Private _command As String = ""
    Private _arguments As System.Collections.Specialized.StringCollection
    Private _exitAction As InternalCustomCommandExitAction = InternalCustomCommandExitAction.ExitCommand
    ''' <summary>
    ''' True from construction until the start procedure returns, so KeepRunning may be set
    ''' during that whole span.
    ''' </summary>
    Private _inOnCustomCommandStart As Boolean = True
    Private _terminated As Boolean = False
    Private _isRunning As Boolean = True
    Private _handled As Boolean = False
    Private _aborted As Boolean = False
    Private _tag As Object
    Private Shared _log As ILog

    ''' <summary>
    ''' Invoked when the custom command has terminated.
    ''' </summary>
    Public Event OnClosed As OnClosedEventHandler
    ''' <summary>
    ''' Invoked when the custom command has terminated prematurely.
    ''' </summary>
    Public Event OnAborted As OnAbortedEventHandler

    ''' <summary>
    ''' Delegate for the OnClosed event.
    ''' </summary>
    ''' <param name="sender">Object raising the event.</param>
    ''' <param name="e">Event arguments, see CustomCommandEventArgs.</param>
    Public Delegate Sub OnClosedEventHandler(ByVal sender As Object, ByVal e As CustomCommandEventArgs)
    ''' <summary>
    ''' Delegate for the OnAborted event.
    ''' </summary>
    ''' <param name="sender">Object raising the event.</param>
    ''' <param name="e">Event arguments, see CustomCommandEventArgs.</param>
    Public Delegate Sub OnAbortedEventHandler(ByVal sender As Object, ByVal e As CustomCommandEventArgs)

    ''' <summary>
    ''' Gets the id of the instance.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Return _id
        End Get
    End Property

    ''' <summary> 
    ''' Gets the command line text which generated the instance. 
    ''' </summary>
    Public ReadOnly Property CommandLine() As String
        Get
            Return _commandLine
        End Get
    End Property

    ''' <summary>
    ''' Gets the command name.
    ''' </summary>
    Public ReadOnly Property Command() As String
        Get
            Return _command
        End Get
    End Property

    ''' <summary>
    ''' Gets the command arguments list.
    ''' </summary>
    Public ReadOnly Property Arguments() As System.Collections.Specialized.StringCollection
        Get
            Return _arguments
        End Get
    End Property

    ''' <summary> Gets or sets whether the Custom Command should continue running
    ''' after the start procedure has ended. If <code>True</code>, the 
    ''' Custom Command will not terminate until it is aborted via UI or the
    ''' Terminate method is invoked. </summary>
    ''' <remarks>
    ''' An exception is thrown, if KeepRunning is set to <code>False</code>,
    ''' or if the CC has already been terminated.
    ''' </remarks>
    Public Property KeepRunning() As Boolean
        Get
            ' Terminate and error termination overwrite the exit action, so this reads False
            ' after either of them.
            Return (_exitAction = InternalCustomCommandExitAction.KeepRunning)
        End Get
        Set(ByVal Value As Boolean)
            ' Allowed only while the start procedure runs, only with True, and only before
            ' termination.
            If Not _inOnCustomCommandStart Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.KeepRunningCanOnlyBeSetInOnCustomCommandStart)
            End If
            If Value = False Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidCustomCommandKeepRunningValue)
            End If
            If _terminated Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.KeepRunningCannotBeSetForTerminatedCustomCommand)
            End If
            If _log.IsDebugEnabled Then
                _log.Debug(String.Format("Set keep running, id={0}", _id))
            End If
            ' Marking the command handled stops OnCustomCommandStart from killing it with
            ' InvalidCommand or ending it with ExitCommand.
            _handled = True
            _exitAction = InternalCustomCommandExitAction.KeepRunning
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the command line has been handled or not.
    ''' If not set to <code>True</code> the CC will be killed with a InvalidCommand error
    ''' when exiting the start procedure, and an UnhandledException will be raised.
    ''' </summary>
    Public Property Handled() As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal Value As Boolean)
            If _log.IsDebugEnabled Then
                _log.Debug(String.Format("Set Handled={0}, id={1}", Value.ToString, _id))
            End If
            _handled = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the custom command is running or has terminated.
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            ' Derived only from _terminated. Both the Terminate methods and
            ' OnCustomCommandExit set it.
            Return (Not _terminated)
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the termination is premature, ie the custom command has
    ''' been aborted.
    ''' </summary>
    Public ReadOnly Property Aborted() As Boolean
        Get
            Return _aborted
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a tag which can be any object. Can be used for references to
    ''' domain specific objects.
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(ByVal Value As Object)
            _tag = Value
        End Set
    End Property

    Friend Sub New(ByVal id As Integer, ByVal commandLine As String)
        _id = id
        _commandLine = commandLine
        _log = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

        ' Tabs become spaces and runs of spaces collapse to one before splitting. E.g. "
        ' MOVE<tab> 3   4" gives command "MOVE" and arguments "3" and "4".
        Dim sn As New System.Text.StringBuilder(commandLine)
        sn.Replace(ControlChars.Tab, " ")
        Dim L As Integer
        Do
            L = sn.Length
            ' One Replace pass only halves a run of spaces: 4 spaces become 2, then 1. The
            ' loop repeats until the length stops changing.
            sn.Replace("  ", " ")
        Loop While (L <> sn.Length)
        ' An empty or blank command line still yields one element, so Command is "" and
        ' Arguments is empty.
        Dim commands As String() = sn.ToString.Trim.Split(" ".ToCharArray)
        _command = commands(0)

        ' Also parse arguments
        _arguments = New System.Collections.Specialized.StringCollection
        Dim i As Integer
        ' With only a command word the upper bound is 0, so no arguments are added.
        For i = 1 To commands.GetUpperBound(0)
            _arguments.Add(commands(i))
        Next

        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("Created id: {0} CommandLine: {1}", _id, commandLine))
        End If
    End Sub

    ''' <summary>
    ''' Terminates the custom command.
    ''' </summary>
    ''' <param name="exitAction">Describes which action to take on exit.</param>
    ''' <remarks>
    ''' An exception is raised if the Custom Command was already terminated.
    ''' </remarks>
    Public Sub Terminate(ByVal exitAction As CustomCommandExitAction)
        ' Throws even after an abort, unlike the error-code variants, which return silently in
        ' that case.
        If _terminated Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.CustomCommandIsAlreadyTerminated)
        End If
        ' Any other value leaves the current exit action in place, but the command is still
        ' killed.
        Select Case exitAction
            Case CustomCommandExitAction.ExitAProg
                _exitAction = InternalCustomCommandExitAction.ExitAProg
            Case CustomCommandExitAction.ExitCommand
                _exitAction = InternalCustomCommandExitAction.ExitCommand
            Case CustomCommandExitAction.ExitMethod
                _exitAction = InternalCustomCommandExitAction.ExitMethod
        End Select
        _terminated = True
        _handled = True
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("Terminate id: {0} Action: {1}", _id, _exitAction.ToString))
        End If
        ' Normal termination always sends exit code 0 together with the chosen action.
        InstrumentManager.Instance.MethodControlItem.methodClient.CustCmdKill(_id, 0, _exitAction)
    End Sub

    ''' <summary>
    ''' Terminates the custom command with an error and sets the exit code.
    ''' </summary>
    ''' <param name="exitCode">CustomCommandOS9ExitCode</param>
    ''' <remarks>
    ''' The exit code must be of builtin type not available to the public.
    ''' An exception is raised if the Custom Command was already terminated.
    ''' </remarks>
    Public Sub TerminateWithErrorCode(ByVal exitCode As CustomCommandOS9ExitCode)
        ' The high byte is the module id and the low byte is the code. E.g. 51205 = 200*256+5
        ' gives module 200 and code 5. The enum overload skips the 200–253 module check.
        MyTerminateWithErrorCode(CByte(exitCode \ 256), CByte(exitCode Mod 256))
    End Sub

    ''' <summary>
    ''' Terminates the custom command with an error and sets the exit code.
    ''' </summary>
    ''' <param name="exitCode">16 bit integer.</param>
    ''' <remarks>
    ''' The exit code must within 200*256 -> 253*256+255. These ranges are reserved
    ''' for Custom Commands.
    ''' An exception is raised if the Custom Command was already terminated.
    ''' </remarks>
    Public Sub TerminateWithErrorCode(ByVal exitCode As Integer)
        ' The module id is not range-checked here. CByte throws OverflowException for negative
        ' values or values of 65536 and above.
        MyTerminateWithErrorCode(CByte(exitCode \ 256), CByte(exitCode Mod 256))
    End Sub

    ''' <summary>
    ''' Terminates the custom command with an error and sets the module id and exit code.
    ''' </summary>
    ''' <param name="moduleId">8 bit integer.</param>
    ''' <param name="exitCode">8 bit integer.</param>
    ''' <remarks>
    ''' The module id must be within the range 200 -> 253. These ranges are reserved
    ''' for Custom Commands.
    ''' An exception is thrown if the exit code is outside that range.
    ''' An exception is raised if the Custom Command was already terminated.
    ''' </remarks>
    Public Sub TerminateWithErrorCode(ByVal moduleId As Byte, ByVal exitCode As Byte)
        ' Inclusive range: 200 and 253 are both accepted.
        If moduleId < 200 OrElse moduleId > 253 Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidCustomCommandExitCodeModuleId)
        End If
        MyTerminateWithErrorCode(moduleId, exitCode)
    End Sub

    Private Sub MyTerminateWithErrorCode(ByVal moduleId As Byte, ByVal exitCode As Byte)
        ' After an abort, a late error termination is ignored. After any other termination it
        ' throws.
        If _terminated Then
            If Not _aborted Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.CustomCommandIsTerminated)
            End If
            Exit Sub
        End If
        _terminated = True
        _handled = True
        _exitAction = InternalCustomCommandExitAction.ErrorExit
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("TerminateWithErrorCode id: {0} moduleId: {1} exitCode: {2}", _id, moduleId, exitCode))
        End If
        ' moduleId*256 widens to Integer, so this rebuilds the 16-bit code without Byte
        ' overflow.
        InstrumentManager.Instance.MethodControlItem.methodClient.CustCmdKill(_id, moduleId * 256 + exitCode, 4)
    End Sub

    Friend Sub OnCustomCommandStart(ByVal procedure As StartCustomCommand)
        _inOnCustomCommandStart = True
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("->OnCustomCommandStart _id={0}", _id))
        End If
        Try
            procedure.Invoke(Me)
        Catch ex As Exception
            ' MyTerminateWithErrorCode sets _handled. The Finally block therefore does not
            ' send a second InvalidCommand kill for the same failure.
            If Not _terminated Then TerminateWithErrorCode(CustomCommandOS9ExitCode.Exception)
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        Finally
            ' Cleared first, so KeepRunning can no longer be set once the start procedure has
            ' returned.
            _inOnCustomCommandStart = False
            If _log.IsDebugEnabled Then _log.Debug(String.Format("<-OnCustomCommandStart _id={0}, _terminated={1}, _handled={2}", _id, _terminated.ToString, _handled.ToString))
            If Not _handled Then
                TerminateWithErrorCode(CustomCommandOS9ExitCode.InvalidCommand)
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentManagerException(InstrumentManagerExceptionType.InvalidOrUnhandledCustomCommand, New String() {Me._command, _commandLine}))
            ElseIf _exitAction <> InternalCustomCommandExitAction.KeepRunning AndAlso Not _terminated Then
                Terminate(CustomCommandExitAction.ExitCommand)
            End If
        End Try
    End Sub

    Friend Sub OnCustomCommandExit(ByVal premature As Boolean, ByVal exitCode As Integer)
        ' Set before any event is raised, so handlers see IsRunning False and the correct
        ' Aborted value. Later Terminate calls throw.
        _terminated = True
        _aborted = premature
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("->OnCustomCommandExit _id={0}, premature={1}, exitCode={2}", _id, premature, exitCode))
        End If
        ' OnAborted is raised before OnClosed, and only for a premature exit. A throwing
        ' handler is reported and does not stop OnClosed.
        If premature Then
            Try
                RaiseEvent OnAborted(Me, New CustomCommandEventArgs(Me))
            Catch ex As Exception
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
            End Try
        End If
        Try
            RaiseEvent OnClosed(Me, New CustomCommandEventArgs(Me))
        Catch ex As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("<-OnCustomCommandExit _id={0}", _id))
        End If
    End Sub
End Class
