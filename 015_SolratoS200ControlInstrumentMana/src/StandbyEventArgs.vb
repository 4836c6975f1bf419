''' <summary>
''' Reports a standby state together with a time value in seconds; both are fixed at construction.
''' </summary>
Public Class StandbyEventArgs
    Inherits EventArgs

    Private _state As StandbyState
    Private _timeLeft As Integer

    ''' <summary>
    ''' Exposes the constructor's timeLeft argument under this name.
    ''' </summary>
    Public ReadOnly Property TimeInSeconds() As Integer
        Get
            Return _timeLeft
        End Get
    End Property

    Public ReadOnly Property StandbyState() As StandbyState
        Get
            Return _state
        End Get
    End Property

    Public Sub New(ByVal state As StandbyState, ByVal timeLeft As Integer)
        _state = state
        _timeLeft = timeLeft
    End Sub

End Class
