''' <summary>
''' MainPanel is zero, so an unset position means the main panel.
''' </summary>
Public Enum StatusMessageItemPosition

	''' <summary>Text for information about abort, errors and warnings. 
	'''Only one text at a time can be displayed in the MainPanel. 
	'''The text is displayed in target color and continues to be displayed 
	'''until it is replaced by a message with higher priority or it is removed.
	'''</summary>
	MainPanel

	''' <summary>Text that is displayed in swedish at startup and 
	'''during restart. The text is displayed in default color and 
	'''it is displayed until the status item MainStatus is set.
	'''</summary>
	LowerLeftPanel

End Enum
