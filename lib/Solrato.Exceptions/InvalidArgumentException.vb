' Gives collection and parser argument errors a fixed set of kinds; each constructor passes the
' member's name as the type, so KeyNotFound with "x" reads "Key not found: x".
Imports Solrato.ExceptionManagement

Public Enum InvalidArgumentExceptionType
    AddItemFailed
    ArgumentOutOfRange
    DuplicateKey
    IdentifierNotUnique
    IndexOutOfRange
    InvalidValue
    InvalidVolume
    KeyNotFound
    UnbalancedParantheses
End Enum

''' <summary>An argument that a collection or a parser cannot accept.</summary>
<Serializable()> _
Public Class InvalidArgumentException
    Inherits SolratoException

    Public Sub New(ByVal type As InvalidArgumentExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal type As InvalidArgumentExceptionType, ByVal argument As String)
        ' A Nothing argument is left out of the list appended to the message.
        MyBase.New(type.ToString(), New String() {argument})
    End Sub

    Public Sub New(ByVal type As InvalidArgumentExceptionType, ByVal arguments As String())
        MyBase.New(type.ToString(), arguments)
    End Sub

End Class
