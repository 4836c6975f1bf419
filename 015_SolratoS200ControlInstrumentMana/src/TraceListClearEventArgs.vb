''' <summary>
''' Carries no data; raising an event with it is the whole signal.
''' </summary>
Public Class TraceListClearEventArgs
    Inherits EventArgs

    Public Sub New()
    End Sub

End Class
