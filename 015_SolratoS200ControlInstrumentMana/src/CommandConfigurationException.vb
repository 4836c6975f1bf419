Imports Solrato.ExceptionManagement

#Region " CommandConfigurationException "
''' <summary>
''' An exception class for CommandConfiguration exception management.
''' </summary>
''' <remarks>
''' When adding a new type to CommandConfigurationExceptionType, also add key/values to the 
''' Application_Messages_en-EN file. The key should be the same as CommandConfigurationExceptionType.
''' For Example: for the exception type Undefined, the key should be "Undefined".
''' </remarks>
Public Class CommandConfigurationException
    Inherits SolratoException

#Region " Constructors "
    ''' <summary>
    ''' Instantiates a new instance of the CommandConfigurationException class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Instantiates a new instance of the CommandConfigurationException class for
    ''' the given <c>type</c>.
    ''' </summary>
    ''' <param name="type">The exception type.</param>
    Public Sub New(ByVal type As CommandConfigurationExceptionType)
        ' The enum member name becomes the base type string, and the Type property parses it
        ' back. The same name is the message key, so renaming an enum member breaks both.
        MyBase.New(type.ToString())
    End Sub

    ''' <summary>
    ''' Instantiates a new instance of the CommandConfigurationException class encapsulating
    ''' the given <c>exception</c>.
    ''' </summary>
    ''' <param name="exception">The exception to encapsulte.</param>
    Public Sub New(ByVal exception As System.Exception)
        MyBase.New(exception)
    End Sub

    ''' <summary>
    ''' Instantiates a new instance of the CommandConfigurationException class for
    ''' the given <c>type</c> and <c>arguments</c>.
    ''' </summary>
    ''' <param name="type">The exception type.</param>
    ''' <param name="arguments">The exception arguments</param>
    Public Sub New(ByVal type As CommandConfigurationExceptionType, ByVal ParamArray arguments As String())
        MyBase.New(type.ToString(), arguments)
    End Sub

    ''' <summary>
    ''' Instantiates a new instance of the CommandConfigurationException class for
    ''' the given <c>type</c>, <c>arguments</c> and <c>innerException</c>.
    ''' </summary>
    ''' <param name="type">The exception type.</param>
    ''' <param name="arguments">The exception arguments</param>
    ''' <param name="innerException">The inner exception</param>
    Public Sub New(ByVal type As CommandConfigurationExceptionType, ByVal arguments As String(), ByVal innerException As System.Exception)
        MyBase.New(type.ToString(), arguments, innerException)
    End Sub
#End Region

#Region " Exception message and type management "

    ''' <summary>
    ''' The exception's type
    ''' </summary>
    Public Shadows ReadOnly Property Type() As CommandConfigurationExceptionType
        Get
            ' Parses the stored type string back to the enum, ignoring case. If that string is
            ' not a CommandConfigurationExceptionType member name, Enum.Parse throws instead
            ' of returning a value.
            Return CType([Enum].Parse(GetType(CommandConfigurationExceptionType), MyBase.Type, True), CommandConfigurationExceptionType)
        End Get
    End Property

#End Region
End Class
#End Region
