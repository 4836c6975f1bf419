' Defines an exception that carries an InstrumentManagerExceptionType by storing the enum member's
' name as a string in the Solrato base exception. The Type property reads that string back as the
' enum. The constructors forward the name along with an optional log4net level, inner exception or
' string arguments.
Option Strict On

Public Class InstrumentManagerException
	Inherits Solrato.ExceptionManagement.SolratoException

	Public ReadOnly Property Type() As InstrumentManagerExceptionType
		Get
			' The stored name is parsed case-insensitively. If it names no enum member, Enum.Parse
			' throws an ArgumentException.
			Return CType([Enum].Parse(GetType(InstrumentManagerExceptionType), MyBase.Type, True), InstrumentManagerExceptionType)
		End Get
	End Property

	Sub New()

	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>Constructor</summary>
	''' -----------------------------------------------------------------------------
	Public Sub New(ByVal type As InstrumentManagerExceptionType)
		' Passing the enum's name lets Type recover the value later, for example ErrorBox becomes
		' "ErrorBox".
		MyBase.New(type.ToString())
	End Sub

	Public Sub New(ByVal type As InstrumentManagerExceptionType, ByVal level As log4net.Core.Level)
		MyBase.New(type.ToString(), level)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>Construtor with a type and the inner exception that caused this exception</summary>
	''' -----------------------------------------------------------------------------
	Public Sub New(ByVal type As InstrumentManagerExceptionType, ByVal exception As Exception)
		MyBase.New(type.ToString(), exception)
	End Sub

	''' <summary>
	''' No type name is given here, so what Type returns rests on what the base constructor stores.
	''' </summary>
	Public Sub New(ByVal exception As Exception)
		MyBase.New(exception)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>Creates an <see cref="Exception">ErrorBox</see> type <see cref="InstrumentManagerException"></see> with the given message</summary>
	''' -----------------------------------------------------------------------------
	Public Sub New(ByVal message As String)
		' The single message is wrapped as a one-element argument array under the ErrorBox type.
		MyBase.New(InstrumentManagerExceptionType.ErrorBox.ToString(), New String() {message})
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>Constructor with a type and arguments to populate the exception</summary>
	''' -----------------------------------------------------------------------------
	Public Sub New(ByVal type As InstrumentManagerExceptionType, ByVal ParamArray arguments As String())
		MyBase.New(type.ToString(), arguments)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>Constructor with a type, the cause of the exception and arguments</summary>
	''' -----------------------------------------------------------------------------
	Public Sub New(ByVal type As InstrumentManagerExceptionType, ByVal exception As Exception, ByVal ParamArray arguments As String())
		' The base receives only the type name and the cause. The arguments are assigned to the
		' inherited MyArguments field after the base constructor returns.
		MyBase.new(type.ToString(), exception)
		MyArguments = arguments
	End Sub

End Class
