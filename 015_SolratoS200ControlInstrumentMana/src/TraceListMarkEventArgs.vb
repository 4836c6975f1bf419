''' <summary>
''' Identifies a trace line by an integer together with a TraceMarkType, whereas
''' TraceListAddEventArgs carries the line text itself.
''' </summary>
Public Class TraceListMarkEventArgs
    Inherits EventArgs

    Private _markLine As Integer
    Private _markType As TraceMarkType

    Public ReadOnly Property MarkLine() As Integer
        Get
            Return _markLine
        End Get
    End Property

    Public ReadOnly Property MarkType() As TraceMarkType
        Get
            Return _markType
        End Get
    End Property

    Public Sub New(ByVal markLine As Integer, ByVal markType As TraceMarkType)
        _markLine = markLine
        _markType = markType
    End Sub

End Class
