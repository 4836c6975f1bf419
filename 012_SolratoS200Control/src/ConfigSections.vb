''' <summary>Identifiers of configuration sections.</summary>
Public Enum ConfigSections
	''' <summary>
	''' Config is zero and therefore the value of an unset field.
	''' </summary>
	Config
	Timing
	Test
	Preferences
	Schedules
	ServiceSchedules
End Enum
