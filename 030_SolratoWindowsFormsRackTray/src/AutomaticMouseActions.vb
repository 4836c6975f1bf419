''' <summary>
''' Mouse actions on a vial: selecting it, starting a drag, dropping it.
''' </summary>
Public Enum AutomaticMouseActions
   SelectVial
   VialBeginDrag
   VialDrop
End Enum
