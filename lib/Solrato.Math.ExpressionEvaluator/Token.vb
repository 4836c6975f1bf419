''' <summary>
''' A value in an expression: a number, a string, a boolean or NA (not available). An NA token
''' carries a text, such as "#NA" or the name of the missing value. An NA token made for a
''' variable that nobody could resolve is marked Unknown.
''' </summary>
Public Class Token

    Private Enum TokenType
        Number
        Text
        Bool
        NA
    End Enum

    Private _type As TokenType
    Private _number As Double
    Private _text As String
    Private _boolean As Boolean
    Private _unknown As Boolean

    Public Sub New(ByVal value As Double)
        _type = TokenType.Number
        _number = value
    End Sub

    Public Sub New(ByVal value As String)
        _type = TokenType.Text
        _text = value
    End Sub

    Public Sub New(ByVal value As Boolean)
        _type = TokenType.Bool
        _boolean = value
    End Sub

    Public Shared Function CreateNA(ByVal text As String) As Token
        Dim t As New Token(text)
        t._type = TokenType.NA
        Return t
    End Function

    Friend Shared Function CreateUnknown(ByVal name As String) As Token
        Dim t As Token = CreateNA(name)
        t._unknown = True
        Return t
    End Function

    ''' <summary>True for the NA token of a variable that has no value and that no UnknownVariable handler resolved.</summary>
    Public ReadOnly Property Unknown() As Boolean
        Get
            Return _unknown
        End Get
    End Property

    Public Function IsNA() As Boolean
        Return _type = TokenType.NA
    End Function

    Public Function IsNumber() As Boolean
        Return _type = TokenType.Number
    End Function

    Public Function IsString() As Boolean
        Return _type = TokenType.Text
    End Function

    Public Function IsBoolean() As Boolean
        Return _type = TokenType.Bool
    End Function

    ''' <summary>True for a number that is not finite, e.g. the result of a division by zero.</summary>
    Public Function IsError() As Boolean
        Return _type = TokenType.Number AndAlso (Double.IsNaN(_number) OrElse Double.IsInfinity(_number))
    End Function

    ''' <summary>A string is converted with numberFormat; a boolean or NA cannot be.</summary>
    Public Function GetNumber(Optional ByVal numberFormat As IFormatProvider = Nothing) As Double
        Dim value As Double
        If _type = TokenType.Number Then Return _number
        If _type = TokenType.Text AndAlso Double.TryParse(_text, NumberStyles.Float, numberFormat, value) Then Return value
        Throw NotConvertible()
    End Function

    Public Function GetString(Optional ByVal numberFormat As IFormatProvider = Nothing) As String
        Select Case _type
            Case TokenType.Number
                Return _number.ToString(numberFormat)
            Case TokenType.Bool
                Return If(_boolean, "True", "False")
            Case Else
                Return _text
        End Select
    End Function

    Public Function GetBoolean() As Boolean
        If _type = TokenType.Bool Then Return _boolean
        Throw NotConvertible()
    End Function

    Public Function Clone() As Token
        Return DirectCast(MemberwiseClone(), Token)
    End Function

    ''' <summary>The exception for a value that does not have the type asked for.</summary>
    Friend Function NotConvertible() As ExpressionEvaluatorException
        If _unknown Then
            Return New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.UnknownVariable, New String() {_text})
        ElseIf _type = TokenType.NA Then
            Return New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.InformationNotAvailable, New String() {_text})
        End If
        Return New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.TypeMismatch, New String() {GetString(NumberFormatInfo.InvariantInfo)})
    End Function

End Class
