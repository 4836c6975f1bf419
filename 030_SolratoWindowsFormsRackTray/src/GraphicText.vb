' Parses one text entry of a rack file and later draws it as a bitmap fitted to a rectangle or
' parallelogram. The constructor matches the line with a regular expression. Four numbers give an
' axis-aligned box; six numbers give three corner points, allowing rotated or skewed text.
' Positions and sizes are kept in centimillimeters. Draw converts them to pixels through Scale,
' renders the text into a bitmap of that size, and maps the bitmap onto the three corners.
Imports System.Text.RegularExpressions

Friend Class GraphicText
   Inherits Solrato.Windows.Forms.RackTray.GraphicBase

#Region "Private fields"

   Private _text As String
   Private _fontName As String
   Private _fontStyle As FontStyle
   ''' <summary>
   ''' Corners in the order upper-left, upper-right, lower-left, which is the three-point form
   ''' Graphics.DrawImage expects.
   ''' </summary>
   Private _points(2) As Point
   Private _size As Size
   Private _color As Color

#End Region

   Public Sub New(ByVal line As String)
      ' Text and font may be quoted to hold spaces. Style is an optional run of b, i and u
      ' letters. Any text after the coordinates is captured as Options.
      Dim m As Match = Regex.Match(line, "(?i)(?("")""(?<Text>[^\""]+)""|(?<Text>\S+))\s+(?("")""(?<Font>[^\""]+)""|(?<Font>\w+))\s+(?([biu]+)(?<Style>[biu]*)\s+|)(?<Left>-*\d+)\s+(?<Top>-*\d+)\s+(?<Right>-*\d+)\s+(?<Bottom>-*\d+)(?(\s+-*\d+\s+-*\d+)\s+(?<X2>-*\d+)\s+(?<Y2>-*\d+)|)(?<Options>.*)")
      If Not m.Success Then
         ' The original line is reported with its "T" prefix restored.
         Throw New RackTrayException(RackTrayExceptionType.TextParameterErrorInRackFile, "T" & line)
      End If

      Dim l As Integer
      Dim t As Integer
      Dim r As Integer
      Dim b As Integer

      Try
         _text = m.Groups("Text").Value
         _fontName = m.Groups("Font").Value
         _fontStyle = FontStyle.Regular
         Dim style As String = m.Groups("Style").Value
         If style.IndexOfAny("bB".ToCharArray()) >= 0 Then
            _fontStyle = _fontStyle Or FontStyle.Bold
         End If
         If style.IndexOfAny("iI".ToCharArray()) >= 0 Then
            _fontStyle = _fontStyle Or FontStyle.Italic
         End If
         If style.IndexOfAny("uU".ToCharArray()) >= 0 Then
            _fontStyle = _fontStyle Or FontStyle.Underline
         End If
         l = CInt(m.Groups("Left").Value)
         t = CInt(m.Groups("Top").Value)
         r = CInt(m.Groups("Right").Value)
         b = CInt(m.Groups("Bottom").Value)
         If m.Groups("X2").Value <> "" Then
            Dim x2 As Integer = CInt(m.Groups("X2").Value)
            Dim y2 As Integer = CInt(m.Groups("Y2").Value)
            _points(0).X = l
            _points(0).Y = t
            _points(1).X = r
            _points(1).Y = b
            _points(2).X = x2
            _points(2).Y = y2
            ' With three points, height is the distance from the first to the third point and
            ' width the distance from the first to the second; for example (0,0) to (300,400)
            ' gives 500.
            _size.Height = CInt(Math.Sqrt(Math.Pow(_points(0).Y - _points(2).Y, 2) + Math.Pow(_points(0).X - _points(2).X, 2)))
            _size.Width = CInt(Math.Sqrt(Math.Pow(_points(0).Y - _points(1).Y, 2) + Math.Pow(_points(0).X - _points(1).X, 2)))
         Else
            _points(0).X = l
            _points(0).Y = t
            _points(1).X = r
            _points(1).Y = t
            _points(2).X = l
            _points(2).Y = b
            ' The box edges are inclusive, so left 100 and right 199 give a width of 100.
            _size.Height = b - t + 1
            _size.Width = r - l + 1
         End If
         _color = Color.Black

         Dim options As String = m.Groups("Options").Value.Trim
         If options <> "" Then
            Dim parts As String() = options.Split(" "c)
            Dim part As String
            For Each part In parts
               ' An empty part, from two spaces in a row, makes Chars(0) throw. That error is
               ' caught below and rethrown as a text parameter error.
               Select Case Char.ToUpper(part.Chars(0))
                  Case "C"c
                     _color = GetColorValue(part.Substring(1))
                  Case "T"c
                     _drawOnTopOfVials = True
                  Case Else
                     ' Any option letter other than C or T ends up here. Because this is inside
                     ' the Try, the catch below wraps it again as TextParameterErrorInRackFile.
                     Throw New RackTrayException(RackTrayExceptionType.InvalidColorInRackFile, "T" & line)
               End Select
            Next
         End If
      Catch error_ As Exception
         Throw New RackTrayException(RackTrayExceptionType.TextParameterErrorInRackFile, error_)
      End Try
   End Sub

   Private Shared Function CreateTextBitmap(ByVal g As Graphics, ByVal text As String, ByVal fontName As String, ByVal fontStyle As FontStyle, ByVal color As Color, ByVal wantedSize As Size) As Bitmap
      ' The font's em height is set to the full target pixel height; the scale transform below
      ' then corrects for the measured extent.
      Dim font As New Font(fontName, wantedSize.Height, fontStyle, GraphicsUnit.Pixel)
      Dim sizeF As SizeF = g.MeasureString(text, font)
      Dim b As New Bitmap(wantedSize.Width, wantedSize.Height, g)
      Dim gb As Graphics = Graphics.FromImage(b)

      gb.FillRectangle(Brushes.LightGray, 0, 0, wantedSize.Width, wantedSize.Height)

      ' Stretches the measured string to fill the bitmap exactly; for example a wanted size of
      ' 200x40 and a measured size of 100x50 give factors of 2 and 0.8.
      gb.ScaleTransform(wantedSize.Width / sizeF.Width, wantedSize.Height / sizeF.Height)
      Dim br As New SolidBrush(color)
      gb.DrawString(text, font, br, 0, 0)
      br.Dispose()

      gb.Dispose()

      ' The light gray fill becomes transparent, so only the glyphs cover what lies beneath.
      b.MakeTransparent(Color.LightGray)

      font.Dispose()

      Return b
   End Function

   Public Overrides Sub Draw(ByVal scale As Scale)
      Dim pixelPoints(2) As Point
      Dim pixelSize As Size
      For i As Integer = 0 To 2
         pixelPoints(i) = scale.CentiMillimeter2Pixels(_points(i))
      Next
      pixelSize.Width = scale.CentiMillimeter2Pixels(_size.Width)
      pixelSize.Height = scale.CentiMillimeter2Pixels(_size.Height)

      Dim b As Bitmap = CreateTextBitmap(scale.g, _text, _fontName, _fontStyle, _color, pixelSize)

      ' Drawing onto three points lets GDI+ rotate or skew the bitmap to match the parsed corners.
      scale.g.DrawImage(b, pixelPoints)
      b.Dispose()
   End Sub

End Class
