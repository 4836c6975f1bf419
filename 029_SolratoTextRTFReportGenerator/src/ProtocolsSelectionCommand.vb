' Implements the [Protocols] section, which picks one named section to run from the result file's
' tags. Each line is an assignment such as "Standard = <condition>" evaluated in a separate
' BatchEvaluator, whose unknown names are answered True or False by whether the file carries that
' tag. The first assignment that yields True names the section to run; that block, looked up in
' the root's protocol table, is run and then the whole root run is stopped. For each line the tags
' consulted and the outcome are logged on the main evaluator.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Text
Imports Solrato.Math.ExpressionEvaluator

Imports Solrato.ExceptionManagement

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class ProtocolsSelectionCommand
   Inherits CommandBlock

   Public Const PROTOCOLS_SECTIONNAME As String = "Protocols"
   ''' <summary>
   ''' Created anew for each run; because the field is WithEvents, its UnknownVariable event reaches
   ''' the handler below as soon as it is assigned.
   ''' </summary>
   Private WithEvents _protocolsEvaluator As BatchEvaluator = Nothing
   ''' <summary>
   ''' Case-insensitive set of the current file's tags, rebuilt at the start of each run.
   ''' </summary>
   Private _fileTags As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
   ''' <summary>
   ''' Tags looked up while evaluating the current line, with their answers; cleared before each
   ''' line and used only for logging.
   ''' </summary>
   Private _logVariables As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

   Public Sub New(ByVal stream As TextReader, ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, _
                  ByVal parentBlock As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber, parentBlock)
      ' Only one selection section is allowed, and it must belong to the root. It registers itself
      ' and adds itself to the root's sequence, since the parse loop does not add section blocks,
      ' then reads its lines up to the next section header.
      If (parentBlock.GetRootCommandBlock() IsNot parentBlock) Then
         Me._errorDescription = "New Protocols cannot be defined inside loops or conditional statements"
         Return
      ElseIf (parentBlock.Protocols.ContainsKey(ProtocolsSelectionCommand.PROTOCOLS_SECTIONNAME)) Then
         Me._errorDescription = "Only one protocols selection command is allowed"
         Return
      End If
      parentBlock.Protocols.Add(ProtocolsSelectionCommand.PROTOCOLS_SECTIONNAME, Me)
      parentBlock.CommandSequence.Add(Me)
      ParseCommandBlock(stream, lineNumber, BlockTerminationType.NewSection)
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      ' A separate evaluator keeps the selection assignments out of the main evaluator's variables
      ' while sharing the same result file.
      batchEvaluator.SetFoundMatchingProtocol(False)
      _protocolsEvaluator = New BatchEvaluator
      _protocolsEvaluator.AttachToResultFile(batchEvaluator.ResultFile)
      _fileTags.Clear()
      ' With tags {"TagA"}, a condition reading TagA or taga sees True and one reading TagB sees
      ' False.
      For Each tag As String In batchEvaluator.ResultFile.FileTags
         _fileTags(tag) = tag
      Next

      For Each command As CommandBase In _commandSequence
         If (TypeOf command Is VariableAssignmentCommand) Then
            command.LogCommand(batchEvaluator)
            _logVariables.Clear()
            ' Run, not OnRun, so a failing expression is logged rather than thrown; the value is
            ' then read back from the command.
            command.Run(_protocolsEvaluator)
            LogBooleanExpression(batchEvaluator, CType(command, VariableAssignmentCommand))
            Dim var As VariableAssignmentCommand = CType(command, VariableAssignmentCommand)
            If (var.Value IsNot Nothing) AndAlso (var.Value.IsBoolean) AndAlso (var.Value.GetBoolean) Then
               batchEvaluator.Log("Run Protocol: " & var.Name)
               ' The first True line wins; its variable name must match a section name, compared
               ' without case. StopRun after the section returns stops the root block so no later
               ' commands run.
               If (Me.GetRootCommandBlock.Protocols.ContainsKey(var.Name)) Then
                  batchEvaluator.SetFoundMatchingProtocol(True)
                  Dim subProtocol As SubProtocolCommand = CType(Me.GetRootCommandBlock.Protocols(var.Name), SubProtocolCommand)
                  subProtocol.Run(batchEvaluator)
                  Me.StopRun()
                  Return
               Else
                  ' An unknown name is only logged, and the following lines still get their
                  ' chance.
                  batchEvaluator.Log("Error: Cannot find Protocol [" & var.Name & "]")
               End If
            End If
         Else
            command.LogCommand(batchEvaluator)
            batchEvaluator.Log("Error: Not allowed in Protocols definition")
         End If
      Next
      ' Reached when no line selected a runnable section; the root run is stopped in this case
      ' too.
      Me.StopRun()
      batchEvaluator.Log("Error: No matching protocol found")
   End Sub

   ''' <summary>
   ''' Writes the consulted tags as "TagA=True; TagB=False" in hashtable order, then whether the
   ''' line matched.
   ''' </summary>
   Private Sub LogBooleanExpression(ByVal evaluator As BatchEvaluator, ByVal command As VariableAssignmentCommand)
      Dim stringBuilder As New StringBuilder
      Dim variable As DictionaryEntry
      For Each variable In _logVariables
         If (stringBuilder.Length > 0) Then
            stringBuilder.Append("; ")
         End If
         stringBuilder.Append(CStr(variable.Key))
         stringBuilder.Append("=")
         stringBuilder.Append(CBool(variable.Value))
      Next
      evaluator.Log("Variables: " & stringBuilder.ToString)
      If (command.Value IsNot Nothing) AndAlso (command.Value.IsBoolean) Then
         If (command.Value.GetBoolean) Then
            evaluator.Log("Match!")
         Else
            evaluator.Log("No match")
         End If
      Else
         evaluator.Log("Error: Not a valid boolean expression")
      End If
   End Sub

   ''' <summary>
   ''' Every name the expression cannot resolve is treated as a question about a file tag, and the
   ''' answer is recorded for the log.
   ''' </summary>
   Private Sub _protocolsEvaluator_UnknownVariable(ByVal sender As Object, ByVal e As UnknownVariableEventArgs) Handles _protocolsEvaluator.UnknownVariable
      Dim value As Boolean = False
      value = _fileTags.ContainsKey(e.Name)
      e.ReturnValue = New Token(value)
      _logVariables(e.Name) = value
   End Sub
End Class
