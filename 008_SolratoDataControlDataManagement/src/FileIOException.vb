Imports Solrato.ExceptionManagement

''' <summary>
''' Exception raised when reading or writing a result file fails.
''' </summary>
Public Class FileIOException
    Inherits SolratoException

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The enum member name is passed to the base as the exception type text, and the Type
    ''' property parses it back.
    ''' </summary>
    Public Sub New(ByVal type As FileIOExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal type As FileIOExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

    Public Sub New(ByVal type As FileIOExceptionType, ByVal arguments() As String)
        MyBase.New(type.ToString(), arguments)
    End Sub

    ''' <summary>
    ''' One argument, e.g. the engine's return code for GenericBDEFailure, read back as Arguments(0).
    ''' </summary>
    Public Sub New(ByVal type As FileIOExceptionType, ByVal argument As String)
        MyBase.New(type.ToString(), New String() {argument})
    End Sub

    ''' <summary>
    ''' Gets the type of the file exception.
    ''' </summary>
    Public Shadows ReadOnly Property Type() As FileIOExceptionType
        Get
            Dim exceptionType As FileIOExceptionType
            ' exceptionType is only used to get the enum's Type; its value is not used.
            ' Parsing ignores case, and text that is not a member name makes Enum.Parse throw
            ' ArgumentException.
            exceptionType = CType([Enum].Parse(exceptionType.GetType(), MyBase.Type, True), FileIOExceptionType)
            Return exceptionType
        End Get
    End Property

End Class
