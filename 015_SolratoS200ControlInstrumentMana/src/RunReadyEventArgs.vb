''' <summary>
''' Tells handlers, through a read-only flag set at construction, whether the run that ended was
''' aborted.
''' </summary>
Public Class RunReadyEventArgs
    Inherits EventArgs

    Private _aborted As Boolean

    Public ReadOnly Property Aborted() As Boolean
        Get
            Return _aborted
        End Get
    End Property

    Public Sub New(ByVal aborted As Boolean)
        _aborted = aborted
    End Sub

End Class
