Imports System.Threading
Imports System.Windows.Forms
Imports Solrato.ExceptionManagement
Imports Solrato.S200.SharedModules
#Region " CommandControl "
''' <summary>
''' The CommandControl, just a spawn holder
''' </summary>
Public Class CommandControl

#Region " Private members "
    ''' <summary>
    ''' Declared WithEvents so the ExitcodeEvent handler below is attached to this link.
    ''' </summary>
    Private WithEvents _commandCommunicationLink As BCommunicationLink = New BCommunicationLink()
#End Region

#Region " Properties "
    ''' <summary> The busy status of the Communication Link </summary>
    Friend ReadOnly Property Busy() As Boolean
        Get
            Return _commandCommunicationLink.Busy
        End Get
    End Property


    ''' <summary> The captured stdout if any </summary>
    Friend ReadOnly Property CapturedStdout() As String
        Get
            Return _commandCommunicationLink.CapturedStdout
        End Get
    End Property
#End Region

#Region " Public methods "
    ''' <summary> Queues a spawn to be performed by the Communication Link </summary>
    ''' <param name="command"> Spawn command </param>
    ''' <seealso cref="BCommunicationLink.QueueSpawn"/>
    Friend Sub QueueSpawn(ByVal command As String)
        ' Capture is switched on and cleared before every spawn, so CapturedStdout only holds
        ' output produced after this call.
        _commandCommunicationLink.StdoutCapture = True
        _commandCommunicationLink.CapturedStdout = ""

        ' The port is read from the manager on each call, so a changed port applies to the
        ' next spawn.
        _commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        ' lets wait until the communication link is conected
        While Not _commandCommunicationLink.ConnectionState = BCommunicationLinkConnectionState.Connected
            ' All processing should be stopped while reconnected
            ' so just wait for reconnect
            Thread.Sleep(50)
            Application.DoEvents()
        End While
        _commandCommunicationLink.QueueSpawn = command
    End Sub


    ''' <summary> Gets the last error code from the last command </summary>
    ''' <seealso cref="BCommunicationLink.LastExitcode"/>
    Friend Function LastErrorCode() As Integer
        Return _commandCommunicationLink.LastExitcode()
    End Function
#End Region

#Region " COM Communication "
    Private Sub _commandCommunicationLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles _commandCommunicationLink.ExitcodeEvent
        ' Exit codes 0 and 2 are never logged. Other codes are logged only when the event does
        ' not report a shutdown.
        Select Case Exitcode
            Case 0
                ' Ignore non-errors
            Case 2
                ' Ignore non-errors
            Case Else
                If Not Shutdown Then
                    ' Log detected OS9 Exit code
                    UsageLog.LogOS9Exitcode(Exitcode)
                End If
        End Select
    End Sub
#End Region
End Class
#End Region
