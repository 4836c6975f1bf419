' Part of the stand-in for the native chart library BChart5: the arithmetic expressions of
' expression and ODE curves (numbers, named values, + - * / ^, parentheses and the functions
' exp, ln, log, sqrt, abs, sin, cos, tan, atan).

Imports System.Globalization

Friend Class ChartExpression
    Private ReadOnly _text As String
    Private ReadOnly _values As Dictionary(Of String, Double)
    Private _pos As Integer

    Private Sub New(ByVal text As String, ByVal values As Dictionary(Of String, Double))
        _text = text
        _values = values
    End Sub

    ''' <summary>Throws FormatException on a syntax error or an unknown name.</summary>
    Public Shared Function Evaluate(ByVal text As String, ByVal values As Dictionary(Of String, Double)) As Double
        Dim parser As New ChartExpression(If(text, "").Replace(" ", "").ToLowerInvariant(), values)
        Dim result As Double = parser.Sum()
        If parser._pos <> parser._text.Length Then Throw New FormatException("Unexpected text at " & parser._pos & ".")
        Return result
    End Function

    ''' <summary>"a=1;b=2.5" (or comma separated) into a table that also holds pi.</summary>
    Public Shared Function ParseParameters(ByVal text As String) As Dictionary(Of String, Double)
        Dim values As New Dictionary(Of String, Double) From {{"pi", Math.PI}}
        For Each pair As String In If(text, "").Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts As String() = pair.Split("="c)
            Dim v As Double
            If parts.Length <> 2 OrElse Not Double.TryParse(parts(1).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then
                Throw New FormatException("Bad parameter '" & pair & "'.")
            End If
            values(parts(0).Trim().ToLowerInvariant()) = v
        Next
        Return values
    End Function

    Private Function Take(ByVal c As Char) As Boolean
        If _pos < _text.Length AndAlso _text(_pos) = c Then
            _pos += 1
            Return True
        End If
        Return False
    End Function

    Private Function Sum() As Double
        Dim v As Double = Product()
        Do
            If Take("+"c) Then
                v += Product()
            ElseIf Take("-"c) Then
                v -= Product()
            Else
                Return v
            End If
        Loop
    End Function

    Private Function Product() As Double
        Dim v As Double = Unary()
        Do
            If Take("*"c) Then
                v *= Unary()
            ElseIf Take("/"c) Then
                v /= Unary()
            Else
                Return v
            End If
        Loop
    End Function

    Private Function Unary() As Double
        If Take("-"c) Then Return -Unary()
        If Take("+"c) Then Return Unary()
        Dim v As Double = Primary()
        If Take("^"c) Then Return v ^ Unary()
        Return v
    End Function

    Private Function Primary() As Double
        If Take("("c) Then
            Dim v As Double = Sum()
            If Not Take(")"c) Then Throw New FormatException("Missing ')'.")
            Return v
        End If
        Dim start As Integer = _pos
        If _pos < _text.Length AndAlso (Char.IsDigit(_text(_pos)) OrElse _text(_pos) = "."c) Then
            Do While _pos < _text.Length AndAlso (Char.IsDigit(_text(_pos)) OrElse _text(_pos) = "."c)
                _pos += 1
            Loop
            If _pos < _text.Length - 1 AndAlso _text(_pos) = "e"c AndAlso (Char.IsDigit(_text(_pos + 1)) OrElse _text(_pos + 1) = "-"c OrElse _text(_pos + 1) = "+"c) Then
                _pos += 2
                Do While _pos < _text.Length AndAlso Char.IsDigit(_text(_pos))
                    _pos += 1
                Loop
            End If
            Dim number As Double
            If Not Double.TryParse(_text.Substring(start, _pos - start), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                Throw New FormatException("Bad number at " & start & ".")
            End If
            Return number
        End If
        Do While _pos < _text.Length AndAlso (Char.IsLetterOrDigit(_text(_pos)) OrElse _text(_pos) = "_"c)
            _pos += 1
        Loop
        Dim name As String = _text.Substring(start, _pos - start)
        If name.Length = 0 Then Throw New FormatException("Value expected at " & start & ".")
        If Take("("c) Then
            Dim argument As Double = Sum()
            If Not Take(")"c) Then Throw New FormatException("Missing ')'.")
            Select Case name
                Case "exp" : Return Math.Exp(argument)
                Case "ln" : Return Math.Log(argument)
                Case "log" : Return Math.Log10(argument)
                Case "sqrt" : Return Math.Sqrt(argument)
                Case "abs" : Return Math.Abs(argument)
                Case "sin" : Return Math.Sin(argument)
                Case "cos" : Return Math.Cos(argument)
                Case "tan" : Return Math.Tan(argument)
                Case "atan" : Return Math.Atan(argument)
            End Select
            Throw New FormatException("Unknown function '" & name & "'.")
        End If
        Dim value As Double
        If Not _values.TryGetValue(name, value) Then Throw New FormatException("Unknown name '" & name & "'.")
        Return value
    End Function
End Class
