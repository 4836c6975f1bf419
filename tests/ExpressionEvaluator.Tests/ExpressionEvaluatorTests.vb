' Facts for the expression evaluator and its StringParser. Each fact makes its own evaluator, so
' variables, handlers and added functions do not leak between facts. EvaluateNumber,
' EvaluateBoolean and EvaluateString return typed values and throw on a wrong type. Evaluate
' returns a Token, which can carry an error or NA instead of throwing.
Imports EE = Solrato.Math.ExpressionEvaluator

Public Class ExpressionEvaluatorTests

    <Fact>
    Public Sub ArithmeticFollowsPrecedence()
        Dim evaluator As New EE.ExpressionEvaluator()
        ' Multiplication binds tighter than addition: 3*4 = 12, plus 2 gives 14.
        Assert.Equal(14.0, evaluator.EvaluateNumber("2+3*4"))
        Assert.Equal(20.0, evaluator.EvaluateNumber("(2+3)*4"))
        ' Power binds tighter than unary minus: -(2^2) = -4, not (-2)^2 = 4.
        Assert.Equal(-4.0, evaluator.EvaluateNumber("-2^2"))
        ' Power is right-associative: 3^2 = 9, 2^9 = 512, 512/256 = 2; left to right would give
        ' 64/256 = 0.25.
        Assert.Equal(2.0, evaluator.EvaluateNumber("2^3^2/256"))
        ' 1E-05 is read as one number, not as 1E minus 05: 0.00001*50000 = 0.5, minus 2 gives
        ' -1.5.
        Assert.Equal(-1.5, evaluator.EvaluateNumber("1E-05*50000-2"), 10)
    End Sub

    ''' <summary>The condition text the Condition command builds: comparisons joined by and/or.</summary>
    <Fact>
    Public Sub ComparisonAndBooleanOperators()
        Dim evaluator As New EE.ExpressionEvaluator()
        Assert.True(evaluator.EvaluateBoolean("123.456>100+5 and 3.1<4"))
        Assert.False(evaluator.EvaluateBoolean("123.456>100+50 AND 3.1<4"))
        ' Here not applies to the whole comparison 2<=1, giving true, so the or holds whatever 1>2
        ' gives.
        Assert.True(evaluator.EvaluateBoolean("1>2 or not 2<=1 and 3<>4"))
        Assert.True(evaluator.EvaluateBoolean("True = (2 >= 2)"))
        ' A number is no boolean operand, so and with 1 throws instead of converting.
        Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.EvaluateBoolean("1 and True"))
    End Sub

    <Fact>
    Public Sub StringValues()
        Dim evaluator As New EE.ExpressionEvaluator()
        evaluator.SetVariableValue("Name", "Chip")
        ' Variable names ignore case, so name finds Name; a doubled quote inside a literal stands
        ' for one quote.
        Assert.Equal("Chip ""A""", evaluator.EvaluateString("name + "" """"A"""""""))
        Assert.True(evaluator.EvaluateBoolean("Name = ""Chip"" and ""a"" < ""b"""))
        ' Concat turns the number 2.5 into its text "x2.5".
        Assert.Equal("x2.5", evaluator.EvaluateString("Concat(""x"", 2.5)"))
        ' A numeric string used with * is converted: "1.5" * 2 = 3.
        Assert.Equal(3.0, evaluator.EvaluateNumber("""1.5"" * 2"))
    End Sub

    <Fact>
    Public Sub FunctionOverArrayOfParameters()
        Dim evaluator As New EE.ExpressionEvaluator()
        ' Average of 1 to 4 is 10/4 = 2.5; median of an even count averages the middle pair 2 and
        ' 3, and function names ignore case.
        Assert.Equal(2.5, evaluator.EvaluateNumber("Average(1, 2, 3, 4)"))
        Assert.Equal(2.5, evaluator.EvaluateNumber("median(4, 1, 3, 2)"))
        ' Parameters alternate x, y: (1,3), (2,5), (3,7) lie on y = 2x + 1, so slope 2 and
        ' intercept 1.
        Assert.Equal(2.0, evaluator.EvaluateNumber("Slope(1, 3, 2, 5, 3, 7)"), 10)
        Assert.Equal(1.0, evaluator.EvaluateNumber("Intercept(1, 3, 2, 5, 3, 7)"), 10)
        ' Sample deviation: squared deviations from 3 sum to 10, divided by n - 1 = 4 gives 2.5.
        Assert.Equal(System.Math.Sqrt(2.5), evaluator.EvaluateNumber("StDev(1, 2, 3, 4, 5)"), 10)
        ' A single value returns an error token rather than throwing.
        Assert.True(evaluator.Evaluate("StDev(1)").IsError)
        evaluator.Functions.AddOrOverrideFunction(New EE.FunctionDelegate("Count", Function(caller, parameters) New EE.Token(parameters.Count), 1, True))
        ' Max(1, 9) arrives as one parameter, so Count sees three.
        Assert.Equal(3.0, evaluator.EvaluateNumber("Count(1, 1, Max(1, 9))"))
        ' Too few parameters throw, unlike the error token from StDev(1).
        Dim ex = Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.Evaluate("Slope(1)"))
        Assert.Equal(EE.ExpressionEvaluatorExceptionType.TooFewParameters, ex.Type)
        ex = Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.Evaluate("Nope(1)"))
        Assert.Equal(EE.ExpressionEvaluatorExceptionType.UnknownFunction, ex.Type)
    End Sub

    ''' <summary>The handler's value is used; a name nobody resolves fails, but may be handed to a function.</summary>
    <Fact>
    Public Sub UnknownVariableTakesHandlerValue()
        Dim evaluator As New EE.ExpressionEvaluator()
        Dim asked As New List(Of String)
        ' The handler is called for each name the evaluator cannot resolve; asked records the
        ' order, volume then flow.
        AddHandler evaluator.UnknownVariable,
            Sub(sender, e)
                asked.Add(e.Name)
                If e.Name = "volume" Then e.ReturnValue = New EE.Token(50.0)
            End Sub
        Assert.Equal(100.0, evaluator.EvaluateNumber("volume*2"))
        ' flow gets no ReturnValue, so evaluation throws UnknownVariable.
        Dim ex = Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.Evaluate("flow+1"))
        Assert.Equal(EE.ExpressionEvaluatorExceptionType.UnknownVariable, ex.Type)
        Assert.Equal({"volume", "flow"}, asked.ToArray())
        evaluator.Functions.AddOrOverrideFunction(New EE.FunctionDelegate("NameOf", Function(caller, parameters) New EE.Token(parameters(0).GetString()), 1, False))
        ' rack is resolved by nobody, yet NameOf receives it and GetString yields the bare name.
        Assert.Equal("rack", evaluator.EvaluateString("NameOf(rack)"))
    End Sub

    ''' <summary>If evaluates only the value it chooses: the other one may use a value that is not there.</summary>
    <Fact>
    Public Sub IfEvaluatesOnlyTheChosenValue()
        Dim evaluator As New EE.ExpressionEvaluator()
        evaluator.SetVariableValue("PRM2", 50.0)
        evaluator.SetVariableValue("PRM3", 100.0)
        ' Unknown names become strings like "__PRM4", so IsNumber(PRM4) is false.
        AddHandler evaluator.UnknownVariable, Sub(sender, e) e.ReturnValue = New EE.Token("__" & e.Name)
        ' The else branch gives 50/100*60 = 30; the then branch, PRM3/PRM4, would divide by a
        ' string and is never evaluated.
        Assert.Equal(30.0, evaluator.EvaluateNumber("If(IsNumber(PRM4), PRM3/PRM4*60, PRM2/PRM3*60)"))
        ' not 2 > 1 is false, so the inner If gives 6 and 1 + 6 = 7; -Max(PRM4) is skipped.
        Assert.Equal(7.0, evaluator.EvaluateNumber("1 + If(not 2 > 1, -Max(PRM4), If(True, 6, 0))"))
        ' The condition must be boolean; the number 50 throws.
        Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.Evaluate("If(PRM2, 1, 0)"))
    End Sub

    <Fact>
    Public Sub NAIsCarriedThrough()
        Dim evaluator As New EE.ExpressionEvaluator()
        evaluator.SetVariableValue("missing", EE.Token.CreateNA("a(3)"))
        ' NA passes through *, Sum, + and > and keeps its text "a(3)".
        Dim result As EE.Token = evaluator.Evaluate("Sum(1, missing * 2) + 1 > 0")
        Assert.True(result.IsNA)
        Assert.Equal("a(3)", result.GetString())
        Assert.True(evaluator.Evaluate("#NA").IsNA)
        ' Evaluate returns NA as a token, but EvaluateNumber throws InformationNotAvailable.
        Dim ex = Assert.Throws(Of EE.ExpressionEvaluatorException)(Function() evaluator.EvaluateNumber("missing"))
        Assert.Equal(EE.ExpressionEvaluatorExceptionType.InformationNotAvailable, ex.Type)
    End Sub

    <Fact>
    Public Sub SyntaxErrorIsReportedWithPosition()
        Dim evaluator As New EE.ExpressionEvaluator()
        Dim ex = Assert.Throws(Of EE.SyntaxException)(Function() evaluator.Evaluate("1 + * 2"))
        ' The marker <!> goes just before the character where parsing failed, the * at offset 4.
        Assert.Equal("1 + <!>* 2", ex.GetExpressionWithOffendingCharMarked())
        ' An unclosed parenthesis, an unterminated string and an unknown operator character each
        ' throw SyntaxException.
        Assert.Throws(Of EE.SyntaxException)(Function() evaluator.Evaluate("Max(1, 2"))
        Assert.Throws(Of EE.SyntaxException)(Function() evaluator.Evaluate("""open"))
        Assert.Throws(Of EE.SyntaxException)(Function() evaluator.Evaluate("2 $ 3"))
    End Sub

    ''' <summary>The line reading that method parsing does with StringParser.</summary>
    <Fact>
    Public Sub StringParserReadsItems()
        Dim parser As New EE.StringParser("  APROG ""Wash 1"" -W10 12.5:", Globalization.NumberFormatInfo.InvariantInfo)
        Dim item As String = Nothing
        Dim number As Double
        ' Each Try call reads from the current position; WindToNonWhiteSpaceChar skips the blanks
        ' between items.
        parser.WindToNonWhiteSpaceChar()
        Assert.True(parser.TryGetName(item))
        Assert.Equal("APROG", item)
        parser.WindToNonWhiteSpaceChar()
        ' A name cannot start at a quote; the call fails without moving, so the quoted string is
        ' read next.
        Assert.False(parser.TryGetName(item))
        Assert.True(parser.TryGetQuotedString(item))
        Assert.Equal("Wash 1", item)
        parser.WindToNonWhiteSpaceChar()
        ' Reads up to the next whitespace, so the option -W10 comes back whole.
        Assert.True(parser.TryGetWhiteSpaceQuotedItem(item))
        Assert.Equal("-W10", item)
        parser.WindToNonWhiteSpaceChar()
        ' GetRestOfString does not advance, as TryGetDouble then still reads 12.5.
        Assert.Equal("12.5:", parser.GetRestOfString())
        Assert.True(parser.TryGetDouble(number))
        Assert.Equal(12.5, number)
        ' TryGetDouble stops at the first character not part of the number, the colon.
        Assert.Equal(":"c, parser.CurrentChar)
        parser.NextChar()
        ' Stepping past the colon reaches the end of the line.
        Assert.True(parser.IsEndReached)
    End Sub

End Class
