Imports System.Text.RegularExpressions

''' <summary>
''' Shared constants and helpers of the rack drawing: angles of circular racks are in degrees,
''' clockwise from three o'clock (the GDI+ convention), and a rack file gives them multiplied by
''' ANGLE_FACTOR.
''' </summary>
Friend Module RackGraphics

   Friend Const ANGLE_FACTOR As Single = 100.0F
   ''' <summary>Twelve o'clock: a vial or label at this angle is drawn upright.</summary>
   Friend Const ANGLE_OFFSET As Single = 270.0F

   ''' <summary>
   ''' A colour of a rack file: a known colour name (Red, LightGray) or hexadecimal RRGGBB.
   ''' </summary>
   Friend Function GetColorValue(ByVal value As String) As Color
      value = value.Trim()
      If Regex.IsMatch(value, "^#?[0-9A-Fa-f]{6}$") Then
         Return Color.FromArgb(&HFF000000 Or Convert.ToInt32(value.TrimStart("#"c), 16))
      End If
      Dim known As Color = Color.FromName(value)
      If Not known.IsKnownColor Then
         Throw New RackTrayException(RackTrayExceptionType.InvalidColorInRackFile, value)
      End If
      Return known
   End Function

   ''' <summary>
   ''' Moves each colour channel towards white by the factor (0 to 1), or towards black for a
   ''' negative factor.
   ''' </summary>
   Friend Function AdjustColorBrightness(ByVal color As Color, ByVal factor As Single) As Color
      Dim adjust = Function(channel As Integer) CInt(If(factor >= 0, channel + (255 - channel) * factor, channel * (1 + factor)))
      Return Color.FromArgb(color.A, adjust(color.R), adjust(color.G), adjust(color.B))
   End Function

   ''' <summary>
   ''' The blank-separated arguments of a rack file line; an argument in double quotes may hold
   ''' blanks.
   ''' </summary>
   Friend Function SplitArguments(ByVal line As String) As String()
      Dim arguments As New List(Of String)
      For Each m As Match In Regex.Matches(line, """(?<Argument>[^""]*)""|(?<Argument>\S+)")
         arguments.Add(m.Groups("Argument").Value)
      Next
      Return arguments.ToArray()
   End Function

   ''' <summary>
   ''' Splits the free options that follow the numbers of a graphics line: C&lt;colour&gt;, F (filled),
   ''' W&lt;width&gt; and T (drawn on top of the vials).
   ''' </summary>
   Friend Sub ParseGraphicOptions(ByVal options As String, ByVal graphic As GraphicBase, ByVal errorType As RackTrayExceptionType, ByVal line As String)
      For Each part As String In options.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
         Select Case Char.ToUpper(part.Chars(0))
            Case "C"c : graphic._color = GetColorValue(part.Substring(1))
            Case "F"c : graphic._filled = True
            Case "W"c : graphic._width = CInt(part.Substring(1))
            Case "T"c : graphic._drawOnTopOfVials = True
            Case Else : Throw New RackTrayException(errorType, line)
         End Select
      Next
   End Sub

End Module

''' <summary>
''' A drawing element of the [GRAPHICS] section of a rack file, in hundredths of a millimetre
''' relative to the rack origo.
''' </summary>
Friend MustInherit Class GraphicBase

   Friend _drawOnTopOfVials As Boolean
   Friend _color As Color = Color.Black
   Friend _filled As Boolean
   Friend _width As Integer = 1

   Public ReadOnly Property DrawOnTopOfVials() As Boolean
      Get
         Return _drawOnTopOfVials
      End Get
   End Property

   Public MustOverride Sub Draw(ByVal scale As Scale)

End Class

''' <summary>A box: "B left top right bottom [options]".</summary>
Friend Class GraphicRectangle
   Inherits GraphicBase

   Protected _rectangle As Rectangle

   Public Sub New(ByVal line As String)
      Dim m As Match = Regex.Match(line, "^(-?\d+)\s+(-?\d+)\s+(-?\d+)\s+(-?\d+)(.*)$")
      If Not m.Success Then
         Throw New RackTrayException(RackTrayExceptionType.BoxParameterErrorInRackFile, line)
      End If
      Dim l As Integer = CInt(m.Groups(1).Value)
      Dim t As Integer = CInt(m.Groups(2).Value)
      _rectangle = Rectangle.FromLTRB(l, t, CInt(m.Groups(3).Value), CInt(m.Groups(4).Value))
      ParseGraphicOptions(m.Groups(5).Value, Me, RackTrayExceptionType.InvalidBoxOptionInRackFile, line)
   End Sub

   Public Overrides Sub Draw(ByVal scale As Scale)
      Dim pixels As Rectangle = scale.CentiMillimeter2Pixels(_rectangle)
      If _filled Then
         Using brush As New SolidBrush(_color)
            FillShape(scale.g, brush, pixels)
         End Using
      Else
         Using pen As New Pen(_color, _width)
            DrawShape(scale.g, pen, pixels)
         End Using
      End If
   End Sub

   Protected Overridable Sub FillShape(ByVal g As Graphics, ByVal brush As Brush, ByVal pixels As Rectangle)
      g.FillRectangle(brush, pixels)
   End Sub

   Protected Overridable Sub DrawShape(ByVal g As Graphics, ByVal pen As Pen, ByVal pixels As Rectangle)
      g.DrawRectangle(pen, pixels)
   End Sub

End Class

