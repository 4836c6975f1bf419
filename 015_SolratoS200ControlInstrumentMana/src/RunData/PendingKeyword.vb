' Holds an immutable keyword entry: a name, its string value and a flag telling whether it is a
' system keyword, all fixed by the constructor and exposed read-only.
Namespace RunData
Class PendingKeyword
    Private _keyword, _value As String
    Private _system As Boolean
    Public Sub New(ByVal keyword As String, ByVal value As String, ByVal isSystem As Boolean)
        _keyword = keyword
        _value = value
        _system = isSystem
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _keyword
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
    Public ReadOnly Property IsSystem() As Boolean
        Get
            Return _system
        End Get
    End Property
End Class
End Namespace
