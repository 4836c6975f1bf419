' Passes a sequence error code, its line number and a report flag to handlers, and lets a handler
' answer by setting ReplyButton to a dialog result.
Imports System.Windows.Forms

Public Class SequenceErrorBoxEventArgs
    Inherits EventArgs

    Private _errorCode As Integer
    Private _errorLine As Integer
    Private _report As Boolean
    Private _replyButton As DialogResult

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

    Public ReadOnly Property ErrorLine() As Integer
        Get
            Return _errorLine
        End Get
    End Property

    Public ReadOnly Property Report() As Boolean
        Get
            Return _report
        End Get
    End Property

    Public Property ReplyButton() As DialogResult
        Get
            Return _replyButton
        End Get
        Set(ByVal value As DialogResult)
            _replyButton = value
        End Set
    End Property

    ''' <summary>
    ''' replyButton is ByRef but only read: the integer is converted to DialogResult once, and a
    ''' handler's choice reaches the raiser only through the ReplyButton property, never through the
    ''' caller's variable.
    ''' </summary>
    Public Sub New(ByVal errorCode As Integer, ByVal errorLine As Integer, ByVal report As Boolean, ByRef replyButton As Integer)
        _errorCode = errorCode
        _errorLine = errorLine
        _report = report
        _replyButton = CType(replyButton, DialogResult)
    End Sub

End Class
