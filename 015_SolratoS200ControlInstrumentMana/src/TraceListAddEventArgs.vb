''' <summary>
''' Carries a text line and a TraceMarkType; unlike TraceListMarkEventArgs, the line here is the
''' text itself rather than an integer.
''' </summary>
Public Class TraceListAddEventArgs
    Inherits EventArgs

    Private _markLine As String
    Private _markType As TraceMarkType

    Public ReadOnly Property Line() As String
        Get
            Return _markLine
        End Get
    End Property

    Public ReadOnly Property MarkType() As TraceMarkType
        Get
            Return _markType
        End Get
    End Property

    Public Sub New(ByVal line As String, ByVal markType As TraceMarkType)
        _markLine = line
        _markType = markType
    End Sub

End Class
