''' <summary>
''' Names the two published procedure version kinds, Publish being zero and Cancel one.
''' </summary>
Public Enum PublishedProcedureVersionType

    Publish
    Cancel

End Enum
