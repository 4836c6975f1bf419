''' <summary>
''' Names the states a published procedure version can take; None, being first, is the zero default.
''' </summary>
Public Enum PublishedProcedureVersionStatus
    None
    Active
    Inactive
    Approved
    Canceled
End Enum
