' NumberConverter parses user-typed strings into Double, Single and Integer against the current
' culture's separators, and it accepts a trailing SI prefix letter as a power of ten. The
' separators live in shared fields filled by VerifyRegionalSettings. Each parser calls it the
' first time, so the culture is read once and cached for all later calls. NumberFormatter turns
' doubles into display text with fixed decimals, significant digits, trimmed digits or engineering
' notation. FormatToMaxDigits builds on FormatToSignificantDigits, and FormatToEngineeringFormat
' trims its output through ZapEndingZeros.
Imports Solrato.ExceptionManagement

Public Class NumberConverter
    ''' <summary>
    ''' Cached copies of the current culture's numeric and currency separators, shared by every
    ''' parser in the class and refreshed only by VerifyRegionalSettings.
    ''' </summary>
    Private Shared _decimalSeparator As String
    Private Shared _thousandSeparator As String
    Private Shared _monataryDecimcalSeparator As String
    Private Shared _monataryThousandSeparator As String
    Private Shared _separatorConflict As Boolean
    ''' <summary>
    ''' Set True once verification has passed, so the parsers stop re-reading the culture on each
    ''' call.
    ''' </summary>
    Private Shared _initializing As Boolean

    ''' <summary>
    ''' Reads the current culture's separators into the shared fields and rejects cultures where
    ''' parsing would be ambiguous. It throws on a conflict and otherwise returns True. Because the
    ''' separators are cached, a later change of the current culture takes effect only when this is
    ''' called again.
    ''' </summary>
    Public Shared Function VerifyRegionalSettings() As Boolean
        _decimalSeparator = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        _thousandSeparator = Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        _monataryDecimcalSeparator = Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
        _monataryThousandSeparator = Globalization.NumberFormatInfo.CurrentInfo.CurrencyGroupSeparator
        ' Numeric and currency decimal separators must match, so one parse rule can serve both
        ' kinds of input.
        If Not _decimalSeparator.Equals(_monataryDecimcalSeparator) Then
            Throw New NumberConversionException(NumberConversionExceptionType.DecimalSeparatorCharacterConflict)
        End If

        ' A grouping character equal to any decimal separator would make "1,234" unreadable, so
        ' every such pairing is refused here.
        If _thousandSeparator.Equals(_decimalSeparator) Then
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidNumericDigitGroupingCharacter)
        End If

        If _monataryDecimcalSeparator.Equals(_monataryThousandSeparator) Then
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidCurrencyDigitGroupingCharacter)
        End If

        If _monataryThousandSeparator.Equals(_decimalSeparator) Then
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidCurrencyDigitGroupingCharacter)
        End If

        If _thousandSeparator.Equals(_monataryDecimcalSeparator) Then
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidNumericDigitGroupingCharacter)
        End If

        ' Marks the cache as filled, so the parsers skip this method from now on.
        _initializing = True
        Return True
    End Function

    ''' <summary>
    ''' Parses a number, optionally with an SI prefix suffix. For example "4.7k" becomes "4.7e+3"
    ''' and then 4700. With regionalDecimalSeparator False, the caller's "." is taken as the decimal
    ''' point whatever the culture.
    ''' </summary>
    Public Shared Function String2Double(ByVal value As String, Optional ByVal regionalDecimalSeparator As Boolean = True) As Double
        If Not _initializing Then
            VerifyRegionalSettings()
        End If

        ' Only the first "." is swapped for the culture's decimal separator. In a "," culture,
        ' "3.5" becomes "3,5". This runs before the group-separator check, so a "." that is also
        ' the grouping character is not rejected afterwards.
        If Not regionalDecimalSeparator Then
            Dim position As Integer = InStr(value, ".")
            If position > 0 Then
                Mid(value, position, 1) = _decimalSeparator
            End If
        End If
        value = Trim(value)
        ' Any grouping character is rejected rather than stripped, so "1,000" in a culture
        ' grouping with "," throws instead of being read as 1000.
        If InStr(value, _thousandSeparator) > 0 Then
            Throw New NumberConversionException(NumberConversionExceptionType.DigitGroupSeparatorFound)
        End If
        If _separatorConflict Then
            'check numeric strings with currency separators
            If _decimalSeparator <> _monataryDecimcalSeparator Then
                If InStr(value, _monataryDecimcalSeparator) > 0 Then
                    Throw New NumberConversionException(NumberConversionExceptionType.InvalidStringValue)
                End If
            End If
            Dim position As Integer = InStr(value, _decimalSeparator)
            Do While position > 0
                Mid(value, position, 1) = _monataryDecimcalSeparator
                position = InStr(position + 1, value, _decimalSeparator)
            Loop
            If InStr(value, _monataryThousandSeparator) > 0 Then
                Throw New NumberConversionException(NumberConversionExceptionType.InvalidStringValue)
            End If
        End If

        ' Looks only at the last character. An empty string skips this block and then fails in
        ' CDbl below.
        Dim oneChar As String = Right(value, 1)
        ' A non-digit last character is cut off and replaced by the matching exponent. Thus "2.2u"
        ' becomes "2.2e-6", and "m" stands for e-3 while "M" stands for e+6.
        If oneChar <> "" AndAlso Not IsNumeric(oneChar) Then 'handle exponents and add missing exponent if possible
            value = Left(value, Len(value) - 1)
            Select Case oneChar
                Case "a" 'atto
                    value = value & "e-18"
                Case "f" ' femto
                    value = value & "e-15"
                Case "p" 'pico
                    value = value & "e-12"
                Case "n" 'nano
                    value = value & "e-9"
                Case "u" 'micro
                    value = value & "e-6"
                Case "m"
                    value = value & "e-3"
                Case "k"
                    value = value & "e+3"
                Case "M"
                    value = value & "e+6"
                Case "G"
                    value = value & "e+9"
                Case "T"
                    value = value & "e+12"
                ' Any other trailing character is put back unchanged, so CDbl decides whether the
                ' string is valid.
                Case Else
                    value = value & oneChar
            End Select
        End If
        Dim returnValue As Double
        ' Every conversion failure is reported as InvalidStringValue, so callers see a single
        ' exception type.
        Try
            returnValue = CDbl(value)
        Catch ex As Exception
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidStringValue)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Reuses the Double parser with all of its separator and suffix rules, then narrows the result
    ''' to Single precision.
    ''' </summary>
    Public Shared Function String2Single(ByVal value As String, Optional ByVal regionalDecimalSeparator As Boolean = True) As Single
        Return CSng(String2Double(value, regionalDecimalSeparator))
    End Function

    ''' <summary>
    ''' Parses an integer, allowing only the multiplying suffixes k, M and G, because the fractional
    ''' prefixes cannot give whole numbers.
    ''' </summary>
    Public Shared Function String2Integer(ByVal Value As String) As Integer
        If Not _initializing Then
            VerifyRegionalSettings()
        End If
        Value = Trim(Value)
        ' Needed before the suffix step, since an empty string would otherwise reach Left with a
        ' length of -1.
        If Value.Equals("") Then
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidStringValue)
        End If

        ' Both numeric and currency grouping characters are refused here, unlike in String2Double.
        If InStr(Value, _thousandSeparator) > 0 Or InStr(Value, _monataryThousandSeparator) > 0 Then
            Throw New NumberConversionException(NumberConversionExceptionType.DigitGroupSeparatorFound)
        End If
        Dim oneChar As String = Right(Value, 1)
        ' Example: "3G" becomes "3e+9", which exceeds Integer.MaxValue of 2147483647. CInt then
        ' overflows, and that is reported below as Overflow instead of InvalidStringValue.
        If Not IsNumeric(oneChar) Then 'handle exponents and add missing exponent if possible
            Value = Left(Value, Len(Value) - 1)
            Select Case oneChar
                Case "k"
                    Value = Value & "e+3"
                Case "M"
                    Value = Value & "e+6"
                Case "G"
                    Value = Value & "e+9"
                Case Else
                    Value = Value & oneChar
            End Select
        End If
        Dim returnValue As Integer
        Try
            returnValue = CInt(Value)
        Catch ex As OverflowException
            Throw New NumberConversionException(NumberConversionExceptionType.Overflow)
        Catch ex As Exception
            Throw New NumberConversionException(NumberConversionExceptionType.InvalidStringValue)
        End Try
        Return returnValue
    End Function

End Class

' NumberFormatter stands also in Solrato.Data.ControlDataManagement (008); that copy is built and used.
#If False Then
Public Class NumberFormatter
    ''' <summary>
    ''' Returns a string formatted to the requested number of decimals. The returned has exact the number of decimals.
    ''' </summary>
    ''' <param name="value">Value to format.</param>
    ''' <param name="numberOfDecimals">The exact number of decimals.</param>
    ''' <returns>The requested formatted number.</returns>
    ''' <remarks>To be used only for data display</remarks>
    Public Shared Function FormatDecimals(ByVal value As Double, ByVal numberOfDecimals As Integer, _
                                          Optional ByVal numberFormatInfo As Globalization.NumberFormatInfo = Nothing) As String

        If numberFormatInfo Is Nothing Then numberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
        ' The custom format pads or rounds to exactly this many places, so 3 decimals give "0.000"
        ' and 2.5 is shown as "2.500". A negative count makes the String constructor throw.
        Dim formatString As String = "0." & New String("0"c, numberOfDecimals)
        Return value.ToString(formatString, numberFormatInfo)
    End Function
    ''' <summary>
    ''' Returns a string formatted to the requested number of significant digits. 
    ''' </summary>
    ''' <param name="number">Value to format </param>
    ''' <param name="numberOfSignificantDigits">Formats a number to the requested number of significant digits. </param>
    ''' <returns>The requested formatted number with trailing zeros. 
    ''' </returns>
    ''' <remarks>To be used only for data display</remarks>
    Public Shared Function FormatToSignificantDigits(ByVal number As Double, ByVal numberOfSignificantDigits As Integer, Optional ByVal numberFormatInfo As Globalization.NumberFormatInfo = Nothing) As String

        ' The 1 to 15 range also bounds FormatToMaxDigits, which passes its maxDigits straight
        ' through.
        If numberOfSignificantDigits < 1 OrElse numberOfSignificantDigits > 15 Then
            Throw New NumberFormatterException(NumberFormatterExceptionType.InvalidNumberOfDigits)
        End If

        If numberFormatInfo Is Nothing Then numberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo

        ' NaN and infinity are returned as "#" followed by the culture's text, since the log
        ' arithmetic below cannot handle them.
        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            Return "#" & number.ToString(numberFormatInfo)
        End If

        Dim formatString As String
        Dim logValue As Integer
        If number = 0 Then
            logValue = 0
        Else
            ' Int floors the logarithm, giving the position of the leading digit. For 123.4 it is
            ' 2, and for 0.05 it is -2. Zero is set to 0 because Log10(0) is negative infinity.
            logValue = CInt(Int(Math.Log10(Math.Abs(number))))
        End If

        ' Numbers of magnitude 1 or more that fit in the digit count are shown in fixed notation.
        ' For example, 123.456 with 5 digits gets 5-2-1=2 decimals and prints "123.46".
        If logValue >= 0 AndAlso _
            Math.Abs(number) >= 0 AndAlso _
            Math.Abs(number) <= Math.Pow(10, numberOfSignificantDigits) Then
            ' When all requested digits lie left of the point, no decimals are shown, so 12345.6
            ' with 5 digits prints "12346".
            If numberOfSignificantDigits <= logValue + 1 Then
                formatString = "0"
            Else
                formatString = "0." & New String("0"c, numberOfSignificantDigits - logValue - 1)
            End If
            Return number.ToString(formatString, numberFormatInfo)
        ElseIf logValue < 0 AndAlso _
               logValue >= -3 Then ' number >= 0.001
            ' For values from 0.001 to just below 1, the leading zeros after the point are added
            ' to the count. For example, 0.01234 with 3 digits gets 2+3-1=4 decimals and prints
            ' "0.0123".
            formatString = "0." & New String("0"c, -logValue + numberOfSignificantDigits - 1)
            Return number.ToString(formatString, numberFormatInfo)
        Else
            ' all other numbers are formatted in scientific 
            formatString = String.Format("E{0}", numberOfSignificantDigits - 1)
            ' The standard "E" format writes at least three exponent digits, such as "1.23E+005"
            ' for 123456 with 3 digits.
            Dim formattedNumber As String = number.ToString(formatString, numberFormatInfo)
            Dim eIndex As Integer = formattedNumber.IndexOf("E"c)
            Dim firstPart As String = formattedNumber.Substring(0, eIndex + 2)
            ' Keeps the mantissa, "E" and sign, then strips leading zeros from the exponent, so
            ' "E+005" becomes "E+5". PadLeft keeps a single "0" if the exponent was all zeros.
            Dim secondPart As String = formattedNumber.Substring(eIndex + 2).TrimStart(New Char() {"0"c}).PadLeft(1, "0"c)
            Return firstPart & secondPart
        End If
    End Function

    ''' <summary>
    ''' Returns a string formatted to the max digits as specified. If the number can be formatted in less digits than the maximum allowed digits the ending 0 are removed.
    ''' </summary>
    ''' <param name="number">Value to format.</param>
    ''' <param name="maxDigits">Maximum digits allowed.</param>
    ''' <param name="numberFormatInfo">Default. Determines the regional settings used to perform the formatting.</param>
    ''' <returns>Formatted number with max digits.</returns>
    ''' <remarks>To be used only for data display</remarks>
    Public Shared Function FormatToMaxDigits(ByVal number As Double, ByVal maxDigits As Integer, Optional ByVal numberFormatInfo As Globalization.NumberFormatInfo = Nothing) As String

        If numberFormatInfo Is Nothing Then numberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo

        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            Return "#" & number.ToString(numberFormatInfo)
        End If

        ' Rounds to maxDigits significant digits first, then trims the padding that this adds.
        Dim numberString As String = NumberFormatter.FormatToSignificantDigits(number, maxDigits, numberFormatInfo)
        ' remove any trailing zeros that are caused by padding
        If numberString.IndexOf(numberFormatInfo.NumberDecimalSeparator) >= 0 Then
            ' Trimming applies only when a decimal separator is present, so the zeros in an
            ' integer such as "12000" are kept. Any exponent is split off so that its digits are
            ' not trimmed.
            Dim eIndex As Integer = numberString.IndexOf("E"c)

            Dim expString As String = ""
            Dim numberStringNoExponent As String
            If eIndex > 0 Then
                expString = numberString.Substring(eIndex)
                numberStringNoExponent = numberString.Substring(0, eIndex)
            Else
                numberStringNoExponent = numberString
            End If
            ' For example, "2.500" becomes "2.5", and "1.20E+5" becomes "1.2E+5".
            Do While numberStringNoExponent.EndsWith("0")
                numberStringNoExponent = numberStringNoExponent.Substring(0, numberStringNoExponent.Length - 1)
            Loop
            If numberStringNoExponent.EndsWith(numberFormatInfo.NumberDecimalSeparator) Then
                numberStringNoExponent = numberStringNoExponent.Substring(0, numberStringNoExponent.Length - 1)
            End If
            Return numberStringNoExponent & expString
        Else
            Return numberString
        End If
    End Function

    ''' <summary>
    ''' Returns a string formatted to the max amount of digits allowed
    ''' </summary>
    ''' <param name="number">Value to format.</param>
    ''' <param name="numberOfDigits">Max digits allowed.</param>
    ''' <param name="numberFormatInfo">Default. Determines the regional settings used to perform the formatting.</param>
    ''' <returns>Formatted number with max digits.</returns>
    Public Shared Function FormatToEngineeringFormat(ByVal number As Double, ByVal numberOfDigits As Integer, _
                                                     ByVal removeEndingZeros As Boolean, _
                                                     Optional ByVal numberFormatInfo As Globalization.NumberFormatInfo = Nothing) As String

        ' At least 3 digits are needed, because an engineering mantissa can have up to three
        ' digits before the point.
        If numberOfDigits < 3 OrElse numberOfDigits > 15 Then
            Throw New NumberFormatterException(NumberFormatterExceptionType.InvalidNumberOfDigits)
        End If

        If numberFormatInfo Is Nothing Then numberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo

        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            Return "#" & number.ToString(numberFormatInfo)
        End If

        Dim formatString As String

        ' calculate the exponent log-10
        Dim logValue As Integer
        If number = 0 Then
            logValue = 0
        Else
            logValue = CInt(Int(Math.Log10(Math.Abs(number))))
        End If

        Dim numberString As String

        ' if number fits completely into the allowed digits then just display it 
        If logValue >= 0 AndAlso _
            Math.Abs(number) >= 0 AndAlso _
            Math.Abs(number) <= Math.Pow(10, numberOfDigits) Then
            ' Same fixed-notation rule as FormatToSignificantDigits. For example, 123.456 with 4
            ' digits prints "123.5".
            If numberOfDigits <= logValue + 1 Then
                formatString = "0"
            Else
                formatString = "0." & New String("0"c, numberOfDigits - logValue - 1)
            End If
            numberString = number.ToString(formatString, numberFormatInfo)
            If removeEndingZeros Then
                numberString = ZapEndingZeros(numberString, numberFormatInfo)
            End If
            FormatToEngineeringFormat = numberString
        ElseIf logValue < 0 AndAlso _
               logValue >= -1 Then
            ' Only values from 0.1 to just below 1 stay in fixed notation here. Smaller values go
            ' to engineering form.
            formatString = "0." & New String("0"c, (-logValue) + numberOfDigits - 1)
            numberString = number.ToString(formatString, numberFormatInfo)
            If removeEndingZeros Then
                numberString = ZapEndingZeros(numberString, numberFormatInfo)
            End If
            FormatToEngineeringFormat = numberString
        Else
            ' all other numbers are formatted in scientific engineering way, the exponent has to be a multiple of 3
            Dim modOfLogValue As Integer = logValue Mod 3
            ' Mod keeps the sign of a negative log, so the exponent is moved down to the next
            ' multiple of 3. For 0.000047 the log is -5, -5 Mod 3 is -2 and becomes 1, and the
            ' exponent becomes -6.
            If modOfLogValue < 0 Then modOfLogValue += 3
            logValue = logValue - modOfLogValue
            ' The mantissa then falls between 1 and 999. In that example it is 47, which has 2
            ' integer digits.
            Dim numberMantissa As Double = number * Math.Pow(10, -logValue)
            Dim numberMantissaLength As Integer = CInt(Int(Math.Log10(Math.Abs(numberMantissa)))) + 1
            ' The integer digits plus decimals add up to numberOfDigits, so 47 with 3 digits uses
            ' "00.0" and prints "47.0".
            formatString = New String("0"c, Math.Max(1, numberMantissaLength)) & _
                           "." & New String("0"c, Math.Max(0, numberOfDigits - numberMantissaLength))
            numberString = numberMantissa.ToString(formatString, numberFormatInfo)
            If removeEndingZeros Then
                numberString = ZapEndingZeros(numberString, numberFormatInfo)
            End If
            ' Zeros were trimmed before the exponent is appended, so the exponent is never
            ' touched. Only non-negative exponents get an explicit "+", giving results such as
            ' "47.0E-6" and "123.5E+3".
            Dim result As New System.Text.StringBuilder(numberString, 32)
            result.Append("E"c)
            If logValue >= 0 Then result.Append("+"c)
            result.Append(logValue.ToString("0"))
            FormatToEngineeringFormat = result.ToString()
        End If
    End Function

    ''' <summary>
    ''' Removes trailing zeros and then a bare separator, so "2.50" becomes "2.5" and "3.0" becomes
    ''' "3". Strings with no separator, or with the separator first, are returned unchanged.
    ''' </summary>
    Private Shared Function ZapEndingZeros(ByVal numberString As String, ByVal numberFormatInfo As Globalization.NumberFormatInfo) As String
        If numberString.IndexOf(numberFormatInfo.NumberDecimalSeparator) > 0 Then
            Do While numberString.EndsWith("0")
                numberString = numberString.Substring(0, numberString.Length - 1)
            Loop
            If numberString.EndsWith(numberFormatInfo.NumberDecimalSeparator) Then
                numberString = numberString.Substring(0, numberString.Length - 1)
            End If
        End If
        ZapEndingZeros = numberString
    End Function

End Class
#End If
