''' <summary>
''' Reports a finished subsequence by its id together with its SubSequenceErrorType result code.
''' </summary>
Public Class SubSequenceReadyEventArgs
    Inherits EventArgs

    Private _sequenceId As String
    ''' <summary>
    ''' Exposed as ErrorCode, holding the constructor's value unchanged.
    ''' </summary>
    Private _SSErrorCode As SubSequenceErrorType

    Public ReadOnly Property SequenceId() As String
        Get
            Return _sequenceId
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As SubSequenceErrorType
        Get
            Return _SSErrorCode
        End Get
    End Property

    Public Sub New(ByVal sequenceId As String, ByVal errorCode As SubSequenceErrorType)
        _sequenceId = sequenceId
        _SSErrorCode = errorCode
    End Sub

End Class
