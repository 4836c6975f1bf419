' Exception that carries a ManualRunExceptionType: each constructor passes the enum member's name
' to SolratoException as its type string, optionally with message arguments and an inner
' exception, and the shadowing Type property parses that string back into the enum.
Imports Solrato.ExceptionManagement
Imports Solrato.S200.Control.InstrumentManagement


Public Class ManualRunException

	Inherits SolratoException

	Public Shadows ReadOnly Property Type() As ManualRunExceptionType
		Get
			' Enum.Parse ignores case here and throws if the base Type string names no
			' ManualRunExceptionType member.
			Return CType([Enum].Parse(GetType (ManualRunExceptionType), MyBase.Type, True), ManualRunExceptionType)
		End Get
	End Property

	Public Sub New(ByVal type As ManualRunExceptionType)
		MyBase.New(type.ToString)
	End Sub

	Public Sub New(ByVal type As ManualRunExceptionType, ByVal exception As Exception)
		MyBase.New(type.ToString, exception)
	End Sub

	Public Sub New(ByVal type As ManualRunExceptionType, ByVal arguments As String(  ))
		MyBase.New(type.ToString, arguments)
	End Sub

	Public Sub New(ByVal type As ManualRunExceptionType, ByVal arguments As String(  ), ByVal innerException As Exception)
		MyBase.New(type.ToString, arguments, innerException)
	End Sub

	Public Sub New(ByVal type As ManualRunExceptionType, ByVal singleArgument As String)
		' Wraps the lone argument in a one-element array so it reaches the same base constructor
		' as the array overload.
		MyBase.new(type.ToString, New String() {singleArgument})
	End Sub

End Class
