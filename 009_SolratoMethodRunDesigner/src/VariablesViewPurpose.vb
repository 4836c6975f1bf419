''' <summary>
''' Fixes Development at zero and RunSetup at one, so reordering members leaves their values
''' unchanged.
''' </summary>
Public Enum VariablesViewPurpose
    Development = 0
    RunSetup = 1
End Enum
