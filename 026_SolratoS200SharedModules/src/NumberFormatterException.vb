' Stores a NumberFormatterExceptionType in the shared exception base as the enum's name. Type
' parses that stored name back into the enum value, ignoring case.
Imports Solrato.ExceptionManagement

Public Class NumberFormatterException
    Inherits SolratoException

    Public Sub New(ByVal type As NumberFormatterExceptionType)
        MyBase.new(type.ToString())
    End Sub

    Public Sub New(ByVal type As NumberFormatterExceptionType, ByVal exception As Exception)
        MyBase.new(type.ToString(), exception)
    End Sub

    Public ReadOnly Overloads Property Type() As NumberFormatterExceptionType
        Get
            Return CType([Enum].Parse(GetType(NumberFormatterExceptionType), MyBase.Type, True), NumberFormatterExceptionType)
        End Get
    End Property ' Type

End Class
