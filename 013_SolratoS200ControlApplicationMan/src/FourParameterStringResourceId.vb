''' <summary>
''' Friend enum whose only member, dummy, has the value zero.
''' </summary>
Friend Enum FourParameterStringResourceId
    dummy
End Enum
