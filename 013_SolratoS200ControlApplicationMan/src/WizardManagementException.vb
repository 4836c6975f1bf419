''' <summary>
''' Carries a WizardManagementExceptionType through the base exception by storing the enum member's
''' name as a string, then parsing it back when Type is read; the other constructors accept a
''' message or inner exception instead.
''' </summary>
Public Class WizardManagementException
    Inherits Solrato.ExceptionManagement.SolratoException

    Public ReadOnly Property Type() As WizardManagementExceptionType
        Get
            ' Parsing ignores case and succeeds only when the base Type string names a member of
            ' WizardManagementExceptionType.
            Return CType([Enum].Parse(GetType(WizardManagementExceptionType), _
                MyBase.Type, True), WizardManagementExceptionType)
        End Get
    End Property

    Public Sub New(ByVal type As WizardManagementExceptionType)
        ' Passing the member name lets Type recover the same enum value.
        MyBase.New(type.ToString)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal exception As System.Exception)
        MyBase.New(exception)
    End Sub

    Public Sub New(ByVal type As WizardManagementExceptionType, _
        ByVal exception As System.Exception)

        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As WizardManagementExceptionType, _
        ByVal arguments As String())

        ' The type name goes with the arguments, whose use is left to the base class.
        MyBase.New(type.ToString, arguments)
    End Sub

End Class
