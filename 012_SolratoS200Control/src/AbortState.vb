''' <summary>The abort state of the software</summary>
''' <remarks>
''' None = 0, ' No aborting has started
''' AbortingRecoverAfterAbort,
'''RemoveAllDialogBoxes, 
'''WashQuestion,
''' </remarks>
Public Enum AbortState
	''' <summary>
	''' Zero is the value of an unset field, so None must stay the no-abort state.
	''' </summary>
	None = 0 ' No aborting has started
	AbortingRecoverAfterAbort
	RemoveAllDialogBoxes
	WashQuestion
End Enum
