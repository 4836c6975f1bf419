''' <summary>
''' A cycle read from a wizard section: the section name it came from, its name and comment.
''' </summary>
Public Class CycleDefinition
    Private _cycleSection As String
    Private _cycleName As String
    Private _cycleComment As String

    Public Sub New(ByVal cycleSection As String, ByVal cycleName As String, ByVal cycleComment As String)
        _cycleSection = cycleSection
        _cycleName = cycleName
        _cycleComment = cycleComment
    End Sub

    Public ReadOnly Property CycleSection() As String
        Get
            Return _cycleSection
        End Get
    End Property

    Public ReadOnly Property CycleName() As String
        Get
            Return _cycleName
        End Get
    End Property

    Public ReadOnly Property CycleComment() As String
        Get
            Return _cycleComment
        End Get
    End Property
End Class
