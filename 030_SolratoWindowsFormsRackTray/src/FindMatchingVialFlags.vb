''' <summary>
''' Hints whether search input is probably a vial display name or a vial name.
''' </summary>
Public Enum FindMatchingVialFlags
   InputProbablyDisplayName = 1
   InputProbablyName = 2
End Enum
