Imports Solrato.ExceptionManagement
Imports Solrato.Framework.Resources

Namespace Grid
    ''' <summary>
    ''' Adds no state; each constructor passes its arguments unchanged to SolratoException, which
    ''' supplies all behaviour.
    ''' </summary>
    Public Class GridWrapperException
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
