' Checks that the exponent is taken after rounding: 999999 at 3 significant digits carries to
' 1.00E+6, and FormatToMaxDigits drops trailing zeros, so -0.00099999 gives -1E-3.
Imports System.Globalization
Imports Solrato.Data.ControlDataManagement

Public Class NumberFormatterTests

    <Fact>
    Public Sub ScientificExponentFollowsRoundingThatCarries()
        Dim nfi As NumberFormatInfo = CultureInfo.InvariantCulture.NumberFormat
        Assert.Equal("1.00E+6", NumberFormatter.FormatToSignificantDigits(999999, 3, nfi))
        Assert.Equal("1.00E+4", NumberFormatter.FormatToSignificantDigits(9999.9, 3, nfi))
        Assert.Equal("1.3E+4", NumberFormatter.FormatToSignificantDigits(13356.7, 2, nfi))
        Assert.Equal("-1E-3", NumberFormatter.FormatToMaxDigits(-0.00099999, 3, nfi))
    End Sub

End Class
