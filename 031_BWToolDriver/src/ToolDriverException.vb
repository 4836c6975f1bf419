''' <summary>
''' Carries tool driver errors in the base exception. The name of a ToolDriverExceptionType value is
''' passed to the base constructor, and Type parses the base Type string back into that enum,
''' ignoring case.
''' </summary>
Public Class ToolDriverException
    Inherits Solrato.ExceptionManagement.SolratoException

    Public Overloads ReadOnly Property Type() As ToolDriverExceptionType
        Get
            Return CType(System.Enum.Parse(GetType(ToolDriverExceptionType), MyBase.Type, True), ToolDriverExceptionType)
        End Get
    End Property

    Public Sub New(ByVal type As ToolDriverExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal exception As System.Exception)
        MyBase.New(exception)
    End Sub

    Public Sub New(ByVal type As BWToolDriver.ToolDriverExceptionType, ByVal exception As System.Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

End Class
