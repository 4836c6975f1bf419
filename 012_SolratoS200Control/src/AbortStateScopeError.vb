''' <summary>
''' A subtype of InvalidOperationException whose only constructor passes the given message to the
''' base.
''' </summary>
Public Class AbortStateScopeError
	Inherits System.InvalidOperationException

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

End Class
