Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

Public Class CtrlBreakTrap
    Implements IMessageFilter

    ' Keyboard hook constants -- do not change
    Const HC_ACTION As Integer = 0
    Const WH_KEYBOARD As Integer = 2

    ' Virtual key constants
    Const VK_CONTROL As Integer = 17
    Const VK_CANCEL As Integer = 3
    Const VK_A As Integer = 65

    Private Delegate Function KeyboardHookDelegate(ByVal Code As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ' For the Ctrl+Break keyboard hook
    <MarshalAs(UnmanagedType.FunctionPtr)> Private _keyboardHookCallback As KeyboardHookDelegate
    Private _keyboardHookHandle As Integer
    Private _debugMode As Boolean

    Public Event CtrlBreakPressed(ByVal sender As Object, ByVal e As EventArgs)

    ' Windows API calls
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As KeyboardHookDelegate, ByVal hmod As Integer, ByVal dwThreadId As Integer) As Integer
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hHook As Integer, ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function GetCurrentThreadId Lib "kernel32" () As Integer

    ''' <summary>
    ''' One instance per process, so only one hook is installed.
    ''' </summary>
    Private Shared _instance_st As CtrlBreakTrap = New CtrlBreakTrap()

    Public Shared ReadOnly Property Instance() As CtrlBreakTrap
        Get
            Return _instance_st
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Sub InstallTrap()
        ' Nothing compares as 0 here; a second install does nothing.
        If _keyboardHookHandle <> Nothing Then
            Return
        End If

        ' Read once at install, so a debugger attached later has no effect until the trap is
        ' installed again.
        _debugMode = Debugger.IsAttached

        ' Start hooking the ctrl+break key so we can trap it
        _keyboardHookCallback = AddressOf KeyboardHookCallback
        ' Thread hook on the calling thread only; it sees keys for that thread's message queue.
        Try
            _keyboardHookHandle = SetWindowsHookEx(WH_KEYBOARD, _keyboardHookCallback, Nothing, GetCurrentThreadId())
        Catch ex As DllNotFoundException
            ' Without Windows hooks (Mono) the same keys are taken from the application's
            ' message queue; -1 marks the trap as installed that way.
            Application.AddMessageFilter(Me)
            _keyboardHookHandle = -1
            Return
        End Try
        If (_keyboardHookHandle = 0) Then
            Throw New Exception("Failed to install Ctrl+Break keyboard hook")
        End If
    End Sub

    Public Sub RemoveTrap()
        ' Stop hooking the ctrl+break key set in InstallTrap
        If _keyboardHookHandle = -1 Then
            Application.RemoveMessageFilter(Me)
            _keyboardHookHandle = Nothing
        ElseIf _keyboardHookHandle <> Nothing Then
            UnhookWindowsHookEx(_keyboardHookHandle)
            _keyboardHookHandle = Nothing
            _keyboardHookCallback = Nothing
        End If
    End Sub

    Public Function IsTrapInstalled() As Boolean
        Return (_keyboardHookHandle <> Nothing)
    End Function

    Private Function KeyboardHookCallback(ByVal Code As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' The hook contract requires negative codes to be passed on untouched.
        If Code < 0 Then
            Return CallNextHookEx(_keyboardHookHandle, Code, wParam, lParam)
        End If

        If Code <> HC_ACTION Then
            Return CallNextHookEx(_keyboardHookHandle, Code, wParam, lParam)
        End If

        ' If key is being released (WM_KEYUP)
        If (lParam And &H80000000) = &H80000000 Then
            Return CallNextHookEx(_keyboardHookHandle, Code, wParam, lParam)
        End If

        If _debugMode Then
            ' Debug users must use Ctrl-A
            If wParam = VK_A AndAlso _
               (GetAsyncKeyState(VK_CONTROL) And &H8000) <> 0 Then
                RaiseEvent CtrlBreakPressed(Me, New EventArgs())
                ' Returning nonzero swallows the key so the window never receives it.
                Return 1
            End If
        Else
            ' Non-Debug users can use Ctrl-Break
            If (wParam = VK_CANCEL) Then
                RaiseEvent CtrlBreakPressed(Me, New EventArgs())
                Return 1
            End If
        End If

        Return CallNextHookEx(_keyboardHookHandle, Code, wParam, lParam)
    End Function

    ''' <summary>
    ''' The message queue counterpart of KeyboardHookCallback: a key press of Ctrl+A under a
    ''' debugger, otherwise of Ctrl+Break, raises CtrlBreakPressed and is swallowed.
    ''' </summary>
    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Const WM_KEYDOWN As Integer = &H100
        Dim key As Integer = m.WParam.ToInt32()
        If m.Msg = WM_KEYDOWN AndAlso If(_debugMode, key = VK_A AndAlso Form.ModifierKeys = Keys.Control, key = VK_CANCEL) Then
            RaiseEvent CtrlBreakPressed(Me, New EventArgs())
            Return True
        End If
        Return False
    End Function

End Class
