''' <summary>
''' Holds an ICmdIfcReader supplied through the Friend constructor and forwards every call to it
''' unchanged, returning its result. ByRef min, max and errorOccurred arguments are passed straight
''' through, so the underlying reader fills them in. The class keeps no other state, so defaults,
''' failures and the meaning of Boolean results are those of the wrapped reader. The GetOverfill,
''' GetTimeRange and GetVolRange overloads map one-to-one onto the reader's overloads, adding an
''' index or an error flag. GetSetting's instrumentSpecific flag defaults to True. Because the
''' constructor is Friend, only this assembly can create instances.
''' </summary>
Public Class CmdIfcReader

	Private _cmdIfcIniReference As ICmdIfcReader

	Friend Sub New(ByVal cmdIfcIniReference As ICmdIfcReader)
		_cmdIfcIniReference = cmdIfcIniReference
	End Sub


	Public Function GetCmdIniIntValue(ByVal cmd As String, ByVal key As String) As Integer

		Return _cmdIfcIniReference.GetCmdIniIntValue(cmd, key)

	End Function

	Public Function GetCmdIniIntRange(ByVal cmd As String, ByVal key As String, ByRef min As Integer, ByRef max As Integer) As Boolean

		Return _cmdIfcIniReference.GetCmdIniIntRange(cmd, key, min, max)

	End Function


	Public Function GetCmdIniRealRange(ByVal cmd As String, ByVal key As String, ByRef min As Double, ByRef max As Double) As Boolean

		Return _cmdIfcIniReference.GetCmdIniRealRange(cmd, key, min, max)

	End Function


	Public Function GetCmdIniString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String

		Return _cmdIfcIniReference.GetCmdIniString(section, key, defaultValue)

	End Function


	Public Function GetDissTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean

		Return _cmdIfcIniReference.GetDissTimeRange(cmd, min, max)

	End Function


	Public Function GetFlowRange(ByRef min As Integer, ByRef max As Integer) As Boolean

		Return _cmdIfcIniReference.GetFlowRange(min, max)

	End Function


	Public Function GetOverfill(ByVal cmd As String) As Integer

		Return _cmdIfcIniReference.GetOverfill(cmd)

	End Function

	Public Function GetOverfill(ByVal cmd As String, ByRef errorOccurred As Boolean) As Integer

		Return _cmdIfcIniReference.GetOverfill(cmd, errorOccurred)

	End Function

	Public Function GetOverfill(ByVal cmd As String, ByVal InjectionIndex As Integer) As Integer

		Return _cmdIfcIniReference.GetOverfill(cmd, InjectionIndex)

	End Function

	Public Function GetOverfill(ByVal cmd As String, ByVal injectionIndex As Integer, ByRef errorOccurred As Boolean) As Integer

		Return _cmdIfcIniReference.GetOverfill(cmd, injectionIndex, errorOccurred)

	End Function

	Public Function GetSetting(ByVal section As String, ByVal key As String, Optional ByVal instrumentSpecific As Boolean = True) As String

		Return _cmdIfcIniReference.GetSetting(section, key, instrumentSpecific)

	End Function

	Public Function GetTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean

		Return _cmdIfcIniReference.GetTimeRange(cmd, min, max)

	End Function


	Public Function GetTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer, ByVal timeIndex As Integer) As Boolean

		Return _cmdIfcIniReference.GetTimeRange(cmd, min, max, timeIndex)

	End Function

	Public Function GetVolRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean

		Return _cmdIfcIniReference.GetVolRange(cmd, min, max)

	End Function

	Public Function GetVolRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer, ByVal volumeIndex As Integer) As Boolean

		Return _cmdIfcIniReference.GetVolRange(cmd, min, max, volumeIndex)

	End Function

	Public Function GetCalculatedVolume( _
	ByVal commandName As String, _
	ByVal volumeIndex As Integer, _
	ByVal variableList As String) As Integer

		Return _cmdIfcIniReference.GetCalculatedVolume(commandName, volumeIndex, variableList)

	End Function


	Public Function GetDefinedParameterId( _
	ByVal commandName As String, _
	ByVal definedParameterName As String, _
	ByVal defaultValue As String) As String

		Return _cmdIfcIniReference.GetDefinedParameterId(commandName, definedParameterName, defaultValue)

	End Function


	Public Sub GetDefinedParameterIntegerRange( _
	ByVal commandName As String, _
	ByVal definedParameterName As String, _
	ByRef min As Integer, _
	ByRef max As Integer)

		_cmdIfcIniReference.GetDefinedParameterIntegerRange(commandName, definedParameterName, min, max)

	End Sub


	Public Sub GetDefinedParameterSingleRange( _
	ByVal commandname As String, _
	ByVal definedParameterName As String, _
	ByRef min As Single, _
	ByRef max As Single)

		_cmdIfcIniReference.GetDefinedParameterSingleRange(commandname, definedParameterName, min, max)

	End Sub


End Class
