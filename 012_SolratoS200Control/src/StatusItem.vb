''' --------------------------------------------------------------------
''' <summary> Enumerates the status items.</summary>
''' <remarks>
''' ProgressBar=Status bar information about current procedure
''' Countdown=Status bar information about estimated time for completing procedure
''' Dock=Status bar message about dock status
''' Chip=Status bar message about current chip 
''' Run=Status bar information about running method
''' RunPart=Status bar information about running part
''' Abort=Status bar information about aborting
''' Standby=Standby message
''' LowerLeftPanelStatus=Text in left of status bar
''' RackTemperature=Rack temperature
''' </remarks>
''' --------------------------------------------------------------------
Public Enum StatusItem
	''' <summary>
	''' Items are numbered from zero in declaration order. The remarks above describe each item
	''' and must follow any change to the members.
	''' </summary>
	ProgressBar
	Countdown
	Dock
	Chip
	Run
	RunPart
	Abort
	Standby
	LowerLeftPanelStatus
	RackTemperature
End Enum
