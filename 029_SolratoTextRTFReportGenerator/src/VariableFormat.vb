Option Explicit On
Option Strict On

Imports System.Globalization
Imports Solrato.Math.ExpressionEvaluator

''' <summary>
''' How the values of report variables are written, as set by a FORMAT line of a script:
''' "Name;Parameter;...". Name is "b" or "Best" (the number as it is), "Fixed point",
''' "Scientific", "Significant digits", or a .NET custom number format such as "0.00".
''' Parameters, in any order: a count of decimals or digits (default 2); the font pitch
''' "fixed", "variable" or "best" (fixed for numbers only, the default); "convert" (strings that
''' read as numbers are written as numbers) or "leave" (the default).
''' For example "Fixed point;2", "0.000;fixed" or "b;convert".
''' </summary>
Friend Class VariableFormat

    Private Const BEST As String = "b"
    Private Const FIXED_POINT As String = "Fixed point"
    Private Const SCIENTIFIC As String = "Scientific"
    Private Const SIGNIFICANT_DIGITS As String = "Significant digits"

    Private _saveString As String
    Private _name As String
    Private _digits As Integer = 2
    Private _fontType As VariableFormatFontType = VariableFormatFontType.Best
    Private _conversion As VariableConversionType = VariableConversionType.Leave

    ''' <exception cref="SyntaxException">A parameter is not a count or a known word.</exception>
    Public Sub New(ByVal formatString As String)
        _saveString = formatString.Trim
        Dim parts() As String = _saveString.Split(";"c)
        _name = parts(0).Trim
        If String.Compare(_name, "Best", True) = 0 OrElse _name.Length = 0 Then _name = BEST
        For Each part As String In parts.Skip(1)
            Dim word As String = part.Trim.ToLowerInvariant
            Select Case word
                Case "fixed" : _fontType = VariableFormatFontType.Fixed
                Case "variable" : _fontType = VariableFormatFontType.Variable
                Case "best" : _fontType = VariableFormatFontType.Best
                Case "convert" : _conversion = VariableConversionType.Convert
                Case "leave" : _conversion = VariableConversionType.Leave
                Case Else
                    If Not Integer.TryParse(word, NumberStyles.None, NumberFormatInfo.InvariantInfo, _digits) Then
                        Throw New SyntaxException("Invalid FORMAT parameter '" & part.Trim & "'")
                    End If
            End Select
        Next
    End Sub

    ''' <summary>The number format: its name and, for the named formats, the count of digits.</summary>
    Public ReadOnly Property FormatString() As String
        Get
            If IsNamed(FIXED_POINT) OrElse IsNamed(SCIENTIFIC) OrElse IsNamed(SIGNIFICANT_DIGITS) Then
                Return _name & ";" & _digits.ToString(NumberFormatInfo.InvariantInfo)
            End If
            Return _name
        End Get
    End Property

    Public ReadOnly Property FontType() As VariableFormatFontType
        Get
            Return _fontType
        End Get
    End Property

    Public ReadOnly Property ConvertStringsToNumbersWhenPossible() As Boolean
        Get
            Return _conversion = VariableConversionType.Convert
        End Get
    End Property

    ''' <summary>The text this format was made from; New(GetSaveString()) gives the same format.</summary>
    Public Function GetSaveString() As String
        Return _saveString
    End Function

    ''' <summary>
    ''' Writes the value. Numbers are written with numberFormat; strings are read as numbers with
    ''' inputNumberFormat when conversion is on. Booleans and NA values are written as they are.
    ''' useFixedFont tells whether the text is to be shown in a fixed-pitch font.
    ''' </summary>
    Public Function Format(ByVal value As Token, ByVal numberFormat As NumberFormatInfo, ByVal inputNumberFormat As NumberFormatInfo, ByRef useFixedFont As Boolean) As String
        Dim number As Double
        Dim isNumber As Boolean = value.IsNumber
        If isNumber Then
            number = value.GetNumber
        ElseIf value.IsString AndAlso ConvertStringsToNumbersWhenPossible Then
            isNumber = Double.TryParse(value.GetString, NumberStyles.Float, inputNumberFormat, number)
        End If
        useFixedFont = (_fontType = VariableFormatFontType.Fixed) OrElse (_fontType = VariableFormatFontType.Best AndAlso isNumber)

        If Not isNumber OrElse Double.IsNaN(number) OrElse Double.IsInfinity(number) Then
            Return value.GetString(numberFormat)
        ElseIf IsNamed(BEST) Then
            Return number.ToString(numberFormat)
        ElseIf IsNamed(FIXED_POINT) Then
            Return number.ToString("F" & _digits, numberFormat)
        ElseIf IsNamed(SCIENTIFIC) Then
            Return number.ToString("E" & _digits, numberFormat)
        ElseIf IsNamed(SIGNIFICANT_DIGITS) Then
            Return number.ToString("G" & System.Math.Max(_digits, 1), numberFormat)
        End If
        Return number.ToString(_name, numberFormat)
    End Function

    Private Function IsNamed(ByVal name As String) As Boolean
        Return String.Compare(_name, name, True) = 0
    End Function

End Class
