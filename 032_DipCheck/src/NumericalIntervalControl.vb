''' <summary>
''' A text box for one number ("8") or an interval of numbers ("8-12") within the range set by
''' Init. An empty box selects nothing.
''' </summary>
Public Class NumericalIntervalControl
    Inherits System.Windows.Forms.UserControl

    Private _textBox As New TextBox
    Private _min As Integer
    Private _max As Integer

    Public Sub New()
        _textBox.Dock = DockStyle.Fill
        Controls.Add(_textBox)
    End Sub

    ''' <summary>
    ''' Empties the box; numbers from min to max are allowed.
    ''' </summary>
    Public Sub Init(ByVal min As Integer, ByVal max As Integer)
        _min = min
        _max = max
        _textBox.Text = ""
    End Sub

    ''' <summary>
    ''' Shows "lower-upper" when averaged, otherwise "lower".
    ''' </summary>
    Public Sub Init(ByVal averaged As Boolean, ByVal lower As Integer, ByVal upper As Integer, ByVal min As Integer, ByVal max As Integer)
        Init(min, max)
        If averaged Then
            _textBox.Text = lower & "-" & upper
        Else
            _textBox.Text = lower.ToString()
        End If
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return _textBox.Text.Trim().Length = 0
        End Get
    End Property

    Public ReadOnly Property IsInterval() As Boolean
        Get
            Return _textBox.Text.IndexOf("-"c) <> -1
        End Get
    End Property

    Public ReadOnly Property Lower() As Integer
        Get
            Return Part(0)
        End Get
    End Property

    ''' <summary>
    ''' Equals Lower when the box holds a single number.
    ''' </summary>
    Public ReadOnly Property Upper() As Integer
        Get
            Return Part(If(IsInterval, 1, 0))
        End Get
    End Property

    ''' <summary>
    ''' True when the box holds a number, or an ascending interval, inside the allowed range.
    ''' </summary>
    Public Function Verify() As Boolean
        Dim parts() As String = _textBox.Text.Split("-"c)
        Dim value As Integer
        For Each text As String In parts
            If Not Integer.TryParse(text.Trim(), value) Then Return False
        Next
        Return parts.Length <= 2 AndAlso _min <= Lower AndAlso Lower <= Upper AndAlso Upper <= _max
    End Function

    Private Function Part(ByVal index As Integer) As Integer
        Dim value As Integer
        Integer.TryParse(_textBox.Text.Split("-"c)(index).Trim(), value)
        Return value
    End Function
End Class
