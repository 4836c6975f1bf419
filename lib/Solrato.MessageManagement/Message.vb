''' <summary>A message for the user: text, caption and the message box's buttons, icon and default button.</summary>
Public Class Message

    Private _text As String
    Private ReadOnly _caption As String
    Private ReadOnly _buttons As MessageBoxButtons
    Private ReadOnly _icon As MessageBoxIcon
    Private ReadOnly _defaultButton As MessageBoxDefaultButton
    Private ReadOnly _helpTopic As String

    Public Sub New(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal helpTopic As String)
        _text = text
        _caption = caption
        _buttons = buttons
        _icon = icon
        _defaultButton = defaultButton
        _helpTopic = helpTopic
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return _caption
        End Get
    End Property

    Public ReadOnly Property Buttons() As MessageBoxButtons
        Get
            Return _buttons
        End Get
    End Property

    Public ReadOnly Property Icon() As MessageBoxIcon
        Get
            Return _icon
        End Get
    End Property

    Public ReadOnly Property DefaultButton() As MessageBoxDefaultButton
        Get
            Return _defaultButton
        End Get
    End Property

    ''' <summary>
    ''' Puts argument n in place of "{n}"; arguments the text has no place for follow after a
    ''' colon, so they are always shown.
    ''' </summary>
    Public Sub ReplaceInText(ByVal ParamArray arguments() As Object)
        ' A caller may hand over its argument array unset (Nothing): no arguments.
        If arguments Is Nothing Then Return
        Dim unused As New List(Of String)
        For i As Integer = 0 To arguments.Length - 1
            Dim place As String = "{" & i.ToString() & "}"
            If _text.Contains(place) Then
                _text = _text.Replace(place, CStr(arguments(i)))
            ElseIf arguments(i) IsNot Nothing Then
                unused.Add(CStr(arguments(i)))
            End If
        Next
        If unused.Count > 0 Then _text = _text.TrimEnd("."c) & ": " & String.Join(", ", unused.ToArray())
    End Sub

End Class
