#Region " Namespaces "

Imports Solrato.ExceptionManagement

#End Region

Namespace Mdl
	''' <summary>
	''' Custom exception to indicate MDL related exceptions
	''' </summary>
	Public Class MDLException
		Inherits SolratoException

		''' <summary>
		''' Gets the exception type
		''' </summary>
		Public Overloads ReadOnly Property Type() As MDLExceptionType
			Get
				' This parses the stored type string back into the enum, ignoring case. It throws
				' if the string is not a member name.
				Return CType(System.Enum.Parse(GetType(MDLExceptionType), MyBase.type, True), MDLExceptionType)
			End Get
		End Property

		''' <summary>
		''' Create an empty exception
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Creates an Solrato exception
		''' </summary>
		Public Sub New(ByVal type As MDLExceptionType)
			' The enum name is stored as text so that Type can parse it back.
			MyBase.New(type.ToString)
		End Sub

		''' <summary>
		''' Creates a Solrato exception based on an exception
		''' </summary>
		Public Sub New(ByVal exception As Exception)
			MyBase.New(exception)
		End Sub
		''' <summary>
		''' creates a Solrato exception
		''' </summary>
		Public Sub New(ByVal type As MDLExceptionType, ByVal arguments As String())
			MyBase.New(type.ToString, arguments)
		End Sub
		Public Sub New(ByVal type As MDLExceptionType, ByVal argument As String)
			MyBase.New(type.ToString, New String() {argument})
		End Sub
		Public Sub New(ByVal type As MDLExceptionType, ByVal argument1 As String, ByVal argument2 As String)
			MyBase.New(type.ToString, New String() {argument1, argument2})
		End Sub
		''' <summary>
		''' creates a Solrato exception
		''' </summary>
		Public Sub New(ByVal type As MDLExceptionType, ByVal arguments As String(), ByVal ex As System.Exception)
			MyBase.New(type.ToString, arguments, ex)
		End Sub

	End Class

End Namespace
