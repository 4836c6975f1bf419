Imports System.Runtime.InteropServices

''' <summary>
''' Continuous is zero and therefore the value of an unset field.
''' </summary>
Public Enum RunMode
	''' <summary>Continuous run</summary>
	Continuous
	''' <summary>Screen run</summary>
	Screen
	''' <summary>Run in stealth mode, i.e. using the pause command</summary>
	Stealth
	''' <summary>Simulated continuous run</summary>
	SimContinuous
	''' <summary>Simulated screen run</summary>
	SimScreen
End Enum 'RunMode
