''' <summary>
''' The parameters of a function call.
''' </summary>
Public Class TokenArray
    Inherits List(Of Token)

    ''' <summary>Adds the tokens of a non-generic collection, such as the values of a Hashtable.</summary>
    Public Overloads Sub AddRange(ByVal tokens As ICollection)
        For Each t As Token In tokens
            Add(t)
        Next
    End Sub

End Class
