''' <summary>
''' Mode chosen at startup; Undefined until OnProgramInitialize sets it.
''' </summary>
Public Enum ProgramModeType
    Undefined
    SampleInformation
    PositionInformaiton
End Enum
