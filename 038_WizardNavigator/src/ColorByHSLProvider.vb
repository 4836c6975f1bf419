''' <summary>
''' Provides colors given either an Hue (0 to 240) or H, L and S values. This
''' class uses the same scale as the windows desktop color settings.
''' </summary>
Public NotInheritable Class ColorByHSLProvider

    ''' <summary>
    ''' Only shared members are offered, so no instances are created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Determines the color given a Hue 0 - 240 as derived from Hue, Sat and Lum 
    ''' values found in user desktop files. This differs, in that it maps Hue to the OS's
    ''' max Hue of 240, not 360. Lum also maps to 240.
    ''' </summary>
    ''' <param name="hue">Hue value from the user control panel displaydesktop files</param>
    ''' <returns>An approxmation of the color indicated by the control panel Hue.</returns>
    Public Shared Function GetColorByHueWinDesktop(ByVal hue As Integer) As Color
        ' Values outside 0 to 240 throw. Hue 240 gives the same pure red as hue 0, so the scale
        ' wraps.
        If hue > 240 Or hue < 0 Then Throw New Exception("Hue must be >= 0 and <= 240")
        Dim theRed As Integer = 0
        Dim theGreen As Integer = 0
        Dim theBlue As Integer = 0

        ' 6.375 is 255 / 40, so each 40-unit hue band ramps one channel from 0 to 255. For
        ' example, hue 20 gives green 20 * 6.375 = 127.5, which is stored as 128 when assigned to
        ' an Integer.
        Dim msdnHueToColorFactor As Double = 6.375
        If (hue <= 40) Then

            Dim mincrement As Integer

            theRed = 255
            theBlue = 0
            mincrement = hue * msdnHueToColorFactor / 1
            theGreen = mincrement
        ElseIf (hue > 40 And hue <= 80) Then

            Dim mincrement As Integer

            theGreen = 255
            theBlue = 0
            mincrement = (80 - hue) * msdnHueToColorFactor / 1
            theRed = mincrement
        ElseIf (hue > 80 And hue <= 120) Then

            Dim mincrement As Integer

            theGreen = 255
            theRed = 0
            mincrement = (hue - 80) * msdnHueToColorFactor / 1
            theBlue = mincrement
        ElseIf (hue > 120 And hue <= 160) Then

            Dim mincrement As Integer

            theBlue = 255
            theRed = 0
            mincrement = (160 - hue) * msdnHueToColorFactor / 1
            theGreen = mincrement
        ElseIf (hue > 160 And hue <= 200) Then

            Dim mincrement As Integer

            theBlue = 255
            theGreen = 0

            mincrement = (hue - 160) * msdnHueToColorFactor / 1
            theRed = mincrement
        ElseIf (hue > 200 And hue <= 240) Then

            Dim mincrement As Integer

            theRed = 255
            theGreen = 0
            mincrement = (240 - hue) * msdnHueToColorFactor / 1
            theBlue = mincrement
        End If

        Return Color.FromArgb(theRed, theGreen, theBlue)
    End Function

    ''' <summary>
    ''' Returns a color given HSL values. 
    ''' When out of range values are allowed they are clamped to their respective limits,
    ''' otherwise an exception is raised.
    ''' </summary>
    ''' <param name="hue">Hue in the range 0 to 360</param>
    ''' <param name="sat">Saturation 0 to 1</param>
    ''' <param name="lum">Luminance 0 to 1</param>
    ''' <param name="allowOutOfRange">True to clamp out of range values instead of raising an exception.</param>
    ''' <returns>Corresponding color for the given HSL values.</returns>
    Public Shared Function GetColorByHSLProgramatic(ByVal hue As Single, ByVal sat As Double, ByVal lum As Double, ByVal allowOutOfRange As Boolean) As Color
        ' Without clamping, any value outside its range throws before conversion.
        If allowOutOfRange = False Then
            If hue > 360 Or hue < 0 Then Throw New Exception("Hue must be >= 0 and <= 360")
            If sat > 1 Or sat < 0 Then Throw New Exception("Sat must be >= 0 and <= 1")
            If lum > 1 Or lum < 0 Then Throw New Exception("Lum must be >= 0 and <= 1")
        End If

        'clamp the variables to fit into range
        If allowOutOfRange = True Then
            If hue > 360 Then hue = 360
            If hue < 0 Then hue = 0
            If sat > 1 Then sat = 1
            If sat < 0 Then sat = 0
            If lum > 1 Then lum = 1
            If lum < 0 Then lum = 0
        End If

        ' Hue is scaled by 2/3 so that 360 maps to 240, and sat and lum are scaled by 240. For
        ' example, (180, 0.5, 0.5) becomes (120, 120, 120). Each product is rounded to an Integer
        ' when passed.
        Return ColorByHSLProvider.GetColorByHSLumWinDesktop(hue * (2 / 3), sat * 240, lum * 240)
    End Function


    ''' <param name="hue">heu in degrees 0-240 as per OS</param>
    ''' <param name="sat">Saturation. Range 0 t 240 as per OS</param>
    ''' <param name="lum">Luminance. Range 0 to 240 as per OS</param>
    ''' <returns>Colour corresponding to HSLum combination.</returns>
    Public Shared Function GetColorByHSLumWinDesktop(ByVal hue As Integer, ByVal sat As Integer, ByVal lum As Integer) As Color

        ' These are the same checks that GetColorByHueWinDesktop applies to hue, extended to sat
        ' and lum.
        If hue > 240 Or hue < 0 Then Throw New Exception("Hue must be >= 0 and <= 240")
        If sat > 240 Or sat < 0 Then Throw New Exception("Sat must be >= 0 and <= 240")
        If lum > 240 Or lum < 0 Then Throw New Exception("Lum must be >= 0 and <= 240")

        Dim colr As Color = GetColorByHueWinDesktop(hue)

        Dim theRed As Integer = colr.R
        Dim theGreen As Integer = colr.G
        Dim theBlue As Integer = colr.B

        'now alter to match luminosity 
        Dim fmdigit As Double = lum / 120 - 1
        ' fmdigit runs from -1 at lum 0 to 1 at lum 240. Lum 120 keeps the pure hue, higher values
        ' move channels toward 255, and lower values move them toward 0, so each channel stays
        ' within 0 to 255. For example, lum 180 gives fmdigit 0.5, so a channel at 0 becomes 128.
        If lum >= 120 Then
            theRed += CInt(fmdigit * (255 - theRed) / 1)
            theGreen += CInt(fmdigit * (255 - theGreen) / 1)
            theBlue += CInt(fmdigit * (255 - theBlue) / 1)
        Else
            theRed += CInt(fmdigit * theRed / 1)
            theGreen += CInt(fmdigit * theGreen / 1)
            theBlue += CInt(fmdigit * theBlue / 1)
        End If

        'alter to match saturation
        Dim mrange As Double = (lum / 240) * 255
        Dim msat As Double = 1 - (sat / 240)

        ' Each channel moves toward the grey level mrange by the fraction msat. Sat 240 leaves the
        ' colour unchanged, and sat 0 brings every channel to about lum * 255 / 240.
        theRed += CInt((mrange - theRed) * msat / 1)
        theGreen += CInt((mrange - theGreen) * msat / 1)
        theBlue += CInt((mrange - theBlue) * msat / 1)
        Return Color.FromArgb(theRed, theGreen, theBlue)


    End Function
End Class
