''' <summary>
''' The variables of an evaluator, by name without regard to case.
''' </summary>
Public Class VariableTable

    Private _variables As New Dictionary(Of String, Token)(StringComparer.InvariantCultureIgnoreCase)

    Friend Sub New()
    End Sub

    ''' <summary>Returns False, and leaves value unchanged, when the variable does not exist.</summary>
    Public Function GetVariableValue(ByVal name As String, ByRef value As Token) As Boolean
        Dim found As Token = Nothing
        If Not _variables.TryGetValue(name, found) Then Return False
        value = found
        Return True
    End Function

    Public Sub SetVariableValue(ByVal name As String, ByVal value As Token)
        _variables(name) = value
    End Sub

    Public Sub SetVariableValue(ByVal name As String, ByVal value As Double)
        _variables(name) = New Token(value)
    End Sub

    Public Sub SetVariableValue(ByVal name As String, ByVal value As String)
        _variables(name) = New Token(value)
    End Sub

    Public Function ContainsVariable(ByVal name As String) As Boolean
        Return _variables.ContainsKey(name)
    End Function

    Public Sub RemoveVariable(ByVal name As String)
        _variables.Remove(name)
    End Sub

    ''' <summary>A copy of the names, so variables may be changed while it is enumerated.</summary>
    Public ReadOnly Property Names() As String()
        Get
            Return _variables.Keys.ToArray()
        End Get
    End Property

End Class
