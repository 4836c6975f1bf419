' Defines the manual run queue command that sets the pump flow rate. The command reaches the queue
' in one of two ways: it is built from a number checked by ParseAndVerifyFlow, or it comes from a
' typed line that a placeholder instance parses in TryParseCommandText. Start sends the Flow bag's
' method lines, with the flow filled in, as a sub-sequence. ManualRunControl then marks the
' command Ready or Bomb when the sub-sequence reports back. While the edit dialog is open, Freeze
' keeps the queue from starting the command.
Imports System.Globalization
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' Queue command that changes the flow rate; it runs the MethodLines of the Flow bag of the
''' wizard definition with "$(Flow)" replaced. Its text form is "Flow &lt;µl/min&gt;".
''' </summary>
Public Class FlowCommand
    Inherits CommandBase

    Private Const _FLOW_COMMAND As String = "Flow"
    Private Const _FLOW_BAG As String = "Flow"
    Private Const _METHODLINES_KEY As String = "MethodLines"
    Private Const _FLOW_MIN As Integer = 1
    Private Const _FLOW_MAX As Integer = 100

    ''' <summary>
    ''' True only for the placeholder, whose flow stays 0 and whose text is just "Flow".
    ''' </summary>
    Private _emptyPlacholder As Boolean = False
    Private _flow As Integer

    Public ReadOnly Property Flow() As Integer
        Get
            Return _flow
        End Get
    End Property

    Public Overrides ReadOnly Property InstrumentCommandSequence() As String
        Get
            ' CompareMethod.Text makes the match case-insensitive, so "$(flow)" is replaced as
            ' well; with _flow 30, a line "... $(Flow) ..." becomes "... 30 ...".
            Return Replace(myWizardService_gb.WizardDefinition.GetString(_FLOW_BAG, _METHODLINES_KEY), "$(Flow)", _flow.ToString(), , , CompareMethod.Text)
        End Get
    End Property

    Public Shared Function CreatePlaceholderObject() As FlowCommand
        Return New FlowCommand()
    End Function

    ''' <summary>
    ''' Accepts whole numbers from 1 to 100 µl/min; on failure returnedFlow is left unchanged.
    ''' </summary>
    Public Shared Function ParseAndVerifyFlow(ByVal flowString As String, ByRef returnedFlow As Integer, ByRef returnedErrorMessage As String) As Boolean
        Dim flow As Double
        ' NumberStyles.Integer takes surrounding blanks and a sign but no decimal point, so "12.5"
        ' fails and "-5" parses but fails the range check. Parsing into a Double lets a long digit
        ' string fail the range check instead of overflowing. "50" gives 50, and "101" gives the
        ' error.
        If Not Double.TryParse(flowString, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, flow) OrElse _
                flow < _FLOW_MIN OrElse flow > _FLOW_MAX Then
            returnedErrorMessage = "Invalid flow rate. Valid range: " & _FLOW_MIN & " - " & _FLOW_MAX & " (µl/min)"
            Return False
        End If
        returnedErrorMessage = ""
        ' The conversion is exact here, since the value has passed the whole-number parse and the
        ' 1 to 100 check.
        returnedFlow = CInt(flow)
        Return True
    End Function

    Public Sub New(ByVal flow As Integer)
        MyBase.New(CommandTypes.Flow)
        _flow = flow
        UpdateCommandText()
    End Sub

    Private Sub New()
        MyBase.New(CommandTypes.Flow)
        ' The placeholder is used only to parse typed text (see AddCommandText) and is never
        ' queued with flow 0.
        _emptyPlacholder = True
        UpdateCommandText()
    End Sub

    Public Overrides Sub Start()
        Try
            ' Setting Running first lets the queue redraw the state picture; the queue has already
            ' made this command its running command before calling Start.
            State = CommandStates.Running
            Dim sequence As String = InstrumentCommandSequence
            ' Only the start of the sub-sequence is checked here; the queue sets Ready or Bomb
            ' when the SubSequenceReady event arrives.
            If Not InstrumentManager.Instance.RunSubSequence(_FLOW_BAG, sequence, SubSequenceType.APROG) Then
                Throw New ManualRunException(ManualRunExceptionType.FailedToStartSubSequence, sequence)
            End If
            ' The current flow is recorded as soon as the sub-sequence has started, not when it
            ' ends.
            CurrentStatus.Flow = _flow
            UsageLog.LogUsage(_FLOW_COMMAND, LogClass.WIZARD, LogType.COUNT)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            ' Bomb makes the queue halt until Continue.
            State = CommandStates.Bomb
        End Try
    End Sub

    Public Overrides Function EditCommand(ByVal parent As Form) As Boolean
        Try
            ' While frozen, StartNextCommand stops at this command instead of starting it. Finally
            ' unfreezes it even when the dialog throws.
            Freeze = True
            If FlowDialogBox.EditCommand(parent, _flow) Then
                UpdateCommandText()
                Return True
            End If
            Return False
        Finally
            Freeze = False
        End Try
    End Function

    Public Overrides Sub UpdateCommandText()
        If _emptyPlacholder Then
            CommandText = _FLOW_COMMAND
        Else
            CommandText = _FLOW_COMMAND & " " & _flow.ToString()
        End If
    End Sub

    ''' <summary>
    ''' True for any text starting with "Flow " or equal to "Flow"; then command is Nothing and
    ''' errorMessage set when the text is invalid. "Flowpath" texts are left to FlowpathCommand.
    ''' </summary>
    Public Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean
        ' The text is split on single spaces, so "Flow  50" gives three items and the count error.
        ' The name compare ignores case, so "flow 50" is accepted. "Flowpath ..." does not equal
        ' "Flow" and returns False.
        Dim items As String() = text.Trim().Split(" "c)
        If String.Compare(items(0), _FLOW_COMMAND, True) <> 0 Then
            Return False
        End If
        ' From here on the text is claimed: returning True with command Nothing tells
        ' AddCommandText to stop and report errorMessage.
        command = Nothing
        If items.Length <> 2 Then
            errorMessage = "Invalid number of Flow parameters, expects a single parameter"
            Return True
        End If
        Dim flow As Integer
        If ParseAndVerifyFlow(items(1), flow, errorMessage) Then
            command = New FlowCommand(flow)
        End If
        Return True
    End Function

End Class
