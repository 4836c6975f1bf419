' Parses and runs one array-element assignment line such as "A(i+1) = expr" in the report command
' script. The constructor splits the line into the array name, the full indexed target text and
' the value expression, and records syntax problems in the inherited error description instead of
' throwing. At run time the target is evaluated with the array flagged as an assignment target, so
' the array's LastUsedIndexString supplies the element key. The value is then stored under that
' key, published as a formatted "name(index)" value, optionally added to the results, and logged.
Option Explicit On 
Option Strict On

Imports System.Text
Imports Solrato.Math.ExpressionEvaluator

Imports Solrato.ExceptionManagement

' *****************************************************************************************************************
' *****************************************************************************************************************
Friend Class ArrayAssignmentCommand
   Inherits CommandBase
   ''' <summary>
   ''' Array name: the text before the first "(", e.g. "A" for "A(i+1) = 5".
   ''' </summary>
   Private _name As String
   ''' <summary>
   ''' Target text up to and including the matching ")", e.g. "A(i+1)"; it is evaluated to find the
   ''' element index.
   ''' </summary>
   Private _arrayNameExpression As String
   ''' <summary>
   ''' Value expression with the "=" removed, e.g. "5".
   ''' </summary>
   Private _expression As String

   ''' <summary>
   ''' The parenthesis scan counts nesting, so "A(f(x)) = 2" ends at the second ")". Trace for
   ''' "A(i+1) = 5": the "(" is at 1, the balancing ")" is at 5, index becomes 6, the target is
   ''' "A(i+1)" and the expression is "5".
   ''' </summary>
   Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
      ' A missing "(" throws. Other syntax problems only set _errorDescription, which makes Run
      ' log the error and skip OnRun.
      MyBase.New(commandDefinitionLine, lineNumber)

      Dim index As Integer = commandDefinitionLine.IndexOf("("c)
      If (index = -1) Then
         Throw New RTFReportException(RTFReportExceptionType.MissingLeftParentesisCharacterInArrayAssignment, commandDefinitionLine, "line=" & lineNumber)
      End If
      _name = commandDefinitionLine.Substring(0, index)
      Dim openParameters As Integer = 0
      While (index < commandDefinitionLine.Length)
         Select Case commandDefinitionLine.Chars(index)
               Case "("c : openParameters += 1
               Case ")"c : openParameters -= 1 : If (openParameters <= 0) Then Exit While
         End Select
         index += 1
      End While
      If (openParameters > 0) Then
         _errorDescription = "Missing ')' character in array assignment"
         Return
      End If
      index += 1
      If (index >= commandDefinitionLine.Length) Then
         _errorDescription = "Expected '=' character in array assignment, unexpected end of line"
         Return
      End If
      _arrayNameExpression = commandDefinitionLine.Substring(0, index)
      _expression = commandDefinitionLine.Substring(index).Trim
      If (_expression.Length = 0 OrElse _expression.Chars(0) <> "="c) Then
         _errorDescription = "Expected '=' character in array assignment"
         Return
      End If
      _expression = _expression.Substring(1).Trim
   End Sub

   Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
      ' A scalar variable and an array may not share a name, so this is checked before any array
      ' is created.
      If (batchEvaluator.Variables.ContainsVariable(_name)) Then
         Throw New RTFReportException(RTFReportExceptionType.CannotCreateAnArrayVariableWithSameNameAsAVariable)
      End If
      Dim indexStringBuilder As StringBuilder
      Dim resultValue As Token
      Dim resultVariable As ArrayVariable = batchEvaluator.GetOrCreateArrayVariable(_name)
      ' The flag is cleared in Finally, so a failing target evaluation cannot leave the array in
      ' assignment mode; that exception reaches Run and is logged there.
      Try
         resultVariable.EvaluatingAssignmentTarget = True
         batchEvaluator.Evaluate(_arrayNameExpression)
      Finally
         resultVariable.EvaluatingAssignmentTarget = False
      End Try

      ' A failing value expression does not stop the script. The element receives a "#NA" token
      ' and the error is logged.
      Try
         resultValue = batchEvaluator.Evaluate(_expression)
      Catch ex As Exception
         resultValue = Token.CreateNA("#NA")
         LogException(batchEvaluator, ex)
      End Try

      ' The index recorded while evaluating the target becomes the element key.
      resultVariable(resultVariable.LastUsedIndexString) = resultValue

      indexStringBuilder = New StringBuilder(_name)
      indexStringBuilder.Append("("c)
      indexStringBuilder.Append(resultVariable.LastUsedIndexString)
      indexStringBuilder.Append(")")
      batchEvaluator.FormattedVariableValues.AddOrReplace(indexStringBuilder.ToString, resultValue)
      If (batchEvaluator.UseAllVariablesAsResults) Then
         batchEvaluator.SetCurrentResultItemValue(indexStringBuilder.ToString, resultValue, False)
      End If

      ' The same builder, already holding "name(index)", is extended into the log line
      ' "name(index)=value".
      indexStringBuilder.Append("=")
      indexStringBuilder.Append(resultValue.GetString(batchEvaluator.NumberFormat))
      batchEvaluator.Log(indexStringBuilder.ToString)
   End Sub
End Class
