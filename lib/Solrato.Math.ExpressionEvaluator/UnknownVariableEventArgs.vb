''' <summary>
''' Raised for a variable that has no value. A handler that sets ReturnValue gives the variable
''' that value for the evaluation.
''' </summary>
Public Class UnknownVariableEventArgs
    Inherits EventArgs

    Private _name As String
    Private _returnValue As Token

    Friend Sub New(ByVal name As String)
        _name = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public Property ReturnValue() As Token
        Get
            Return _returnValue
        End Get
        Set(ByVal value As Token)
            _returnValue = value
        End Set
    End Property

End Class
