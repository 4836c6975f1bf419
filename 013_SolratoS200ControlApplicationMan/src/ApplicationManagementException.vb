''' <summary>
''' Application Management exception; the type's member name is the exception type text.
''' </summary>
Public Class ApplicationManagementException
    Inherits Solrato.ExceptionManagement.SolratoException

    ''' <summary>
    ''' The exception type text is the enum member's name as ToString gives it, and no arguments go
    ''' with it.
    ''' </summary>
    Public Sub New(ByVal type As ApplicationManagementExceptionType)
        MyBase.New(type.ToString)
    End Sub

    ''' <summary>
    ''' A single argument is wrapped in a one-element array, so the base always gets its arguments
    ''' as an array, as the array constructors pass them.
    ''' </summary>
    Public Sub New(ByVal type As ApplicationManagementExceptionType, ByVal argument As String)
        MyBase.New(type.ToString, New String() {argument})
    End Sub

    Public Sub New(ByVal type As ApplicationManagementExceptionType, ByVal argument1 As String, ByVal argument2 As String)
        MyBase.New(type.ToString, New String() {argument1, argument2})
    End Sub

    Public Sub New(ByVal type As ApplicationManagementExceptionType, ByVal arguments As String())
        MyBase.New(type.ToString, arguments)
    End Sub

    ''' <summary>
    ''' Keeps the caught exception as the inner exception, with no message arguments.
    ''' </summary>
    Public Sub New(ByVal type As ApplicationManagementExceptionType, ByVal exception As System.Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As ApplicationManagementExceptionType, ByVal arguments As String(), ByVal exception As System.Exception)
        MyBase.New(type.ToString, arguments, exception)
    End Sub

End Class
