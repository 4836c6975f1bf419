' Defines the parsed command tree for the report script and how it runs. CommandBlock reads lines
' from a TextReader and turns each one into a command object: keyword commands, FORMAT, variable
' or array assignments, or BadCommand for anything it cannot use. FOR, IF and ELSE lines build
' nested blocks that call ParseCommandBlock recursively on the same reader. Each nested parse
' stops at its NEXT, ELSE or ENDIF, which is also stored as the last command of that block. At run
' time every command goes through CommandBase.Run, which logs the source line and skips commands
' whose parse left an error. It also logs and absorbs exceptions, so one failing line does not end
' the run.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Text
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.ExceptionManagement

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend MustInherit Class CommandBase
   Private _commandDefinitionLine As String
   Private _lineNumber As Integer
   ''' <summary>
   ''' A non-empty value marks a command that failed to parse. Run then logs it and never calls
   ''' OnRun.
   ''' </summary>
   Protected _errorDescription As String = ""

   Public MustOverride Sub OnRun(ByVal batchEvaluator As BatchEvaluator)

   Public ReadOnly Property CommandDefinitionLine() As String
      Get
         Return _commandDefinitionLine
      End Get
   End Property
   Public ReadOnly Property LineNumber() As Integer
      Get
         Return _lineNumber
      End Get
   End Property
   Public ReadOnly Property ErrorDescription() As String
      Get
         Return _errorDescription
      End Get
   End Property

   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
      _commandDefinitionLine = commandDefinitionLine
      _lineNumber = lineNumber
   End Sub

   ''' <summary>
   ''' The source line is logged first, even for commands that have errors. Exceptions from OnRun
   ''' are logged here and swallowed, so the enclosing block goes on to its next command.
   ''' </summary>
   Public Sub Run(ByVal batchEvaluator As BatchEvaluator)
      LogCommand(batchEvaluator)
      If (_errorDescription.Length > 0) Then
         batchEvaluator.Log("Error: " & _errorDescription)
         Return
      End If
      Try
         batchEvaluator.UpdateRunProgress()
         OnRun(batchEvaluator)
      Catch ex As Exception
         LogException(batchEvaluator, ex)
         Return
      End Try
   End Sub

   ''' <summary>
   ''' OperationFailed reports the inner exception's message. InformationNotAvailable gets fixed
   ''' text, and other types get their own message plus any arguments. A second log line shows the
   ''' expression with the offending character marked.
   ''' </summary>
   Public Sub LogException(ByVal batchEvaluator As BatchEvaluator, ByVal ex As ExpressionEvaluatorException)
      Dim stringBuilder As New StringBuilder("Error:")
      If (ex.Type = ExpressionEvaluatorExceptionType.OperationFailed) Then
         stringBuilder.Append(ex.InnerException.Message)
      Else
         If (ex.Type = ExpressionEvaluatorExceptionType.InformationNotAvailable) Then
            stringBuilder.Append("Value not available")
         Else
            stringBuilder.Append(ex.Message)
         End If
         If (Not ex.Arguments Is Nothing) Then
            stringBuilder.Append(" - ")
            stringBuilder.Append(String.Join(", ", ex.Arguments))
         End If
      End If
      batchEvaluator.Log(stringBuilder.ToString)
      batchEvaluator.Log(ex.GetExpressionWithOffendingCharMarked)
   End Sub

   ''' <summary>
   ''' Routes evaluator exceptions to the detailed overload. Any other exception logs only its
   ''' message.
   ''' </summary>
   Public Sub LogException(ByVal batchEvaluator As BatchEvaluator, ByVal ex As Exception)
      If (TypeOf ex Is ExpressionEvaluatorException) Then
         LogException(batchEvaluator, CType(ex, ExpressionEvaluatorException))
      Else
         batchEvaluator.Log("Exception: " & ex.Message)
      End If
   End Sub

   Public Sub LogCommand(ByVal batchEvaluator As BatchEvaluator)
      Dim stringBuilder As New StringBuilder(_lineNumber.ToString("000"))
      stringBuilder.Append(": ")
      stringBuilder.Append(_commandDefinitionLine)
      batchEvaluator.LogInput(stringBuilder.ToString)
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class CommandBlock
   Inherits CommandBase
   ''' <summary>
   ''' Commands in source order. For nested blocks this includes the terminating NEXT, ELSE or ENDIF
   ''' command.
   ''' </summary>
   Protected _commandSequence As New ArrayList
   Protected _parentBlock As CommandBlock
   ''' <summary>
   ''' Keys are compared case-insensitively.
   ''' </summary>
   Protected _protocols As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
   ''' <summary>
   ''' Records which command ended this block's parse. It stays EndOfFile if the reader ran out
   ''' first. ForCommand, IfThenCommand and ElseIfCommand check it at run time.
   ''' </summary>
   Protected _terminationType As BlockTerminationType = BlockTerminationType.EndOfFile
   ''' <summary>
   ''' Set by StopRun. OnRun resets it at the start of each pass.
   ''' </summary>
   Protected _stop As Boolean = False

   Public ReadOnly Property ParentCommandBlock() As CommandBlock
      Get
         Return _parentBlock
      End Get
   End Property
   Public ReadOnly Property Protocols() As Hashtable
      Get
         Return _protocols
      End Get
   End Property
   Public ReadOnly Property CommandSequence() As ArrayList
      Get
         Return _commandSequence
      End Get
   End Property

   ''' <summary>
   ''' Nested-block constructor. Subclasses then parse their own body from the shared reader.
   ''' </summary>
   Public Sub New(ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, ByVal parentBlock As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber)
      _parentBlock = parentBlock
   End Sub

   ''' <summary>
   ''' Root block: parses the whole reader until end of file.
   ''' </summary>
   Public Sub New(ByVal stream As TextReader)
      MyBase.New("", 0)
      _parentBlock = Nothing
      ParseCommandBlock(stream, 0, BlockTerminationType.EndOfFile)
   End Sub

   ''' <summary>
   ''' Returns Nothing at end of input, or the command that ended the block when it matches
   ''' expectedBlockEnd. lineNumber is ByRef, so nested parses advance the caller's counter. Lines
   ''' that throw while parsing become BadCommand entries, so parsing continues and the problem is
   ''' reported when the script runs.
   ''' </summary>
   Protected Function ParseCommandBlock(ByVal stream As TextReader, ByRef lineNumber As Integer, _
                                       ByVal expectedBlockEnd As BlockTerminationType) As CommandBase
      Dim charsParameterDelimiters() As Char = {" "c, "="c, "("c}
      Dim line As String
      Dim index As Integer
      Dim protocol As CommandBlock
      While (True)
         If (stream.Peek = -1) Then
            Return Nothing
         End If
         line = stream.ReadLine
         lineNumber += 1
         ' Tabs become spaces so that the space delimiter tests below also match tab-separated
         ' words.
         line = line.Replace(vbTab, " ").Trim
         Try
            If (line.Length = 0) OrElse (line.StartsWith("!")) OrElse (line.StartsWith(";")) Then
               'Skip empty lines and comments
            ElseIf (line.StartsWith("[") AndAlso line.EndsWith("]")) Then
               ' "[Main]" gives the section name "Main". Section commands get the reader and the
               ' root block, not this block.
               Dim sectionName As String = line.Substring(1, line.Length - 2)
               Dim rootBlock As CommandBlock = GetRootCommandBlock()
               If (String.Compare(sectionName, ProtocolsSelectionCommand.PROTOCOLS_SECTIONNAME, True) = 0) Then
                  protocol = New ProtocolsSelectionCommand(stream, line, lineNumber, rootBlock)
               Else
                  protocol = New SubProtocolCommand(stream, line, lineNumber, rootBlock, sectionName)
               End If
               ' Outside a NewSection parse the loop keeps reading after the section. The section
               ' object is not added to this block's sequence here.
               If (expectedBlockEnd = BlockTerminationType.NewSection) Then
                  Return protocol
               End If
            ElseIf (line.Length > 6) AndAlso (String.Compare(line.Substring(0, 6), "FORMAT", True) = 0) AndAlso _
               (line.Substring(6).Trim.StartsWith("=")) Then
               Me._commandSequence.Add(New FormatCommand(line, lineNumber))
            Else
               ' The first space, "=" or "(" decides the kind of line. "NEXT I" or a bare "ENDIF"
               ' is a keyword command, "X=1" is a variable assignment and "A(2)=3" is an array
               ' assignment.
               index = line.IndexOfAny(charsParameterDelimiters)
               If (index = -1) OrElse (line.Chars(index) = " "c) Then
                  'Command block line
                  Dim command As CommandBase = ParseCommand(stream, line, lineNumber, expectedBlockEnd)
                  Me._commandSequence.Add(command)
                  ' A terminator is added to the sequence before returning, so each nested block
                  ' ends with its NEXT, ELSE or ENDIF. Terminators outside their expected context
                  ' arrive here as BadCommand from ParseCommand.
                  If (expectedBlockEnd = BlockTerminationType.Next) AndAlso (TypeOf command Is NextCommand) Then
                     _terminationType = BlockTerminationType.Next
                     Return command
                  ElseIf (expectedBlockEnd = BlockTerminationType.ElseOrEndIf) Then
                     If (TypeOf command Is EndIfCommand) Then
                        _terminationType = BlockTerminationType.EndIf
                        Return command
                     ElseIf (TypeOf command Is ElseIfCommand) Then
                        _terminationType = BlockTerminationType.ElseIf
                        Return command
                     End If
                  ElseIf (expectedBlockEnd = BlockTerminationType.EndIf) Then
                     If (TypeOf command Is EndIfCommand) Then
                        _terminationType = BlockTerminationType.EndIf
                        Return command
                     End If
                  End If
               Else
                  'Variable or array assignment line
                  Dim delimiter As Char = line.Chars(index)
                  If (delimiter = "="c) Then
                     Me._commandSequence.Add(New VariableAssignmentCommand(line, lineNumber))
                  ElseIf (delimiter = "("c) Then
                     Me._commandSequence.Add(New ArrayAssignmentCommand(line, lineNumber))
                  Else
                     Me._commandSequence.Add(New BadCommand(line, lineNumber, "Invalid command: Bad command delimiter '" & line.Chars(index) & "'"))
                  End If
               End If
            End If
         Catch ex As Exception
            ' ex.Message becomes the error text. The failing line is kept, so Run logs it next to
            ' its number.
            Me._commandSequence.Add(New BadCommand(line, lineNumber, ex.Message))
         End Try
      End While
   End Function

   Protected Function ParseCommand(ByVal stream As TextReader, ByVal line As String, ByRef lineNumber As Integer, _
                                    ByVal expectedBlockEnd As BlockTerminationType) As CommandBase
      ' The command word ends at the first space. Everything after it, trimmed, is the arguments.
      Dim index As Integer = line.IndexOf(" "c)
      Dim commandName As String
      Dim arguments As String
      If (index = -1) Then
         commandName = line
         arguments = ""
      Else
         commandName = line.Substring(0, index)
         arguments = line.Substring(index).Trim
      End If
      ' Catches assignments written with a space before "=", such as "X = 1", which the delimiter
      ' test in ParseCommandBlock sent here.
      If (arguments.StartsWith("=")) Then
         Return New VariableAssignmentCommand(line, lineNumber)
      End If
      ' Command keywords are case-insensitive.
      commandName = commandName.ToUpper
      Select Case commandName
         Case "FOR" : Return New ForCommand(stream, line, lineNumber, arguments, Me)
         ' NEXT is accepted only while a FOR body is being parsed. Otherwise it becomes a
         ' BadCommand and parsing continues.
         Case "NEXT" : If (expectedBlockEnd = BlockTerminationType.Next) Then Return New NextCommand(line, lineNumber, Me) _
               Else Return New BadCommand(line, lineNumber, "NEXT without FOR")
         Case "IF" : Return New IfThenCommand(stream, line, lineNumber, arguments, Me)
         ' ELSE is accepted only directly inside an IF body. It builds the ELSE block, which then
         ' reads up to ENDIF.
         Case "ELSE" : If (expectedBlockEnd = BlockTerminationType.ElseOrEndIf) Then Return New ElseIfCommand(stream, line, lineNumber, arguments, Me) _
               Else Return New BadCommand(line, lineNumber, "ELSE without IF")
         ' ENDIF closes either an IF body or an ELSE body.
         Case "ENDIF" : If (expectedBlockEnd = BlockTerminationType.ElseOrEndIf) OrElse (expectedBlockEnd = BlockTerminationType.EndIf) Then Return New EndIfCommand(line, lineNumber) _
               Else Return New BadCommand(line, lineNumber, "ENDIF without IF")
         Case "SETRESULT" : Return New SetResultCommand(line, lineNumber)
         Case "SETRESULTPATH" : Return New SetResultPathCommand(False, line, lineNumber)
         Case "SETRESULTROOT" : Return New SetResultPathCommand(True, line, lineNumber)
         Case "SETSKIPRESULTID" : Return New SetSkipResultIdCommand(line, lineNumber)
         Case "USEALLRESULTS" : Return New UseAllResultsCommand(line, lineNumber)
         Case Else : Return New BadCommand(line, lineNumber, "Unrecognized command")
      End Select
   End Function

   ''' <summary>
   ''' Walks parent links up to the block with no parent.
   ''' </summary>
   Public Function GetRootCommandBlock() As CommandBlock
      If (_parentBlock Is Nothing) Then
         Return Me
      Else
         Return _parentBlock.GetRootCommandBlock()
      End If
   End Function

   ''' <summary>
   ''' Stops this block and every enclosing block, so each one returns after its current command.
   ''' </summary>
   Public Sub StopRun()
      _stop = True
      If Not (_parentBlock Is Nothing) Then
         _parentBlock.StopRun()
      End If
   End Sub

   ''' <summary>
   ''' The block stops after the current command once StopRun was called or the evaluator reports an
   ''' abort.
   ''' </summary>
   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      _stop = False
      For Each command As CommandBase In _commandSequence
         command.Run(batchEvaluator)
         If (_stop OrElse batchEvaluator.Aborted) Then
            Return
         End If
      Next
   End Sub

End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class ForCommand
   Inherits CommandBlock
   Private _loopVariableName As String
   Private _fromExpression As String
   Private _toExpression As String
   Private _stepExpression As String

   Public ReadOnly Property LoopVariableName() As String
      Get
         Return _loopVariableName
      End Get
   End Property

   ''' <summary>
   ''' Trace for arguments "I = 1 TO 10 STEP 2": the loop variable is "I", from is "1", to is "10"
   ''' and step is "2". Without STEP the step is "1". Keywords are searched in an uppercase copy,
   ''' but the expressions are cut from the original text, so their case is kept. TO and STEP must
   ''' have spaces on both sides.
   ''' </summary>
   Public Sub New(ByVal stream As TextReader, ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, _
                ByVal arguments As String, ByVal parentBlock As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber, parentBlock)
      Dim index As Integer = arguments.IndexOf("="c)
      _loopVariableName = arguments.Substring(0, index).Trim
      arguments = arguments.Substring(index + 1).Trim
      Dim argumentsUpperCase As String = arguments.ToUpper
      index = argumentsUpperCase.IndexOf(" TO ")
      If (index = -1) Then
         _errorDescription = "FOR command without required TO"
         Return
      End If
      _fromExpression = arguments.Substring(0, index).Trim
      arguments = arguments.Substring(index + 4).Trim
      argumentsUpperCase = arguments.ToUpper
      index = argumentsUpperCase.IndexOf(" STEP ")
      If (index = -1) Then
         _stepExpression = "1"
         _toExpression = arguments
      Else
         _toExpression = arguments.Substring(0, index).Trim
         _stepExpression = arguments.Substring(index + 6).Trim
      End If
      ' Nothing means the input ended before a NEXT. A BadCommand records the missing NEXT in the
      ' body.
      If (ParseCommandBlock(stream, lineNumber, BlockTerminationType.Next) Is Nothing) Then
         _commandSequence.Add(New BadCommand("", lineNumber, "Missing NEXT " & _loopVariableName & " command"))
      End If
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      ' Bounds and step are evaluated once before the loop. CInt rounds the results to whole
      ' numbers.
      Dim fromValue As Integer = CInt(batchEvaluator.EvaluateNumber(_fromExpression))
      Dim toValue As Integer = CInt(batchEvaluator.EvaluateNumber(_toExpression))
      Dim stepValue As Integer = CInt(batchEvaluator.EvaluateNumber(_stepExpression))
      Dim currentValue As Token = Nothing
      Dim stringBuilder As New StringBuilder("FOR ")

      stringBuilder.Append(_loopVariableName)
      stringBuilder.Append("=")
      stringBuilder.Append(fromValue)
      stringBuilder.Append(" TO ")
      stringBuilder.Append(toValue)
      stringBuilder.Append(" STEP ")
      stringBuilder.Append(stepValue)
      ' The header is logged before the zero-step check, so the log shows the values that caused
      ' the error.
      batchEvaluator.Log(stringBuilder.ToString)

      If (stepValue = 0) Then
         Throw New RTFReportException(RTFReportExceptionType.ForLoopStepValueIsZero)
      End If
      batchEvaluator.SetVariableValue(_loopVariableName, CDbl(fromValue))
      ' A positive step runs while the value is at most the bound, and a negative step while it is
      ' at least the bound. With 10 TO 1 STEP 1 the body never runs, but the variable is still set
      ' to 10.
      While ((stepValue > 0) AndAlso (fromValue <= toValue)) OrElse ((stepValue < 0) AndAlso (fromValue >= toValue))
         MyBase.OnRun(batchEvaluator)
         ' StopRun also stopped the parent blocks, so leaving the loop here lets those blocks
         ' return in turn.
         If (Me._stop) Then
            Exit While
         ElseIf (batchEvaluator.Aborted) Then
            Return
         End If
         ' The body parse must have ended on NEXT. Otherwise the loop throws on its first pass.
         If (Me._terminationType <> BlockTerminationType.Next) Then
            Throw New SyntaxException("Missing NEXT command")
         Else
            ' The variable is read back after the body, so assignments to it inside the body
            ' affect the count. With STEP 2, a body that sets I=8 makes the next value 10.
            If Not (batchEvaluator.Variables.GetVariableValue(_loopVariableName, currentValue)) Then
               Throw New RTFReportException(RTFReportExceptionType.FailedToFetchLoopVariable)
            End If
            fromValue = CInt(currentValue.GetNumber(batchEvaluator.NumberFormat))
         End If
         fromValue += stepValue

         stringBuilder = New StringBuilder(_loopVariableName)
         stringBuilder.Append("=")
         stringBuilder.Append(fromValue)
         batchEvaluator.Log(stringBuilder.ToString)

         batchEvaluator.SetVariableValue(_loopVariableName, CDbl(fromValue))
      End While
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class NextCommand
   Inherits CommandBase
   Private _forCommand As ForCommand

   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer, _
                 ByVal matchingForCommand As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber)
      ' Only built while a FOR body is being parsed, with that ForCommand as the block.
      _forCommand = CType(matchingForCommand, ForCommand)
   End Sub

   ''' <summary>
   ''' Loop control lives in ForCommand.OnRun. This command only marks the end of the body.
   ''' </summary>
   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      'Do nothing
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class IfThenCommand
   Inherits CommandBlock
   Private _condition As String
   Private _conditionalResult As Boolean

   Public ReadOnly Property ConditionalResult() As Boolean
      Get
         Return _conditionalResult
      End Get
   End Property

   Public Sub New(ByVal stream As TextReader, ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, _
                 ByVal arguments As String, ByVal parentBlock As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber, parentBlock)
      Dim thenKeyword As String = ""
      ' The last five characters must be " THEN". For "X>1 THEN" (8 characters) the condition is
      ' "X>1" and the keyword is "THEN". Arguments shorter than six characters leave the condition
      ' empty.
      If (arguments.Length >= 6) Then
         _condition = arguments.Substring(0, arguments.Length - 5).Trim
         thenKeyword = arguments.Substring(arguments.Length - 5).Trim
      Else
         _condition = ""
      End If
      If (_condition.Length = 0) Then
         _errorDescription = "Missing IF-THEN condition"
         Return
      ElseIf (String.Compare(thenKeyword, "THEN", True) <> 0) Then
         _errorDescription = "IF without THEN"
         Return
      End If
      ' Parses the body until ELSE or ENDIF. Nothing means the input ended without ENDIF.
      If (ParseCommandBlock(stream, lineNumber, BlockTerminationType.ElseOrEndIf) Is Nothing) Then
         _commandSequence.Add(New BadCommand("", lineNumber, "Missing ENDIF command"))
      End If
   End Sub

   ''' <summary>
   ''' The evaluated condition must be a boolean; it is stored so the ELSE block can read it.
   ''' </summary>
   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      Dim tokenResult As Token = batchEvaluator.Evaluate(_condition)
      Dim stringBuilder As StringBuilder
      If Not (tokenResult.IsBoolean) Then
         Throw New SyntaxException("The condition must give a boolean result, either True or False")
      End If
      _conditionalResult = tokenResult.GetBoolean
      stringBuilder = New StringBuilder("IF ")
      stringBuilder.Append(_conditionalResult.ToString)
      stringBuilder.Append(" THEN")
      batchEvaluator.Log(stringBuilder.ToString)

      ' A true condition runs the whole sequence. That includes a trailing ElseIfCommand, which
      ' then skips its own body and runs only its ENDIF.
      If (_conditionalResult) Then
         MyBase.OnRun(batchEvaluator)
      ElseIf (Me._terminationType = BlockTerminationType.ElseIf) Then
         Dim elseCommand As ElseIfCommand = CType(_commandSequence.Item(_commandSequence.Count - 1), ElseIfCommand)
         elseCommand.Run(batchEvaluator)
      ElseIf (Me._terminationType <> BlockTerminationType.EndIf) Then
         Throw New SyntaxException("Missing ENDIF command")
      End If
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class ElseIfCommand
   Inherits CommandBlock
   Private _ifThenCommand As IfThenCommand

   Public Sub New(ByVal stream As TextReader, ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, _
                  ByVal arguments As String, ByVal parentBlock As CommandBlock)
      MyBase.New(commandDefinitionLine, lineNumber, parentBlock)
      ' The parent is always the IfThenCommand whose ParseCommand created this block. Its
      ' ConditionalResult drives this block at run time.
      Me._ifThenCommand = CType(parentBlock, IfThenCommand)
      ' Any text after ELSE sets an error, so Run logs it and skips the whole ELSE block.
      If (arguments.Length > 0) Then
         Me._errorDescription = "Garbage after ELSE command"
      End If
      ' Parses the ELSE body up to ENDIF; Nothing means the input ended first.
      If (ParseCommandBlock(stream, lineNumber, BlockTerminationType.EndIf) Is Nothing) Then
         _commandSequence.Add(New BadCommand("", lineNumber, "Missing ENDIF command"))
      End If
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      Dim stringBuilder As New StringBuilder("ELSE ")
      If Me._ifThenCommand.ConditionalResult Then
         stringBuilder.Append("skipped")
      Else
         stringBuilder.Append("executed")
      End If
      batchEvaluator.Log(stringBuilder.ToString)

      ' The ELSE body runs only if the IF condition was false. Otherwise only the closing ENDIF,
      ' the last command, is run so that it is logged.
      If Not Me._ifThenCommand.ConditionalResult Then
         MyBase.OnRun(batchEvaluator)
      ElseIf (Me._terminationType <> BlockTerminationType.EndIf) Then
         Throw New SyntaxException("Missing ENDIF command")
      Else
         Dim closingEndIf As EndIfCommand = CType(Me._commandSequence.Item(Me._commandSequence.Count - 1), EndIfCommand)
         closingEndIf.Run(batchEvaluator)
      End If
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class EndIfCommand
   Inherits CommandBase
   Private _forCommand As ForCommand

   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
      MyBase.New(commandDefinitionLine, lineNumber)
      ' Anything longer than the trimmed "ENDIF" counts as trailing text.
      If (commandDefinitionLine.Trim.Length > 5) Then
         _errorDescription = "Garbage after ENDIF command"
      End If
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      'Do nothing
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class FormatCommand
   Inherits CommandBase
   Private _formatString As String

   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
      MyBase.New(commandDefinitionLine, lineNumber)
      ' Delimiter: the first "=" or space after the keyword. ParseCommandBlock already checked
      ' that an "=" follows FORMAT, so it exists. Leading "=" and spaces are then stripped from
      ' the format string.
      commandDefinitionLine = commandDefinitionLine.Trim
      Dim commandName As String
      Dim delimiterIndex As Integer = commandDefinitionLine.IndexOfAny("= ".ToCharArray)
      commandName = commandDefinitionLine.Substring(0, delimiterIndex).Trim
      _formatString = commandDefinitionLine.Substring(delimiterIndex + 1).TrimStart("= ".ToCharArray).Trim
      If (String.Compare(commandName, "FORMAT", True) <> 0) Then
         _errorDescription = "Invalid FORMAT command syntax"
      End If
      ' Formatting pi at parse time turns a bad format string into this command's parse error, and
      ' Run later reports it.
      Try
         Dim formatter As New VariableFormat(_formatString)
         Dim formattedValue As String = formatter.Format(New Token(System.Math.PI), System.Globalization.NumberFormatInfo.CurrentInfo, System.Globalization.NumberFormatInfo.InvariantInfo, False)
      Catch ex As Exception
         _errorDescription = ex.Message
      End Try
   End Sub

   ''' <summary>
   ''' Installs a new formatter as the current format for formatted variable values. The log lists
   ''' the format string, the font pitch and the string-to-number conversion setting.
   ''' </summary>
   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      Dim formatter As New VariableFormat(_formatString)
      batchEvaluator.FormattedVariableValues.CurrentVariableFormat = formatter
      Dim stringBuilder As New StringBuilder("FORMAT: ")
      stringBuilder.Append(formatter.FormatString)
      stringBuilder.Append("  ")
      stringBuilder.Append("'Font Pitch'=")
      stringBuilder.Append(formatter.FontType.ToString)
      stringBuilder.Append("  ")
      If (formatter.ConvertStringsToNumbersWhenPossible) Then
         stringBuilder.Append("'Convert strings to numbers if possible'")
      Else
         stringBuilder.Append("'Leave variable types unconverted'")
      End If
      batchEvaluator.Log(stringBuilder.ToString)
   End Sub
End Class

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class BadCommand
   Inherits CommandBase

   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer, ByVal errorDescription As String)
      MyBase.New(commandDefinitionLine, lineNumber)
      ' Because the description is set here, Run logs it as an error and skips OnRun whenever it
      ' is non-empty.
      _errorDescription = errorDescription
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      batchEvaluator.Log(ErrorDescription)
   End Sub
End Class
