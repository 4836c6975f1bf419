''' <summary>
''' Reads items one after the other from a line of text: names, quoted strings, numbers and
''' whitespace-separated items. A Try... function that finds no item of its kind returns False
''' and leaves the position unchanged.
''' </summary>
Public Class StringParser

    Private _text As String
    Private _position As Integer
    Private _numberFormat As NumberFormatInfo

    ''' <summary>numberFormat gives the decimal separator that TryGetDouble reads.</summary>
    Public Sub New(ByVal text As String, ByVal numberFormat As NumberFormatInfo)
        _text = text
        _numberFormat = numberFormat
    End Sub

    Friend ReadOnly Property Position() As Integer
        Get
            Return _position
        End Get
    End Property

    Public ReadOnly Property IsEndReached() As Boolean
        Get
            Return _position >= _text.Length
        End Get
    End Property

    ''' <summary>The character at the position, or a null character at the end.</summary>
    Public ReadOnly Property CurrentChar() As Char
        Get
            If IsEndReached Then Return ControlChars.NullChar
            Return _text(_position)
        End Get
    End Property

    Public Sub NextChar()
        If Not IsEndReached Then _position += 1
    End Sub

    Public Sub WindToNonWhiteSpaceChar()
        While Not IsEndReached AndAlso Char.IsWhiteSpace(CurrentChar)
            _position += 1
        End While
    End Sub

    ''' <summary>The text from the position on; the position does not move.</summary>
    Public Function GetRestOfString() As String
        Return _text.Substring(System.Math.Min(_position, _text.Length))
    End Function

    ''' <summary>A string in double quotes; two quotes in a row stand for one quote in the value.</summary>
    Public Function TryGetQuotedString(ByRef value As String) As Boolean
        If CurrentChar <> """"c Then Return False
        Dim result As New StringBuilder
        Dim i As Integer = _position + 1
        While i < _text.Length
            If _text(i) = """"c Then
                If i + 1 < _text.Length AndAlso _text(i + 1) = """"c Then
                    i += 1
                Else
                    value = result.ToString()
                    _position = i + 1
                    Return True
                End If
            End If
            result.Append(_text(i))
            i += 1
        End While
        Return False
    End Function

    ''' <summary>Everything up to the next whitespace or the end.</summary>
    Public Function TryGetWhiteSpaceQuotedItem(ByRef value As String) As Boolean
        Dim start As Integer = _position
        While Not IsEndReached AndAlso Not Char.IsWhiteSpace(CurrentChar)
            _position += 1
        End While
        If _position = start Then Return False
        value = _text.Substring(start, _position - start)
        Return True
    End Function

    ''' <summary>A letter or underscore followed by letters, digits and underscores.</summary>
    Public Function TryGetName(ByRef value As String) As Boolean
        If Not (Char.IsLetter(CurrentChar) OrElse CurrentChar = "_"c) Then Return False
        Dim start As Integer = _position
        While Not IsEndReached AndAlso (Char.IsLetterOrDigit(CurrentChar) OrElse CurrentChar = "_"c)
            _position += 1
        End While
        value = _text.Substring(start, _position - start)
        Return True
    End Function

    ''' <summary>An unsigned number: digits, an optional fraction after the decimal separator and an optional exponent.</summary>
    Public Function TryGetDouble(ByRef value As Double) As Boolean
        Dim separator As String = _numberFormat.NumberDecimalSeparator
        Dim i As Integer = _position
        Dim digits As Integer = SkipDigits(i)
        If String.CompareOrdinal(_text, i, separator, 0, separator.Length) = 0 Then
            Dim fractionEnd As Integer = i + separator.Length
            Dim fractionDigits As Integer = SkipDigits(fractionEnd)
            If fractionDigits > 0 Then
                i = fractionEnd
                digits += fractionDigits
            End If
        End If
        If digits = 0 Then Return False
        If i < _text.Length AndAlso Char.ToUpperInvariant(_text(i)) = "E"c Then
            Dim exponentEnd As Integer = i + 1
            If exponentEnd < _text.Length AndAlso (_text(exponentEnd) = "+"c OrElse _text(exponentEnd) = "-"c) Then exponentEnd += 1
            If SkipDigits(exponentEnd) > 0 Then i = exponentEnd
        End If
        value = Double.Parse(_text.Substring(_position, i - _position), NumberStyles.Float, _numberFormat)
        _position = i
        Return True
    End Function

    Private Function SkipDigits(ByRef index As Integer) As Integer
        Dim start As Integer = index
        While index < _text.Length AndAlso _text(index) >= "0"c AndAlso _text(index) <= "9"c
            index += 1
        End While
        Return index - start
    End Function

End Class
