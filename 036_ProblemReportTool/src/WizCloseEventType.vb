''' <summary>
''' Outcomes by which a wizard close can happen, with explicit numeric values.
''' </summary>
Public Enum WizCloseEventType
	WIZARD_COMPLETED = 0
	WIZARD_CANCELLED = 1
	FORCE_CLOSE = 2
End Enum
