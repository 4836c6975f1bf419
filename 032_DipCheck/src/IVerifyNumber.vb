''' <summary>
''' Lets an implementer decide whether a given integer counts as selected.
''' </summary>
Public Interface IVerifyNumber
    Function IsSelectedNumber(ByVal number As Integer) As Boolean
End Interface
