' Wraps SolratoException so that rack-tray errors carry a RackTrayExceptionType. Every constructor
' stores the enum's name as the base exception's type, optionally with an inner exception or
' message arguments.
Option Explicit On 

Imports System
Imports System.Resources
Imports Solrato.ExceptionManagement




Public Class RackTrayException
    Inherits SolratoException


    Public Shadows ReadOnly Property Type() As RackTrayExceptionType
        Get
            ' Reverses the constructors' ToString by parsing the stored name back into the enum,
            ' ignoring case.
            Return CType([Enum].Parse(GetType(RackTrayExceptionType), MyBase.Type, True), RackTrayExceptionType)
        End Get
    End Property

    Public Sub New(ByVal type As RackTrayExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal type As RackTrayExceptionType, _
                    ByVal exception As System.Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

    Public Sub New(ByVal type As RackTrayExceptionType, _
                    ByVal arguments As String())

        MyBase.New(type.ToString(), arguments)
    End Sub

    Public Sub New(ByVal type As RackTrayExceptionType, _
                    ByVal singleArgument As String)

        MyBase.New(type.ToString(), New String() {singleArgument})
    End Sub


End Class
