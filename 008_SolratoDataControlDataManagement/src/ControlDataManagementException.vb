' Exception for this data layer that carries a ControlDataManagementExceptionType. Constructors
' hand the enum's name string to the base, and the Type property parses that string back with
' Enum.Parse, which throws if the base type text is not a member name.
Imports Solrato.ExceptionManagement

Public Class ControlDataManagementException
    Inherits SolratoException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal type As ControlDataManagementExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New( _
       ByVal type As ControlDataManagementExceptionType, _
       ByVal exception As Exception)

        MyBase.New(type.ToString(), exception)
    End Sub

    Public Sub New( _
        ByVal type As ControlDataManagementExceptionType, _
        ByVal arguments As String())
        MyBase.New(type.ToString(), arguments)
    End Sub

    Public ReadOnly Property Type() As ControlDataManagementExceptionType
        Get
            Return DirectCast([Enum].Parse(GetType(ControlDataManagementExceptionType), MyBase.Type), ControlDataManagementExceptionType)
        End Get
    End Property

End Class
