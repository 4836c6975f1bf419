' Sends a stop-inject command to the instrument through a communication link. It learns from the
' link's output lines whether stopping is currently allowed. The stdout handler sets or clears the
' enabled flag when it sees the enable or disable token, and raises StopEnableChanged only when
' the value actually changes. StopInject queues the command only while the flag is set and beeps
' otherwise. The exit-code handler clears the flag on shutdown, and Dispose detaches the port and
' closes the link.
Imports System.ComponentModel
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

#Region "Class InjectStopper"

''' <summary>
''' Issuing a stop inject command on the Inject instrument component.
''' </summary>
''' <remarks>
''' Initialize the object, Dispose() it when not needed.
''' </remarks>
Public Class InjectStopper : Implements IDisposable

#Region "Private variables/constants"

    Private Const _STOP_ENABLE As String = "injStopEnable"
    Private Const _STOP_DISABLE As String = "injStopDisable"
    Private Const _STOP_INJECT_COMMAND As String = "InjStop"

    Private WithEvents _comLink As BCommunicationLink = New BCommunicationLink

    ' It's true if stop inject is enabled
    Private _stopEnabled As Boolean = False

#End Region

#Region "Public properties, constructor, public methods"

    Public Event StopEnableChanged(ByVal enabled As Boolean)

    ''' <summary>
    ''' Prefixes the link's client ID with "-r"; for example, client ID "7" gives "-r7".
    ''' </summary>
    Public ReadOnly Property EnableStopInjectOption() As String
        Get
            Return "-r" + _comLink.ClientID
        End Get
    End Property

    Public ReadOnly Property StopEnabled() As Boolean
        Get
            Return _stopEnabled
        End Get
    End Property

    Public Sub New()
        ' The port is taken from the shared instrument manager once, at construction.
        _comLink.ComPort = InstrumentManager.Instance.comPort
    End Sub

    Public Sub StopInject()
        If _stopEnabled Then
            _comLink.QueueSpawn = _STOP_INJECT_COMMAND
        Else
            Beep()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Because the link is set to Nothing after closing, a second Dispose call does nothing.
        If Not _comLink Is Nothing Then
            _comLink.ComPort = Nothing
            _comLink.Close()
            _comLink = Nothing
        End If
    End Sub

#End Region

#Region "Private methods"

    Private Sub _comLink_StdoutEvent(ByVal line As String) Handles _comLink.StdoutEvent
        Try
            line = line.Trim
            ' Matching ignores case and surrounding whitespace; any other output line leaves the
            ' state unchanged.
            If String.Compare(line, _STOP_ENABLE, True) = 0 Then
                If Not _stopEnabled Then
                    _stopEnabled = True
                    RaiseEvent StopEnableChanged(True)
                End If
            ElseIf String.Compare(line, _STOP_DISABLE, True) = 0 Then
                If _stopEnabled Then
                    _stopEnabled = False
                    RaiseEvent StopEnableChanged(False)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _comLink_ExitcodeEvent(ByVal exitcode As Integer, ByVal shutdown As Boolean) Handles _comLink.ExitcodeEvent
        Try
            If shutdown Then
                ' The flag is cleared on shutdown without raising StopEnableChanged.
                _stopEnabled = False
            ElseIf exitcode Mod 256 <> 2 Then
                If exitcode <> 0 Then
                    Throw New InstrumentException(exitcode)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region

End Class

#End Region
