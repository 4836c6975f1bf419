''' <summary>
''' Carries a message template string to handlers; it is set once and read-only.
''' </summary>
Public Class ShowMessageEventArgs
    Inherits EventArgs

    Private _template As String

    Public ReadOnly Property Template() As String
        Get
            Return _template
        End Get
    End Property

    Public Sub New(ByVal template As String)
        _template = template
    End Sub

End Class
