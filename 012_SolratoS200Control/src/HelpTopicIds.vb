''' <summary>
''' Help topic identifiers.
''' </summary>
Public Class HelpTopicIds

	''' <summary>
	''' Topic name without the "Control_" prefix that MyShowHelpTopic adds.
	''' </summary>
	Public Const VacuumUnitFailure As String = "VacuumFailure"

End Class
