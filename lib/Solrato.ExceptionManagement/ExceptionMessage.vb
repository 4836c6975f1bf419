''' <summary>
''' What the user is told about an exception: caption, message text, an error code and the
''' measure the user should take.
''' </summary>
Public Class ExceptionMessage

    Private _caption As String
    Private _message As String
    Private _code As String
    Private _measure As String

    Public Sub New(ByVal caption As String, ByVal message As String, ByVal code As String, ByVal measure As String)
        _caption = caption
        _message = message
        _code = code
        _measure = measure
    End Sub

    Public ReadOnly Property Caption() As String
        Get
            Return _caption
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return _code
        End Get
    End Property

    Public ReadOnly Property Measure() As String
        Get
            Return _measure
        End Get
    End Property

    ''' <summary>
    ''' Fills "{n}" in the message with argument n and turns the "\n" escapes of configured
    ''' texts into line breaks. The exception is not read; it is passed for handlers' use.
    ''' </summary>
    Public Sub ReplaceInMessage(ByVal exception As Exception, ByVal arguments As String())
        Dim text As String = _message.Replace("\\n", vbCrLf).Replace("\n", vbCrLf)
        For i As Integer = 0 To arguments.Length - 1
            text = text.Replace("{" & i.ToString() & "}", arguments(i))
        Next
        _message = text
    End Sub

End Class
