' Defines the report script commands that control which result item receives values and how
' variables become results. Each constructor parses the command's definition line once, either
' recording a problem in _errorDescription for the base class or throwing an RTFReportException at
' once. Each OnRun then acts on the shared BatchEvaluator. SetResultPathCommand selects the
' current result item. SetResultCommand, and VariableAssignmentCommand when
' UseAllVariablesAsResults is on, write into that item, so a path command must run before the
' values it should hold. SubProtocolCommand registers a named block in the root block.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Solrato.Math.ExpressionEvaluator

Friend Class SetResultPathCommand
    Inherits CommandBase

    Dim _resultPath As String
    Private _setRootCommand As Boolean = False
    Private _mayBeExpression As Boolean = True

    ''' <summary>
    ''' With setRootCommand True, the argument renames the whole results tree. Otherwise it selects
    ''' the current result item.
    ''' </summary>
    Public Sub New(ByVal setRootCommand As Boolean, ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
        MyBase.New(commandDefinitionLine, lineNumber)
        commandDefinitionLine = commandDefinitionLine.Trim

        Me._setRootCommand = setRootCommand

        ' Everything after the first space is the argument. With no space, the argument is
        ' empty, so the missing-argument check below reports it.
        Dim separatorIndex As Integer = commandDefinitionLine.IndexOf(" "C)
        Me._resultPath = If(separatorIndex < 0, "", commandDefinitionLine.Substring(separatorIndex + 1).Trim)

        ' A path wrapped in double quotes is taken literally and never evaluated.
        If _resultPath.StartsWith("""") AndAlso _resultPath.EndsWith("""") Then
            ' expand content of a quoted string as a constant (may not be expression)
            _resultPath = _resultPath.Substring(1, _resultPath.Length - 2)
            _mayBeExpression = False
        Else
            ' Not a constant expression, we need to expand it
            _mayBeExpression = True
        End If
        ' Forward slashes are turned into backslashes first, so the slash checks below treat both
        ' kinds alike.
        _resultPath = _resultPath.Replace("/"c, "\"c)

        'Check result path does not contain invalid characters (<, >, ', &, ")
        If _resultPath.IndexOfAny("""><'&".ToCharArray) >= 0 Then
            ' Each later check overwrites _errorDescription, so when several problems occur, the
            ' last failing check decides the message. For example, "a//b" becomes "a\\b" and
            ' reports double slashes.
            Me._errorDescription = "Result path argument contains one of the following invalid xml characters: <>'&" & """"
        End If

        'Check result path is not missing
        If _resultPath.Length = 0 Then
            Me._errorDescription = "Missing result path argument"
        End If

        If _resultPath.IndexOf("\") >= 0 Then
            If setRootCommand Then
                Me._errorDescription = "The root result path may not contain slashes '\'"
            Else
                ' A multi-level path is always used as literal text, even without quotes.
                _mayBeExpression = False
            End If
        End If

        If _resultPath.IndexOf("\\") >= 0 Then
            Me._errorDescription = "Result path argument contains double slashes '\\'"
        End If

    End Sub

    Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
        If Me._setRootCommand Then
            batchEvaluator.Results.Rename(Me._resultPath)
            batchEvaluator.Log("Result Root Name: " & Me._resultPath)
        Else

            Dim currentResultPath As String

            ' The path is evaluated as an expression, and the result is used only if it is a
            ' string. A non-string result or a failed evaluation falls back to the literal text,
            ' so an unknown plain name still works as a path.
            If Me._mayBeExpression Then

                Try
                    Dim resultToken As Token = batchEvaluator.Evaluate(Me._resultPath)
                    If resultToken.IsString Then
                        currentResultPath = resultToken.GetString(Nothing)
                    Else
                        currentResultPath = Me._resultPath
                    End If

                Catch ex As Exception
                    currentResultPath = Me._resultPath

                End Try
            Else
                currentResultPath = Me._resultPath
            End If

            Dim resultItem As ResultItem = batchEvaluator.SetCurrentResultItem(currentResultPath)
            batchEvaluator.Log("Current Result Path: " & resultItem.Path)
        End If
    End Sub
End Class


Friend Class SetResultCommand
    Inherits CommandBase

    Dim _argumentString As String

    ''' <summary>
    ''' The argument is everything after the first space. OnRun parses it further, because it may
    ''' hold either a single name or a path followed by a value expression.
    ''' </summary>
    Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
        MyBase.New(commandDefinitionLine, lineNumber)
        commandDefinitionLine = commandDefinitionLine.Trim

        Dim separatorIndex As Integer = commandDefinitionLine.IndexOf(" "C)
        If separatorIndex > 0 Then
            _argumentString = commandDefinitionLine.Substring(separatorIndex + 1).Trim

        Else
            Me._errorDescription = "Missing argument"

        End If

    End Sub

    Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
        'use regexp to parse both one and two parameter variants
        Dim matches As System.Text.RegularExpressions.Match
        ' The conditional group first tests for a leading quote. If present, it captures the text
        ' up to the next quote as quotedpath; otherwise it captures the first run of
        ' non-whitespace as path. Anything after the following whitespace becomes optional. For
        ' example, "\"a b\" 1+2" gives quotedpath "a b" and optional "1+2".
        Dim regexp As New System.Text.RegularExpressions.Regex("(?("")""(?<quotedpath>[^\""]+)""|(?<path>\S+))\s*(?<optional>.*)", System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        matches = regexp.Match(Me._argumentString)

        If Not matches.Success Then
            Throw New SyntaxException("Failed to parse: " & _argumentString)
        End If

        Dim resultIsPlainName As Boolean = matches.Groups("path").Success
        Dim result As String
        If resultIsPlainName Then
            result = matches.Groups("path").Value

            ' Only an unquoted name that neither starts with "." nor contains a backslash counts
            ' as plain. Paths like ".x" or "a\b" are used as literal result paths.
            If result.StartsWith(".") OrElse result.IndexOf("\") >= 0 Then
                resultIsPlainName = False
            End If
        Else
            result = matches.Groups("quotedpath").Value
        End If

        Dim value As String = matches.Groups("optional").Value
        Dim expressionValue As Token
        ' In the two-parameter form, the value comes from the expression. A plain name is also
        ' evaluated as a string expression to work out the result name, so a variable holding a
        ' name can choose the target.
        If value.Length > 0 Then
            expressionValue = batchEvaluator.Evaluate(value)
            If resultIsPlainName Then
                Try
                    result = batchEvaluator.EvaluateString(result)
                Catch ex As Exception
                    Throw New SyntaxException("Failed to evaluate result path expression (first parameter)")
                End Try
            End If
        Else
            ' In the one-parameter form, the name is both the result name and the expression. For
            ' example, a single argument Total stores the value of Total under "Total". That is
            ' why paths are rejected in this form.
            If Not resultIsPlainName Then
                Throw New SyntaxException("Invalid use of the one parameter form of SetResultCommand, use two parameters instead to be able to use paths")
            End If

            Try
                expressionValue = batchEvaluator.Evaluate(result)
            Catch ex As Exception
                Throw New SyntaxException("Failed to evaluate specified variable")
            End Try
        End If

        batchEvaluator.SetCurrentResultItemValue(result, expressionValue, True)
        batchEvaluator.Log("Result: " & result & " = " & expressionValue.GetString(batchEvaluator.NumberFormat))
    End Sub
End Class


Friend Class SetSkipResultIdCommand
    Inherits CommandBase

    Dim _argumentString As String

    Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
        MyBase.New(commandDefinitionLine, lineNumber)

        Dim separatorIndex As Integer = commandDefinitionLine.IndexOf(" "C)
        If separatorIndex > 0 Then
            _argumentString = commandDefinitionLine.Substring(separatorIndex + 1).Trim

        Else
            Me._errorDescription = "Missing argument"

        End If

    End Sub

    Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
        ' Parse arguments and add them to the SkipResultIdList
        Dim skipList() As String = _argumentString.Split(New [Char]() {" "C})
        Dim current As String

        For Each current In skipList
            If current.Length > 0 Then
                batchEvaluator.AddSkipResultId(current)

                ' A leading "*" is checked before a trailing one, so a lone "*" is logged as a
                ' suffix pattern with empty text.
                If current.StartsWith("*") Then
                    batchEvaluator.Log("Skip variable names ending with: " & current.Substring(1))
                ElseIf current.EndsWith("*") Then
                    batchEvaluator.Log("Skip variable names starting with: " & current.Substring(0, current.Length - 1))
                Else
                    batchEvaluator.Log("Skip variable names containing the following text anywhere in the name: " & current)
                End If
            End If
        Next
    End Sub
End Class


Friend Class SubProtocolCommand
    Inherits CommandBlock

    ''' <summary>
    ''' lineNumber is passed ByRef, so parsing the block's body moves the caller's line count past
    ''' it.
    ''' </summary>
    Public Sub New(ByVal stream As TextReader, ByVal commandDefinitionLine As String, ByRef lineNumber As Integer, ByVal parentBlock As CommandBlock, ByVal protocolName As String)
        MyBase.New(commandDefinitionLine, lineNumber, parentBlock)
        ' A protocol may be defined only directly in the root block. Definitions inside loops or
        ' conditionals, and repeated names, are reported, and the constructor returns before
        ' registering anything or parsing the body.
        If DirectCast(parentBlock.GetRootCommandBlock, CommandBase) IsNot parentBlock Then
            Me._errorDescription = "New Protocols cannot be defined inside loops or conditional statements"
            Return
        ElseIf parentBlock.Protocols.ContainsKey(protocolName) Then
            Me._errorDescription = "A protocol with this name has alreay been defined"
            Return
        End If

        ' The block registers itself under its name and in the command sequence before its body is
        ' parsed, up to the next section.
        parentBlock.Protocols.Add(protocolName, Me)

        parentBlock.CommandSequence.Add(Me)
        Me.ParseCommandBlock(stream, lineNumber, BlockTerminationType.NewSection)
    End Sub

End Class


Friend Class UseAllResultsCommand
    Inherits CommandBase

    Dim _expression As String

    Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
        MyBase.New(commandDefinitionLine, lineNumber)

        Dim separatorIndex As Integer = commandDefinitionLine.IndexOf(" "C)

        If separatorIndex = -1 Then
            ' Unlike the result commands, a missing argument here throws during parsing instead of
            ' being reported through _errorDescription.
            Throw New RTFReportException(RTFReportExceptionType.MissingUseAllResultsParameter, commandDefinitionLine, "line=" & lineNumber)
        Else
            Me._expression = commandDefinitionLine.Substring(separatorIndex + 1).Trim
        End If

    End Sub

    Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
        ' Any evaluation failure is logged instead of thrown, and UseAllVariablesAsResults keeps
        ' its previous value.
        Try
            Dim result As Boolean = batchEvaluator.EvaluateBoolean(Me._expression)

            batchEvaluator.UseAllVariablesAsResults = result
            If result Then
                batchEvaluator.Log("Use all variables as results")
            Else
                batchEvaluator.Log("Do not use any variables as results")
            End If

        Catch ex As Exception
            LogException(batchEvaluator, ex)
        End Try
    End Sub
End Class

Friend Class VariableAssignmentCommand
    Inherits CommandBase

    Dim _name As String
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Dim _expression As String

    Dim _value As Token
    Public ReadOnly Property Value() As Token
        Get
            Return Me._value
        End Get
    End Property

    Public Sub New(ByVal commandDefinitionLine As String, ByVal lineNumber As Integer)
        MyBase.New(commandDefinitionLine, lineNumber)

        ' Only the first "=" splits the line, so "a = b = c" gives the name "a" and the expression
        ' "b = c".
        Dim separatorIndex As Integer = commandDefinitionLine.IndexOf("="c)

        If separatorIndex = -1 Then
            Throw New RTFReportException(RTFReportExceptionType.MissingEqualCharacterInVariableAssignment, commandDefinitionLine, "line=" & lineNumber)
        ElseIf separatorIndex = 0 Then
            Throw New RTFReportException(RTFReportExceptionType.MissingVariableNameInAssignment, commandDefinitionLine, "line=" & lineNumber)
        Else
            Me._name = commandDefinitionLine.Substring(0, separatorIndex).Trim
            Me._expression = commandDefinitionLine.Substring(separatorIndex + 1).Trim
        End If
    End Sub

    Public Overrides Sub OnRun(ByVal batchEvaluator As BatchEvaluator)
        ' This check runs at run time, because a name only conflicts with an array variable once
        ' that array exists.
        If batchEvaluator.IsArrayVariable(Me._name) Then
            Throw New RTFReportException(RTFReportExceptionType.CannotCreateAVariableWithSameNameAsAnArrayVariable)
        End If

        Dim newValue As Token
        ' A failed evaluation stores "#NA" and logs the error, so the script keeps running and
        ' later code can test the value with IsNA.
        Try
            newValue = batchEvaluator.Evaluate(Me._expression)
        Catch ex As Exception
            newValue = Token.CreateNA("#NA")
            LogException(batchEvaluator, ex)
        End Try
        ' The value is written to both the variable table and the formatted values. Value keeps
        ' the last assigned Token so it can be read after the command runs.
        batchEvaluator.Variables.SetVariableValue(Me._name, newValue)
        batchEvaluator.FormattedVariableValues.AddOrReplace(Me._name, newValue)
        Me._value = newValue

        batchEvaluator.Log(Me._name & "=" & newValue.GetString(batchEvaluator.NumberFormat))

        ' When UseAllVariablesAsResults is on, each assignment is also copied into the current
        ' result item under the variable's name.
        If batchEvaluator.UseAllVariablesAsResults Then
            batchEvaluator.SetCurrentResultItemValue(Me._name, newValue, False)
        End If
    End Sub
End Class
