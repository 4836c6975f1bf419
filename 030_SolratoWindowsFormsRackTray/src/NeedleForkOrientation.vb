''' <summary>
''' Two orientations for a needle fork: horizontal or vertical.
''' </summary>
Public Enum NeedleForkOrientation
   Horizontal
   Vertical
End Enum
