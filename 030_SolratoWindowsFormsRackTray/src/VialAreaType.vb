''' <summary>
''' Which area of a vial is meant: the vial, its selection or its focus.
''' </summary>
Friend Enum VialAreaType
   Vial
   Selection
   Focus
End Enum
