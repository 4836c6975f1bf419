''' <summary>
''' Hands handlers the Wait4TempCommand object it was given; the constructor is Friend, so only this
''' assembly can create it.
''' </summary>
Public Class Wait4TempEventArgs
    Inherits EventArgs

    Private _wait4TempCommand As Wait4TempCommand

    Public ReadOnly Property Wait4TempCommand() As Wait4TempCommand
        Get
            Return _wait4TempCommand
        End Get
    End Property

    Friend Sub New(ByVal wait4Temp As Wait4TempCommand)
        _wait4TempCommand = wait4Temp
    End Sub

End Class
