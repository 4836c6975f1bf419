''' <summary>
''' Six fetch states with fixed codes; two name failure outcomes.
''' </summary>
Public Enum FetchState
    OffLine = 0
    Initiate = 1
    Working = 2
    Finished = 3
    InitiatingFailed = 4
    InstrumentError = 5
End Enum