''' <summary>An ellipse inside a box: "E left top right bottom [options]".</summary>
Friend Class GraphicEllipse
   Inherits GraphicRectangle

   Public Sub New(ByVal line As String)
      MyBase.New(line)
   End Sub

   Protected Overrides Sub FillShape(ByVal g As Graphics, ByVal brush As Brush, ByVal pixels As Rectangle)
      g.FillEllipse(brush, pixels)
   End Sub

   Protected Overrides Sub DrawShape(ByVal g As Graphics, ByVal pen As Pen, ByVal pixels As Rectangle)
      g.DrawEllipse(pen, pixels)
   End Sub

End Class

''' <summary>
''' An arc around the rack origo: "CL fromAngle toAngle radius [options]", angles times ANGLE_FACTOR.
''' </summary>
Friend Class CircularGraphicLine
   Inherits GraphicBase

   Private _fromAngle As Single
   Private _toAngle As Single
   Private _radius As Integer

   Public Sub New(ByVal line As String)
      Dim m As Match = Regex.Match(line, "^(-?\d+)\s+(-?\d+)\s+(\d+)(.*)$")
      If Not m.Success Then
         Throw New RackTrayException(RackTrayExceptionType.CircularLineParameterErrorInRackFile, line)
      End If
      _fromAngle = CInt(m.Groups(1).Value) / ANGLE_FACTOR
      _toAngle = CInt(m.Groups(2).Value) / ANGLE_FACTOR
      _radius = CInt(m.Groups(3).Value)
      ParseGraphicOptions(m.Groups(4).Value, Me, RackTrayExceptionType.CircularLineParameterErrorInRackFile, line)
   End Sub

   Public Overrides Sub Draw(ByVal scale As Scale)
      Dim pixels As Rectangle = scale.CentiMillimeter2Pixels(New Rectangle(-_radius, -_radius, 2 * _radius, 2 * _radius))
      If pixels.Width <= 0 Then Return
      Using pen As New Pen(_color, _width)
         scale.g.DrawArc(pen, pixels, _fromAngle, _toAngle - _fromAngle)
      End Using
   End Sub

End Class

''' <summary>
''' A text on the circle around the rack origo, turned to face outwards:
''' "CT text angle radius height [options]", the angle times ANGLE_FACTOR.
''' </summary>
Friend Class CircularGraphicText
   Inherits GraphicBase

   Private _text As String
   Private _angle As Single
   Private _radius As Integer
   Private _height As Integer

   Public Sub New(ByVal line As String)
      Dim m As Match = Regex.Match(line, "^(?("")""(?<Text>[^""]+)""|(?<Text>\S+))\s+(?<Angle>-?\d+)\s+(?<Radius>\d+)\s+(?<Height>\d+)(?<Options>.*)$")
      If Not m.Success Then
         Throw New RackTrayException(RackTrayExceptionType.CircularTextParameterErrorInRackFile, line)
      End If
      _text = m.Groups("Text").Value
      _angle = CInt(m.Groups("Angle").Value) / ANGLE_FACTOR
      _radius = CInt(m.Groups("Radius").Value)
      _height = CInt(m.Groups("Height").Value)
      ParseGraphicOptions(m.Groups("Options").Value, Me, RackTrayExceptionType.CircularTextParameterErrorInRackFile, line)
   End Sub

   Public Overrides Sub Draw(ByVal scale As Scale)
      Dim radians As Double = _angle * Math.PI / 180
      Dim center As Point = scale.CentiMillimeter2Pixels(CInt(_radius * Math.Cos(radians)), CInt(_radius * Math.Sin(radians)))
      Dim height As Integer = Math.Max(1, scale.CentiMillimeter2Pixels(_height))
      Dim state As Drawing2D.GraphicsState = scale.g.Save()
      Try
         scale.g.TranslateTransform(center.X, center.Y)
         scale.g.RotateTransform(_angle - ANGLE_OFFSET)
         Using font As New Font("Arial", height, GraphicsUnit.Pixel), brush As New SolidBrush(_color), format As New StringFormat()
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            scale.g.DrawString(_text, font, brush, 0, 0, format)
         End Using
      Finally
         scale.g.Restore(state)
      End Try
   End Sub

End Class

''' <summary>
''' The position of a vial or label on a circular rack: an angle in degrees and a radius from
''' the rack origo, each stepped by the vial index (X steps the angle, Y the radius).
''' </summary>
Friend Class CircularPositionAnchor
   Inherits PositionAnchor

   Private _angle As Single
   Private _deltaAngle As Single

   Public Sub New(ByVal angle As Single, ByVal deltaAngle As Single, ByVal radius As Integer, ByVal deltaRadius As Integer, ByVal rack As Rack)
      MyBase.New(0, radius, 0, deltaRadius, rack)
      _angle = angle
      _deltaAngle = deltaAngle
   End Sub

   Public Function GetAngle(ByVal index As Point) As Single
      Return _angle + index.X * _deltaAngle
   End Function

   Private Function GetRadius(ByVal index As Point) As Integer
      Return _y + index.Y * _deltaY
   End Function

   Public Overrides Function GetX(ByVal index As Point) As Integer
      Return _rack.XOrigo + CInt(GetRadius(index) * Math.Cos(GetAngle(index) * Math.PI / 180))
   End Function

   Public Overrides Function GetY(ByVal index As Point) As Integer
      Return _rack.YOrigo + CInt(GetRadius(index) * Math.Sin(GetAngle(index) * Math.PI / 180))
   End Function

   Public Overrides Function GetPixelPosition(ByVal scale As Scale, ByVal index As Point) As Point
      Return scale.CentiMillimeter2Pixels(GetX(index), GetY(index))
   End Function

   Public Overrides Function Clone() As PositionAnchor
      Return New CircularPositionAnchor(_angle, _deltaAngle, _y, _deltaY, _rack)
   End Function

End Class
