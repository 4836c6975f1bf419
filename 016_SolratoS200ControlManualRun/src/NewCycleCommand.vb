' Defines the manual-run command that ends the current cycle and starts a new one with a chosen
' flow and detection mode. Its text form, such as "New Cycle 30 X", is built by UpdateCommandText
' and read back by TryParseCommandText. Start only stops the running cycle. The method lines for
' the next cycle come from MethodLinesToStartNextCycle, which fills a wizard template with the
' stored values and copies them into CurrentStatus.
Option Strict On
Option Explicit On 

Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Windows.Forms
Imports Solrato.S200.Control.InstrumentManagement

Public Class NewCycleCommand
  Inherits CommandBase

  Private Const _NEW_CYCLE_COMMAND As String = "New Cycle"

  Private Const _NEW_CYCLE_BAG As String = "NewCycle"
  Private Const _METHODLINES_KEY As String = "MethodLines"

  ''' <summary>
  ''' Set only by the private constructor, so that UpdateCommandText shows the bare command name
  ''' with no parameters.
  ''' </summary>
  Private _emptyPlacholder As Boolean = False
  Private _flow As Integer = 30
  Private _detectionMode As String = ""

#Region " Properties "
  Public ReadOnly Property Flow() As Integer
    Get
      Return _flow
    End Get
  End Property

  Public ReadOnly Property DetectionMode() As String
    Get
      Return _detectionMode
    End Get
  End Property

  Public ReadOnly Property MethodLinesToStartNextCycle() As String
    Get
      ' Reads the "MethodLines" template from the "NewCycle" bag and replaces every "$(Flow)" and
      ' "$(Detection)" token, ignoring case. With flow 30, "$(Flow)" becomes "30".
      Dim returnValue As String = Replace(Replace(myWizardService_gb.WizardDefinition.GetString(_NEW_CYCLE_BAG, _METHODLINES_KEY), "$(Flow)", _flow.ToString, 1, -1, CompareMethod.Text), "$(Detection)", _detectionMode.ToString, 1, -1, CompareMethod.Text)
      ' Reading this property also records the flow, the flowpath decoded from the detection mode,
      ' and the mode itself in CurrentStatus.
      CurrentStatus.Flow = _flow
      CurrentStatus.Flowpath = FlowpathAndDetectionUserControl.DecodeDetectionMode(_detectionMode)
      CurrentStatus.DetectionMode = _detectionMode
      Return returnValue
    End Get
  End Property
#End Region

#Region " ctors, CreatePlaceholderObject, UpdateCommandText, Start, EditCommand, EditCommand, TryParseCommandText "
  ''' <summary>
  ''' Returns an instance with the default flow of 30 and an empty detection mode, shown as plain
  ''' "New Cycle".
  ''' </summary>
  Public Shared Function CreatePlaceholderObject() As NewCycleCommand
    Return New NewCycleCommand()
  End Function

  Public Sub New(ByVal detectionMode As String, ByVal flow As Integer)
    MyBase.New(CommandTypes.NewCycle)
    _detectionMode = detectionMode
    _flow = flow
    UpdateCommandText()
  End Sub

  Private Sub New()
    MyBase.New(CommandTypes.NewCycle)
    _emptyPlacholder = True
    UpdateCommandText()
  End Sub

  Public Overrides Sub Start()
    Try
      ' On any exception the error is shown and the state becomes Bomb instead of Running.
      State = CommandStates.Running
      ManualRunControl.Instance.StopCycle()
      UsageLog.LogUsage(_NEW_CYCLE_BAG, LogClass.WIZARD, LogType.COUNT)
    Catch ex As Exception
      ControlSoftware.ShowExceptionMessage(ex)
      State = CommandStates.Bomb
    End Try
  End Sub

  Public Overrides Function EditCommand(ByVal parent As Form) As Boolean
    Try
      Freeze = True
      ' Only a True result from the dialog rebuilds the command text. Freeze is cleared in Finally
      ' on every path.
      If NewCycleDialogBox.EditCommand(parent, _detectionMode, _flow) Then
        UpdateCommandText()
        Return True
      Else
        Return False      ' User press Cancel, no change made.
      End If
    Finally
      Freeze = False
    End Try
  End Function

  Public Overrides Sub UpdateCommandText()
    If _emptyPlacholder Then
      CommandText = _NEW_CYCLE_COMMAND
    Else
      CommandText = _NEW_CYCLE_COMMAND & " " & _flow.ToString & " " & _detectionMode
    End If
  End Sub

  Public Overloads Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean
    ' The prefix check comes before Trim, so text with leading spaces is not claimed.
    If text.ToUpper.StartsWith(_NEW_CYCLE_COMMAND.ToUpper) Then
      text = text.Trim
      command = Nothing
      ' "New Cycle 30 X" splits into four items, with the flow at index 2 and the mode at index 3.
      Dim items As String() = text.Split(CType(" ", Char()))
      If items.Length <> 4 Then
        errorMessage = "Invalid number of New Cycle parameters, expects two parameters"
        ' Returns True even though command is Nothing: the text belongs to this command, and
        ' errorMessage explains why it failed.
        Return True
      End If

      Dim parsedFlow As Integer
      If Not FlowCommand.ParseAndVerifyFlow(items(2), parsedFlow, errorMessage) Then
        Return True
      End If

      Dim parsedDetectionMode As String = items(3)
      Dim helper As New FlowpathAndDetectionUserControl
      ' A mode is valid only if the control keeps it unchanged after it is assigned.
      helper.DetectionMode = parsedDetectionMode
      If helper.DetectionMode <> parsedDetectionMode Then
        errorMessage = "The New Cycle detection mode '" & parsedDetectionMode & "' is invalid"
        Return True
      End If

      command = New NewCycleCommand(parsedDetectionMode, parsedFlow)
      Return True
    Else
      Return False
    End If
  End Function
#End Region

End Class
