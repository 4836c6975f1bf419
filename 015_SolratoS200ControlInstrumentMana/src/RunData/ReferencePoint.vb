' Pairs a reference point id with a time, both fixed by the constructor and read-only afterwards.
Namespace RunData
Public Class ReferencePoint
    Private _id As Integer
    Private _time As Single

    Public ReadOnly Property Id() As Integer
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property Time() As Single
        Get
            Return _time
        End Get
    End Property

    Public Sub New(ByVal id As Integer, ByVal time As Single)
        _id = id
        _time = time
    End Sub
End Class
End Namespace
