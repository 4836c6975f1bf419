''' <summary>
''' Computes grid positions relative to a rack's origin: the origin, plus a base offset, plus the
''' index times a per-step delta. For example, an origin X of 1000, an offset of 50, a delta of 900
''' and an index of 2 give 2850. GetX and GetY return centimillimeters. GetPixelPosition sends the
''' absolute base through Scale's axis-specific conversions but the steps through the plain length
''' conversion. Clone copies the offsets but keeps the same Rack reference, which can be replaced
''' through the settable Rack property.
''' </summary>
Friend Class PositionAnchor
   Inherits Object

#Region "Protected fields"

   Protected _x As Integer
   Protected _y As Integer
   Protected _deltaX As Integer
   Protected _deltaY As Integer
   Protected _rack As Rack

#End Region

#Region "Public properties"

   Public Property Rack() As Rack
      Get
         Return _rack
      End Get
      Set(ByVal value As Rack)
         _rack = value
      End Set
   End Property

#End Region

   Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal rack As Rack)
      MyBase.New()
      _x = x
      _y = y
      _deltaX = deltaX
      _deltaY = deltaY
      _rack = rack
   End Sub

   Public Overridable Function GetX(ByVal index As Point) As Integer
      Return _rack.XOrigo + _x + index.X * _deltaX
   End Function

   Public Overridable Function GetY(ByVal index As Point) As Integer
      Return _rack.YOrigo + _y + index.Y * _deltaY
   End Function

   Public Overridable Function GetPixelPosition(ByVal scale As Scale, ByVal index As Point) As Point
      Dim point_ As New Point
      point_.X = scale.CentiMillimeter2PixelsX(_rack.XOrigo + _x) + index.X * scale.CentiMillimeter2Pixels(_deltaX)
      point_.Y = scale.CentiMillimeter2PixelsY(_rack.YOrigo + _y) + index.Y * scale.CentiMillimeter2Pixels(_deltaY)
      Return point_
   End Function

   Public Overridable Function Clone() As PositionAnchor
      Return New PositionAnchor(_x, _y, _deltaX, _deltaY, _rack)
   End Function

End Class
