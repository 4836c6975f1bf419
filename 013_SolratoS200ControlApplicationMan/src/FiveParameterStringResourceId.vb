''' <summary>
''' Friend identifiers for two string resources, numbered zero and one.
''' </summary>
Friend Enum FiveParameterStringResourceId
    UsedVialToolTip
    MixVialToolTip
End Enum
