''' <summary>
''' Marker shapes for VialMarker.Draw; None draws no lines, only an image or text.
''' </summary>
Public Enum VialMarkerStyles
   None
   X
   Dash
   Bar
   SlantUp
   SlantDown
End Enum
