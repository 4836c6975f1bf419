''' <summary>
''' Selects raw or normalized read output, stored as codes zero and one.
''' </summary>
Public Enum ReadFormat
    Raw = 0
    Normalized = 1
End Enum
