' Defines a manual-run command that pauses the command queue until the user continues it. Start
' changes the text from "Pause" to "Paused". EditCommand then offers either Continue, if the pause
' has been reached, or removal of the pause, if it is still waiting. TryParseCommandText accepts
' either word, with no parameters.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement

Public Class PauseCommand
  Inherits CommandBase

  Private Const _PAUSE_COMMAND As String = "Pause"
  Private Const _PAUSED_COMMAND As String = "Paused"


  Public Overrides ReadOnly Property StatePicture() As CommandStates
    Get
      ' A queued pause is shown with the Freeze picture.
      If State = CommandStates.Queued Then
        Return CommandStates.Freeze
      Else
        Return State
      End If
    End Get
  End Property

  ''' <summary>
  ''' Always reads True. Any assignment passes True to the base, so the Freeze = False in
  ''' EditCommand's Finally leaves it frozen.
  ''' </summary>
  Public Overrides Property Freeze() As Boolean
    Get
      Return True
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Freeze = True
    End Set
  End Property

#Region " ctors, UpdateCommandText, Start, EditCommand, EditCommand, TryParseCommandText "
  Public Sub New()
    MyBase.New(CommandTypes.Pause)
    Freeze = True
    UpdateCommandText()
  End Sub

  Public Overrides Sub Start()
    State = CommandStates.Stopped
    UpdateCommandText()
  End Sub

  Public Overrides Sub UpdateCommandText()
    If State = CommandStates.Stopped Then
      CommandText = _PAUSED_COMMAND
    Else
      CommandText = _PAUSE_COMMAND
    End If
  End Sub

  Public Overrides Function EditCommand(ByVal parent As Form) As Boolean
    Try
      Freeze = True
      If State = CommandStates.Stopped Then
        ' A result of 1 resumes the queue. Any other result falls through to return False.
        If ControlSoftware.CustomMessageBox("The command queue is paused." & ControlChars.Lf & _
          "Click Continue to start the command queue again.", _
          "Cancel|&Continue", MessageBoxIcon.Question, 1, 0, 1) = 1 Then
          ManualRunControl.Instance.Continue()
          Return True
        End If
      Else
        If ControlSoftware.CustomMessageBox("This command will pause the command queue." & ControlChars.Lf & _
          "Click Remove Pause to remove the pause.", _
          "Cancel|&Remove Pause", MessageBoxIcon.Question, 1, 0, 1) = 1 Then
          ' While the pause has not been reached, confirming removes this command from the queue.
          ManualRunControl.Instance.RemoveCommand(Me)
          Return True
        End If
      End If
      Return False      ' User press Cancel, no change made.
    Finally
      Freeze = False
    End Try
  End Function

  Public Overloads Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean
    text = text.ToUpper
    ' "PAUSED" also starts with "PAUSE", so it is excluded here and handled by the next branch.
    If text.StartsWith(_PAUSE_COMMAND.ToUpper) AndAlso Not text.StartsWith(_PAUSED_COMMAND.ToUpper) Then
      text = text.Trim
      ' After Trim, any text longer than the keyword must be parameters. For example, "PAUSE 5"
      ' has 7 characters against 5.
      If (text.Length > _PAUSE_COMMAND.Length) Then
        errorMessage = "The Pause command does not take any parameters"
        command = Nothing
      Else
        command = New PauseCommand
      End If
      Return True
    ElseIf text.StartsWith(_PAUSED_COMMAND.ToUpper) Then
      text = text.Trim
      If (text.Length > _PAUSED_COMMAND.Length) Then
        errorMessage = "The Paused command does not take any parameters"
        command = Nothing
      Else
        ' "Paused" parses to a new, not yet stopped command, whose text is "Pause".
        command = New PauseCommand
      End If
      Return True
    Else
      Return False
    End If
  End Function
#End Region

End Class
