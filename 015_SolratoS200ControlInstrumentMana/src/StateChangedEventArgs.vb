''' <summary>
''' Names the StateId that changed; only this assembly can create it, because the constructor is
''' Friend.
''' </summary>
Public Class StateChangedEventArgs
    Inherits EventArgs

    Private _changedState As StateId

    Public ReadOnly Property ChangedState() As StateId
        Get
            Return _changedState
        End Get
    End Property

    Friend Sub New(ByVal updatedState As StateId)
        _changedState = updatedState
    End Sub

End Class
