Imports Solrato.ExceptionManagement


Namespace MethodParsing

    ''' <summary>
    ''' Represents a parsing error.
    ''' </summary>
    Public Class MethodParserException : Inherits SolratoException

#Region "Public Properties"

        ''' <summary>
        ''' Returns the exception type.
        ''' </summary>
        Public Shadows ReadOnly Property Type() As MethodParserExceptionType
            Get
                ' Enum.Parse ignores case here and throws if the stored text is not a member name
                ' of MethodParserExceptionType.
                Return CType([Enum].Parse(GetType(MethodParserExceptionType), MyBase.Type, True), MethodParserExceptionType)
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Creates a new instance of the class.
        ''' </summary>
        ''' <param name="type">The exception type.</param>
        Public Sub New(ByVal type As MethodParserExceptionType)

            ' The enum name is stored as the base type text so that the Type property can parse it
            ' back.
            MyBase.New(type.ToString())

        End Sub

        ''' <summary>
        ''' No type name is passed to the base here, so Type reads whatever the base holds for an
        ''' exception built this way.
        ''' </summary>
        Public Sub New(ByVal exception As Exception)

            MyBase.New(exception)

        End Sub

        ''' <summary>
        ''' Creates a new instance of the class.
        ''' </summary>
        ''' <param name="type">The exception type.</param>
        ''' <param name="exception">The inner exception.</param>
        Public Sub New(ByVal type As MethodParserExceptionType, ByVal exception As Exception)

            ' The name is passed as text, as in the other typed constructors, so Type can recover
            ' it.
            MyBase.New(type.ToString(), exception)

        End Sub

        ''' <summary>
        ''' Creates a new instance of the class.
        ''' </summary>
        ''' <param name="type">The exception type.</param>
        ''' <param name="arguments">The exception arguments.</param>
        Public Sub New(ByVal type As MethodParserExceptionType, ByVal ParamArray arguments As String())

            MyBase.New(type.ToString(), arguments)

        End Sub

        ''' <summary>
        ''' Creates a new instance of the class.
        ''' </summary>
        ''' <param name="type">The exception type.</param>
        ''' <param name="arguments">The exception arguments.</param>
        ''' <param name="exception">The inner exception.</param>
        Public Sub New(ByVal type As MethodParserExceptionType, ByVal arguments As String(), ByVal exception As Exception)

            MyBase.New(type.ToString(), arguments, exception)

        End Sub

#End Region

    End Class

End Namespace
