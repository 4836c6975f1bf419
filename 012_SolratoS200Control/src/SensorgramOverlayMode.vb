''' <summary>
''' Three curve-display choices, numbered implicitly from ShowAllCurves as 0 to ShowCurvesOfSameType
''' as 2.
''' </summary>
Public Enum SensorgramOverlayMode
	ShowAllCurves
	ShowOnlyActiveCurve
	ShowCurvesOfSameType
End Enum
