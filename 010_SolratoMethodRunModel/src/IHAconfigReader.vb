''' <summary>
''' Returns a factor as a string, looked up from string and integer keys.
''' </summary>
Public Interface IHAconfigReader
    Function GetFactor(ByVal spotsFromWall As String) As String
    Function GetFactor(ByVal temp As Integer, ByVal buffer As String, ByVal solution As String, ByVal spotsFromWall As String) As String
End Interface
