''' <summary>
''' Carries a NumberConversionExceptionType by passing the enum member's name as the base
''' SolratoException's type string. The shadowing Type property parses that string back, ignoring
''' case, so callers get the enum rather than text. The other constructors add an inner exception or
''' string arguments.
''' </summary>
Public Class NumberConversionException
    Inherits Solrato.ExceptionManagement.SolratoException

    Public Shadows ReadOnly Property Type() As NumberConversionExceptionType
        Get
            Return CType([Enum].Parse(GetType(NumberConversionExceptionType), MyBase.Type, True), Integer)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal type As NumberConversionExceptionType)
        MyBase.New(type.ToString)
    End Sub

    Public Sub New(ByVal type As NumberConversionExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As NumberConversionExceptionType, ByVal arguments() As String)
        MyBase.New(type.ToString, arguments)
    End Sub
End Class
