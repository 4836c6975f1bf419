' Wraps errors for this program in the shared exception base class, storing a
' DipCheckExceptionType as the base's type string.
Imports Solrato.ExceptionManagement

<Serializable()> Public Class DipCheckException
    Inherits SolratoException

#Region "  Construction  "

    Public Sub New(ByVal type As DipCheckExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal exception As Exception)
        MyBase.New(exception)
    End Sub

    Public Sub New(ByVal type As DipCheckExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

    Public Sub New(ByVal type As DipCheckExceptionType, ByVal arguments As String())
        MyBase.New(type.ToString(), arguments)
    End Sub

#End Region

#Region "  External Interface  "

    Public Overloads ReadOnly Property Type() As DipCheckExceptionType
        Get
            ' Enum.Parse ignores case when reading the stored string and succeeds only when it
            ' names a member of the enum.
            Return CType([Enum].Parse(GetType(DipCheckExceptionType), MyBase.Type, True), DipCheckExceptionType)
        End Get
    End Property

#End Region

End Class
