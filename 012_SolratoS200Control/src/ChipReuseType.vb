''' <summary>
''' Two implicit values: FromResultFile is 0 and UsedInSystem is 1.
''' </summary>
Public Enum ChipReuseType
    FromResultFile
    UsedInSystem
End Enum
