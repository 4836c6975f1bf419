''' <summary>
''' Chooses between two initialisation modes, stored as codes zero and one.
''' </summary>
Public Enum InitMode
    DipMode = 0
    DetectorMode = 1
End Enum
