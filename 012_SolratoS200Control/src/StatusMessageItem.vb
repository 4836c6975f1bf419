''' <summary>
''' Holds one status message text with an enabled flag and a display position, which defaults to the
''' main panel.
''' </summary>
Public Class StatusMessageItem
	Public message As String = ""
	Public position As StatusMessageItemPosition
	Public enabled As Boolean
	Public Sub New()
		position = StatusMessageItemPosition.MainPanel
	End Sub
	Public Sub New(ByVal usePosition As StatusMessageItemPosition)
		position = usePosition
	End Sub
End Class
