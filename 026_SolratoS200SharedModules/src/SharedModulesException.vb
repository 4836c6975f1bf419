''' <summary>
''' Carries a SharedModulesExceptionType as its name string: each constructor passes type.ToString,
''' with optional arguments and inner exception, to the base exception, and the Type property parses
''' that stored base Type string back into the enum, ignoring case. Enum.Parse throws when the
''' stored string names no member.
''' </summary>
Public Class SharedModulesException : Inherits ExceptionManagement.SolratoException

    Public Overloads ReadOnly Property Type() As SharedModulesExceptionType
        Get
            Return CType([Enum].Parse(GetType(SharedModulesExceptionType), MyBase.Type, ignoreCase:=True), SharedModulesExceptionType)
        End Get
    End Property

    Public Sub New(ByVal type As SharedModulesExceptionType)
        MyBase.New(type.ToString)
    End Sub

    Public Sub New(ByVal type As SharedModulesExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As SharedModulesExceptionType, ByVal arguments() As String)
        MyBase.New(type.ToString, arguments)
    End Sub

    Public Sub New(ByVal type As SharedModulesExceptionType, ByVal arguments() As String, ByVal innerException As Exception)
        MyBase.New(type.ToString, arguments, innerException)
    End Sub
End Class
