Imports System.Text.RegularExpressions

Public Enum ExpressionEvaluatorExceptionType
    SyntaxError
    UnknownVariable
    UnknownFunction
    TypeMismatch
    InformationNotAvailable
    OperationFailed
    TooFewParameters
    TooManyParameters
    FunctionCalledWithWrongNumberOfParameters
End Enum

''' <summary>
''' An error while evaluating an expression. The evaluator records the expression and the position
''' it had reached, which GetExpressionWithOffendingCharMarked shows.
''' </summary>
Public Class ExpressionEvaluatorException
    Inherits Exception

    Private _type As ExpressionEvaluatorExceptionType
    Private _arguments As String()
    Private _expression As String
    Private _position As Integer

    Public Sub New(ByVal type As ExpressionEvaluatorExceptionType)
        MyBase.New(MessageFromId(type.ToString()))
        _type = type
    End Sub

    Public Sub New(ByVal type As ExpressionEvaluatorExceptionType, ByVal arguments As String())
        Me.New(type)
        _arguments = arguments
    End Sub

    ''' <summary>OperationFailed wraps the exception a function threw.</summary>
    Public Sub New(ByVal type As ExpressionEvaluatorExceptionType, ByVal innerException As Exception)
        MyBase.New(MessageFromId(type.ToString()), innerException)
        _type = type
    End Sub

    Protected Sub New(ByVal type As ExpressionEvaluatorExceptionType, ByVal message As String)
        MyBase.New(message)
        _type = type
    End Sub

    Public ReadOnly Property Type() As ExpressionEvaluatorExceptionType
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property Arguments() As String()
        Get
            Return _arguments
        End Get
    End Property

    ''' <summary>Keeps the innermost location: a nested evaluation sets it first.</summary>
    Friend Sub SetLocation(ByVal expression As String, ByVal position As Integer)
        If _expression Is Nothing Then
            _expression = expression
            _position = position
        End If
    End Sub

    ''' <summary>The expression with "&lt;!&gt;" before the offending character, or "" when no expression is known.</summary>
    Public Function GetExpressionWithOffendingCharMarked() As String
        If _expression Is Nothing Then Return ""
        Dim position As Integer = System.Math.Min(_position, _expression.Length)
        Return _expression.Substring(0, position) & "<!>" & _expression.Substring(position)
    End Function

    ''' <summary>A sentence made from an id: "UnknownVariable" gives "Unknown variable".</summary>
    Friend Shared Function MessageFromId(ByVal id As String) As String
        Dim words As String = Regex.Replace(id, "(?<=[a-z])(?=[A-Z])", " ")
        Return words.Substring(0, 1) & words.Substring(1).ToLowerInvariant()
    End Function

End Class

''' <summary>
''' An expression or script line that cannot be parsed.
''' </summary>
Public Class SyntaxException
    Inherits ExpressionEvaluatorException

    Public Sub New(ByVal message As String)
        MyBase.New(ExpressionEvaluatorExceptionType.SyntaxError, message)
    End Sub

End Class

Public Enum FunctionExceptionType
    WrongNumberOfParameters
    MissingIdentifier
End Enum

''' <summary>
''' A function that cannot work with the parameter named in the message.
''' </summary>
Public Class FunctionException
    Inherits Exception

    Public Sub New(ByVal type As FunctionExceptionType, ByVal parameter As Token)
        MyBase.New(ExpressionEvaluatorException.MessageFromId(type.ToString()) & ": " & parameter.GetString(NumberFormatInfo.InvariantInfo))
    End Sub

End Class
