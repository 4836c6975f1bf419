''' <summary>
''' Thirteen button-set identifiers, numbered implicitly from 0 (AbortRetryIgnore) to 12
''' (StoprunCancel).
''' </summary>
Public Enum ButtonResourceId
	AbortRetryIgnore
	OK
	OKCancel
	RetryCancel
	YesNo
	YesNoCancel
       EjectrackCancel
       ChangerackCancel
       InsertrackCancel
       EjectchipCancel
	Help
	IgnoreTools
	StoprunCancel
End Enum
