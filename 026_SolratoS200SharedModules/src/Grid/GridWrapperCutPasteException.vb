' Declares a SolratoException subtype with no fields or logic of its own; its four constructors
' forward their arguments unchanged to the matching base constructors.
Imports Solrato.ExceptionManagement
Imports Solrato.Framework.Resources

Namespace Grid
    Public Class GridWrapperCutPasteException
        Inherits SolratoException

		Public Sub New()
			MyBase.new()
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.new(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.new(message, innerException)
		End Sub

		Public Sub New(ByVal message As String, ByVal arguments As String())
			MyBase.new(message, arguments)
		End Sub


    End Class
End Namespace
