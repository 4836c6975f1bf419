''' <summary>
''' Wraps an IHAconfigReader supplied through the Friend constructor and forwards both GetFactor
''' overloads to it unchanged, returning its string result, so what an unknown key yields depends
''' entirely on the wrapped reader.
''' </summary>
Public Class HAConfigReader

    Private _haConfigReaderReference As IHAconfigReader

    Friend Sub New(ByVal haConfigReaderReference As IHAconfigReader)
        _haConfigReaderReference = haConfigReaderReference
    End Sub


    Public Function GetFactor(ByVal spotsFromWall As String) As String

        Return _haConfigReaderReference.GetFactor(spotsFromWall)

    End Function

    Public Function GetFactor(ByVal temp As Integer, _
                              ByVal buffer As String, _
                              ByVal solution As String, _
                              ByVal spotsFromWall As String) As String

        Return _haConfigReaderReference.GetFactor(temp, buffer, solution, spotsFromWall)

    End Function


End Class
