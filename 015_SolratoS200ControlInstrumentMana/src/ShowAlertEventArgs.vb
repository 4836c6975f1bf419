''' <summary>
''' Carries an alert template to handlers along with two writable values, the reply button and a
''' goto label id, which a handler can change for the raiser to read back.
''' </summary>
Public Class ShowAlertEventArgs
    Inherits EventArgs

    Private _template As String
    Private _replyButton As Integer
    Private _gotoLabelId As Integer

    Public ReadOnly Property Template() As String
        Get
            Return _template
        End Get
    End Property

    Public Property ReplyButton() As Integer
        Get
            Return _replyButton
        End Get
        Set(ByVal value As Integer)
            _replyButton = value
        End Set
    End Property

    Public Property GotoLabelId() As Integer
        Get
            Return _gotoLabelId
        End Get
        Set(ByVal value As Integer)
            _gotoLabelId = value
        End Set
    End Property

    ''' <summary>
    ''' The ByRef arguments are copied in once; the caller's variables do not change when a handler
    ''' sets the properties, so the raiser must read the answers back from this object.
    ''' </summary>
    Public Sub New(ByVal template As String, ByRef replyButton As Integer, ByRef gotoLabelId As Integer)
        _template = template
        _replyButton = replyButton
        _gotoLabelId = gotoLabelId
    End Sub

End Class
