''' <summary>
''' Passes one trace text to handlers; the string is stored as given and cannot be changed.
''' </summary>
Public Class TraceEventArgs
    Inherits EventArgs

    Private _traceString As String

    Public ReadOnly Property TraceString() As String
        Get
            Return _traceString
        End Get
    End Property

    Public Sub New(ByVal traceString As String)
        _traceString = traceString
    End Sub

End Class
