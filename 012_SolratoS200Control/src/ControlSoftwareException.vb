' Stores a ControlSoftwareExceptionType in SolratoException as the enum member's name, optionally
' with message arguments and an inner exception, and turns that name back into the enum on read.
Option Explicit On
Option Strict On
Imports System.Runtime.Serialization
Imports System.Resources

Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.ExceptionManagement

<Serializable()> Public Class ControlSoftwareException
    Inherits SolratoException

    Public Sub New(ByVal type As ControlSoftwareExceptionType)
        MyBase.New(type.ToString())
    End Sub
    Public Sub New(ByVal type As ControlSoftwareExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As ControlSoftwareExceptionType, ByVal arguments() As String, ByVal exception As Exception)
        MyBase.New(type.ToString, arguments, exception)
    End Sub
    Public Sub New(ByVal type As ControlSoftwareExceptionType, ByVal arguments() As String)
        MyBase.New(type.ToString, arguments)
    End Sub
    ''' <summary>
    ''' Deserialization constructor, required for the Serializable attribute to rebuild the
    ''' exception.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#Region "Properties"
    ''' <summary>
    ''' retourniert den Type des Errors (basierend auf Resource-Files)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property Type() As ControlSoftwareExceptionType
        Get
            ' Parsing ignores case; a base Type string naming no enum member makes Enum.Parse
            ' throw ArgumentException.
            Return CType(System.Enum.Parse(GetType(ControlSoftwareExceptionType), MyBase.Type, True), ControlSoftwareExceptionType)
        End Get
    End Property

#End Region

End Class
