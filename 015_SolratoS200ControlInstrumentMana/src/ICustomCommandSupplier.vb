''' <summary>
''' Interface through which a custom command is handed to a supplier when it starts.
''' </summary>
Public Interface ICustomCommandSupplier
	Sub CustomCommandStart(ByVal customCommand As CustomCommand)
End Interface
