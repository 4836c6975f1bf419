''' <summary>
''' Evaluates expressions such as "12.5>10+2 and 3.1&lt;4", "Average(1, 2, x)" or "Name = ""A""".
''' </summary>
''' <remarks>
''' Operators from lowest to highest precedence: OR; AND; NOT; = &lt;&gt; &lt; &gt; &lt;= &gt;=; + -;
''' * /; unary - and +; ^ (right to left). Keywords and names of variables and functions ignore
''' case. Values are numbers (read with NumberFormat), strings in double quotes, True, False and
''' #NA. "+" joins two strings. An operator with an NA operand gives that NA. A variable that has
''' no value raises UnknownVariable; if no handler gives a value, its name may still be passed to
''' a function (which may take it as the name of something else), but any other use fails.
''' If(condition, valueIfTrue, valueIfFalse) evaluates only the value it chooses.
''' </remarks>
Public Class ExpressionEvaluator

    ''' <summary>Prefix by which callers mark variables that hold names rather than values.</summary>
    Public Const UnknownVariablePrefix As String = "__"

    ''' <summary>
    ''' Looked up first by GetVariable; a name found here never raises UnknownVariable.
    ''' </summary>
    Private _variables As New VariableTable
    Private _functions As New FunctionTable
    ''' <summary>
    ''' The tokenizer reads number literals with this format, and EvaluateNumber and EvaluateString
    ''' convert the result with it, so changing it changes both parsing and output.
    ''' </summary>
    Private _numberFormat As NumberFormatInfo = NumberFormatInfo.InvariantInfo
    Private _cultureInfo As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Raised by GetVariable only for a name the table has no value for; a handler supplies a value
    ''' by setting e.ReturnValue, and if none does, the name becomes an unknown token.
    ''' </summary>
    Public Event UnknownVariable(ByVal sender As Object, ByVal e As UnknownVariableEventArgs)

    Public ReadOnly Property Variables() As VariableTable
        Get
            Return _variables
        End Get
    End Property

    Public ReadOnly Property Functions() As FunctionTable
        Get
            Return _functions
        End Get
    End Property

    ''' <summary>Reads numbers in expressions and converts between numbers and strings. Invariant by default.</summary>
    Public Property NumberFormat() As NumberFormatInfo
        Get
            Return _numberFormat
        End Get
        Set(ByVal value As NumberFormatInfo)
            _numberFormat = value
        End Set
    End Property

    ''' <summary>Compares strings and changes their case. Invariant by default.</summary>
    Public Property CultureInfo() As CultureInfo
        Get
            Return _cultureInfo
        End Get
        Set(ByVal value As CultureInfo)
            _cultureInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Each overload passes the name and value to the variable table, so later evaluations see the
    ''' value.
    ''' </summary>
    Public Sub SetVariableValue(ByVal name As String, ByVal value As Token)
        _variables.SetVariableValue(name, value)
    End Sub

    Public Sub SetVariableValue(ByVal name As String, ByVal value As Double)
        _variables.SetVariableValue(name, value)
    End Sub

    Public Sub SetVariableValue(ByVal name As String, ByVal value As String)
        _variables.SetVariableValue(name, value)
    End Sub

    ''' <summary>
    ''' A new parser is made for each call, so lexemes, position and skip depth are never shared
    ''' between evaluations.
    ''' </summary>
    Public Function Evaluate(ByVal expression As String) As Token
        Return New ExpressionParser(Me, expression).Evaluate()
    End Function

    Public Function EvaluateNumber(ByVal expression As String) As Double
        Return Evaluate(expression).GetNumber(_numberFormat)
    End Function

    Public Function EvaluateString(ByVal expression As String) As String
        Return Evaluate(expression).GetString(_numberFormat)
    End Function

    Public Function EvaluateBoolean(ByVal expression As String) As Boolean
        Return Evaluate(expression).GetBoolean()
    End Function

    ''' <summary>
    ''' Lookup order is the variable table, then the UnknownVariable handlers, then an unknown token
    ''' that carries the name; operators reject that token, but function arguments pass it on
    ''' unchanged.
    ''' </summary>
    Private Function GetVariable(ByVal name As String) As Token
        Dim value As Token = Nothing
        If _variables.GetVariableValue(name, value) Then Return value
        Dim e As New UnknownVariableEventArgs(name)
        RaiseEvent UnknownVariable(Me, e)
        If e.ReturnValue IsNot Nothing Then Return e.ReturnValue
        Return Token.CreateUnknown(name)
    End Function

    ''' <summary>
    ''' Splits one expression into lexemes and evaluates it by precedence climbing.
    ''' </summary>
    Private Class ExpressionParser

        ''' <summary>
        ''' Tokenize always ends the list with one End lexeme, which is what the parser checks to
        ''' know the input is used up.
        ''' </summary>
        Private Enum LexemeKind
            Value
            Name
            Symbol
            [End]
        End Enum

        Private Class Lexeme
            Public Kind As LexemeKind
            Public Text As String
            Public Value As Token
            Public Position As Integer
        End Class

        ''' <summary>
        ''' NOT sits between AND (2) and the comparisons (4) and is not in GetPrecedence, because it
        ''' is only a prefix: its operand is parsed at 4, so "NOT 1 = 2" is NOT (1 = 2) and gives
        ''' True, while "NOT a AND b" negates only a.
        ''' </summary>
        Private Const PrecedenceNot As Integer = 3
        ''' <summary>
        ''' Unary minus parses its operand at this level, so "-2^2" is -(2^2) = -4, and "2^-1" still
        ''' works because the right side of ^ goes through ParseUnary.
        ''' </summary>
        Private Const PrecedencePower As Integer = 7

        Private _evaluator As ExpressionEvaluator
        Private _expression As String
        Private _lexemes As New List(Of Lexeme)
        ''' <summary>
        ''' Index into _lexemes of the lexeme being read; Current clamps it, so moving past the end
        ''' is harmless.
        ''' </summary>
        Private _index As Integer
        ''' <summary>Above 0 while the branch of an If that is not chosen is read: nothing in it is evaluated.</summary>
        Private _skipping As Integer

        Public Sub New(ByVal evaluator As ExpressionEvaluator, ByVal expression As String)
            _evaluator = evaluator
            _expression = expression
        End Sub

        ''' <summary>
        ''' The whole text is tokenized before any parsing; after the top expression, anything left
        ''' over, as in "1 2", is an error at '2'. A bare unknown name as the whole result fails
        ''' here. Errors get the position of the lexeme where parsing stopped, or 0 if no lexeme was
        ''' made.
        ''' </summary>
        Public Function Evaluate() As Token
            Try
                Tokenize()
                Dim result As Token = ParseExpression(0)
                If Current.Kind <> LexemeKind.End Then Throw Unexpected()
                If result.Unknown Then Throw result.NotConvertible()
                Return result
            Catch ex As ExpressionEvaluatorException
                ex.SetLocation(_expression, If(_lexemes.Count = 0, 0, Current.Position))
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Clamped to the last lexeme, which is End, so reading beyond the end keeps returning End.
        ''' </summary>
        Private ReadOnly Property Current() As Lexeme
            Get
                Return _lexemes(System.Math.Min(_index, _lexemes.Count - 1))
            End Get
        End Property

        ''' <summary>
        ''' Keywords are stored uppercase by the tokenizer, so "and" in the text matches "AND" here.
        ''' </summary>
        Private Function IsSymbol(ByVal text As String) As Boolean
            Return Current.Kind = LexemeKind.Symbol AndAlso Current.Text = text
        End Function

        Private Function Unexpected() As SyntaxException
            If Current.Kind = LexemeKind.End Then Return New SyntaxException("Unexpected end of expression")
            Return New SyntaxException("Unexpected '" & Current.Text & "'")
        End Function

        Private Sub Add(ByVal kind As LexemeKind, ByVal text As String, ByVal value As Token, ByVal position As Integer)
            _lexemes.Add(New Lexeme With {.Kind = kind, .Text = text, .Value = value, .Position = position})
        End Sub

        ''' <summary>
        ''' Because the whole string is lexed first, a lexical error is reported even inside an If
        ''' branch that would be skipped.
        ''' </summary>
        Private Sub Tokenize()
            Dim parser As New StringParser(_expression, _evaluator.NumberFormat)
            Try
                TokenizeFrom(parser)
            Catch ex As ExpressionEvaluatorException
                ex.SetLocation(_expression, parser.Position)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' The order of tests matters: a number is tried before a quoted string, a name and the
        ''' symbols, so anything the StringParser reads as a number never becomes a name or symbol.
        ''' TRUE, FALSE, AND, OR and NOT are recognised in any case.
        ''' </summary>
        Private Sub TokenizeFrom(ByVal parser As StringParser)
            Do
                parser.WindToNonWhiteSpaceChar()
                Dim position As Integer = parser.Position
                Dim text As String = Nothing
                Dim number As Double
                Dim c As Char = parser.CurrentChar
                If parser.IsEndReached Then
                    Add(LexemeKind.End, "", Nothing, position)
                    Return
                ElseIf parser.TryGetDouble(number) Then
                    ' The text of a number lexeme is its invariant form; it is used only in error
                    ' messages.
                    Add(LexemeKind.Value, number.ToString(NumberFormatInfo.InvariantInfo), New Token(number), position)
                ElseIf c = """"c Then
                    If Not parser.TryGetQuotedString(text) Then Throw New SyntaxException("Missing closing quote")
                    Add(LexemeKind.Value, text, New Token(text), position)
                ElseIf parser.TryGetName(text) Then
                    Select Case text.ToUpperInvariant()
                        Case "TRUE", "FALSE"
                            Add(LexemeKind.Value, text, New Token(text.ToUpperInvariant() = "TRUE"), position)
                        Case "AND", "OR", "NOT"
                            Add(LexemeKind.Symbol, text.ToUpperInvariant(), Nothing, position)
                        Case Else
                            Add(LexemeKind.Name, text, Nothing, position)
                    End Select
                ElseIf c = "#"c Then
                    parser.NextChar()
                    If Not parser.TryGetName(text) OrElse text.ToUpperInvariant() <> "NA" Then Throw New SyntaxException("Unexpected '#'")
                    Add(LexemeKind.Value, "#NA", Token.CreateNA("#NA"), position)
                ElseIf "+-*/^(),=<>".IndexOf(c) >= 0 Then
                    parser.NextChar()
                    text = c
                    If (c = "<"c AndAlso (parser.CurrentChar = ">"c OrElse parser.CurrentChar = "="c)) OrElse (c = ">"c AndAlso parser.CurrentChar = "="c) Then
                        text &= parser.CurrentChar
                        parser.NextChar()
                    End If
                    Add(LexemeKind.Symbol, text, Nothing, position)
                Else
                    Throw New SyntaxException("Unexpected '" & c & "'")
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Returns 0 for "(", ")", "," and "NOT", which makes the operator loop in ParseExpression
        ''' stop and return.
        ''' </summary>
        Private Shared Function GetPrecedence(ByVal op As String) As Integer
            Select Case op
                Case "OR" : Return 1
                Case "AND" : Return 2
                Case "=", "<>", "<", ">", "<=", ">=" : Return 4
                Case "+", "-" : Return 5
                Case "*", "/" : Return 6
                Case "^" : Return PrecedencePower
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Precedence climbing: the right operand is read at one level higher for left-associative
        ''' operators and at the same level for ^. For "8-3-2", the right side of the first "-"
        ''' stops at the second "-" (5 &amp;lt; 6), giving 5, then 5-2 = 3; for "2^3^2" the right
        ''' side takes 3^2 = 9, giving 512.
        ''' </summary>
        Private Function ParseExpression(ByVal minimumPrecedence As Integer) As Token
            Dim left As Token = ParseUnary()
            Do
                If Current.Kind <> LexemeKind.Symbol Then Return left
                Dim op As String = Current.Text
                Dim precedence As Integer = GetPrecedence(op)
                If precedence = 0 OrElse precedence < minimumPrecedence Then Return left
                _index += 1
                Dim right As Token = ParseExpression(If(op = "^", precedence, precedence + 1))
                ' While skipping, the operator is parsed but not applied, so no conversion error
                ' can come from a branch that is not chosen.
                If _skipping = 0 Then left = Operate(op, left, right)
            Loop
        End Function

        ''' <summary>
        ''' The number is taken before the NA test: NA gives NaN from Number and is returned as is,
        ''' while an unknown name throws there.
        ''' </summary>
        Private Function ParseUnary() As Token
            If IsSymbol("-") OrElse IsSymbol("+") Then
                Dim negate As Boolean = IsSymbol("-")
                _index += 1
                Dim operand As Token = ParseExpression(PrecedencePower)
                If _skipping > 0 Then Return operand
                Dim value As Double = Number(operand)
                If operand.IsNA Then Return operand
                Return New Token(If(negate, -value, value))
            ElseIf IsSymbol("NOT") Then
                _index += 1
                Dim operand As Token = ParseExpression(PrecedenceNot + 1)
                If _skipping > 0 Then Return operand
                If Not Usable(operand) Then Return operand
                Return New Token(Not operand.GetBoolean())
            End If
            Return ParsePrimary()
        End Function

        ''' <summary>
        ''' While skipping, a variable gives 0.0 without calling GetVariable, so no UnknownVariable
        ''' event fires for a branch that is not chosen. Function arguments are passed exactly as
        ''' evaluated, NA and unknown tokens included.
        ''' </summary>
        Private Function ParsePrimary() As Token
            Dim lexeme As Lexeme = Current
            Select Case lexeme.Kind
                Case LexemeKind.Value
                    _index += 1
                    Return lexeme.Value
                Case LexemeKind.Name
                    _index += 1
                    If Not IsSymbol("(") Then Return If(_skipping > 0, New Token(0.0), _evaluator.GetVariable(lexeme.Text))
                    _index += 1
                    ' The name If is checked before the function table, so a registered function
                    ' of that name would never be called.
                    If String.Equals(lexeme.Text, "If", StringComparison.OrdinalIgnoreCase) Then Return ParseIf()
                    Dim parameters As New TokenArray
                    If IsSymbol(")") Then
                        _index += 1
                    Else
                        Do
                            parameters.Add(ParseExpression(0))
                            If IsSymbol(")") Then Exit Do
                            If Not IsSymbol(",") Then Throw Unexpected()
                            _index += 1
                        Loop
                        _index += 1
                    End If
                    ' While skipping, the function is neither looked up nor called, so an unknown
                    ' function name in a branch that is not chosen is not an error.
                    If _skipping > 0 Then Return New Token(0.0)
                    Dim [function] As FunctionDelegate = Nothing
                    If Not _evaluator.Functions.TryGetFunction(lexeme.Text, [function]) Then
                        Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.UnknownFunction, New String() {lexeme.Text})
                    End If
                    Return [function].Invoke(_evaluator, parameters)
                Case Else
                    If IsSymbol("(") Then
                        _index += 1
                        Dim value As Token = ParseExpression(0)
                        If Not IsSymbol(")") Then Throw Unexpected()
                        _index += 1
                        Return value
                    End If
                    Throw Unexpected()
            End Select
        End Function

        ''' <summary>If(condition, valueIfTrue, valueIfFalse): only the value chosen is evaluated, so the other one
        ''' may use values that are not there, e.g. an argument that a command line does not have.</summary>
        Private Function ParseIf() As Token
            ' Inside a skipped branch the condition is not converted; choice is just True so both
            ' branches are still parsed for syntax. For If(x>0, 1, y) with x = 5, 1 is evaluated
            ' and y is only parsed, so y never needs a value.
            Dim condition As Token = ParseExpression(0)
            Dim choice As Boolean = _skipping > 0 OrElse condition.GetBoolean()
            Dim whenTrue As Token = ParseBranch(Not choice)
            Dim whenFalse As Token = ParseBranch(choice)
            If Not IsSymbol(")") Then Throw Unexpected()
            _index += 1
            Return If(choice, whenTrue, whenFalse)
        End Function

        ''' <summary>
        ''' The finally block restores the depth even when the branch throws; nesting works because
        ''' the depth is a counter, not a flag.
        ''' </summary>
        Private Function ParseBranch(ByVal skip As Boolean) As Token
            If Not IsSymbol(",") Then Throw Unexpected()
            _index += 1
            If skip Then _skipping += 1
            Try
                Return ParseExpression(0)
            Finally
                If skip Then _skipping -= 1
            End Try
        End Function

        ''' <summary>False for NA, which operators pass on; an unknown name throws.</summary>
        Private Shared Function Usable(ByVal operand As Token) As Boolean
            If operand.Unknown Then Throw operand.NotConvertible()
            Return Not operand.IsNA
        End Function

        Private Function Number(ByVal operand As Token) As Double
            If Not Usable(operand) Then Return Double.NaN
            Return operand.GetNumber(_evaluator.NumberFormat)
        End Function

        ''' <summary>
        ''' An NA on the left is returned, but the right is still checked first, so "#NA + x" with x
        ''' unknown throws while "#NA + 1" gives NA. AND and OR do not short-circuit: both sides
        ''' have already been evaluated. Case Else is ^, the only operator left that GetPrecedence
        ''' accepts.
        ''' </summary>
        Private Function Operate(ByVal op As String, ByVal left As Token, ByVal right As Token) As Token
            If Not Usable(left) Then
                Usable(right)
                Return left
            End If
            If Not Usable(right) Then Return right
            Select Case op
                Case "AND" : Return New Token(left.GetBoolean() And right.GetBoolean())
                Case "OR" : Return New Token(left.GetBoolean() Or right.GetBoolean())
                Case "=" : Return New Token(Compare(left, right) = 0)
                Case "<>" : Return New Token(Compare(left, right) <> 0)
                Case "<" : Return New Token(Compare(left, right) < 0)
                Case ">" : Return New Token(Compare(left, right) > 0)
                Case "<=" : Return New Token(Compare(left, right) <= 0)
                Case ">=" : Return New Token(Compare(left, right) >= 0)
                Case "+"
                    ' "+" joins only when both operands are strings; with a single string operand
                    ' it tries numeric addition.
                    If left.IsString AndAlso right.IsString Then Return New Token(left.GetString() & right.GetString())
                    Return New Token(Number(left) + Number(right))
                Case "-" : Return New Token(Number(left) - Number(right))
                Case "*" : Return New Token(Number(left) * Number(right))
                Case "/" : Return New Token(Number(left) / Number(right))
                Case Else : Return New Token(System.Math.Pow(Number(left), Number(right)))
            End Select
        End Function

        ''' <summary>Two strings compare as text, booleans as False &lt; True, anything else as numbers.</summary>
        Private Function Compare(ByVal left As Token, ByVal right As Token) As Integer
            ' Strings compare case-sensitively under CultureInfo, so "10" &lt; "9" is True as
            ' text. If either side is boolean, both are converted to booleans; any other pair,
            ' such as a string against a number, compares as numbers read with NumberFormat.
            If left.IsString AndAlso right.IsString Then
                Return String.Compare(left.GetString(), right.GetString(), False, _evaluator.CultureInfo)
            ElseIf left.IsBoolean OrElse right.IsBoolean Then
                Return left.GetBoolean().CompareTo(right.GetBoolean())
            End If
            Return Number(left).CompareTo(Number(right))
        End Function

    End Class

End Class
