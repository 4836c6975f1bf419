' Models one injection step of a run program: a named solution, a contact time in seconds and a
' flow rate. The step is saved as a single text line and read back with a shared regex, and it is
' edited through InjectDialogBox. When the method is built, the step emits its inject lines and
' registers the solution's position with enough volume. It also leaves the flow, the volume and
' the report point name in the shared CommandEnvironment. Verify checks the flow before the
' contact time because the contact-time check needs the parsed flow.
Option Strict On
Option Explicit On 

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

Imports System.Text.RegularExpressions
Imports System.Text

Imports Solrato.S200.Control.ApplicationManagement.Utilities


Friend Class InjectCommand
	Inherits CommandBase

	Private _solutionName As String = ""
	Private _contactTime As Integer = InjectSupport.DEFAULT_CONTACTTIME	' seconds
	Private _flowRate As Integer = FlowSupport.DEFAULT_FLOW		' microlitres per minute 

	Private Const _COMMAND_NAME As String = "INJECT"

	''' <summary>
	''' Built once in the shared constructor and used by every TryLoadFromDefinition call.
	''' </summary>
	Private Shared _parseDefinitionRegex_st As Regex

	Shared Sub New()
		' Accepts text such as INJECT "Buffer A" 120 5 in any letter case, with extra whitespace
		' allowed. The greedy name group reaches the last quote that is followed by two numbers,
		' so a name containing quotes still loads. Because of Singleline, the name may also span
		' line breaks.
		Dim parseDataTemplateRegex As Regex = New Regex( _
			"\A\s*" _
			 & Regex.Escape(_COMMAND_NAME) _
			 & "\s+\x22(?<solutionName>.+)\x22" _
			 & "\s+(?<contactTime>\d+)" _
			 & "\s+(?<flow>\d+)" _
			 & "\s*\Z", _
			RegexOptions.IgnoreCase Or RegexOptions.Singleline)

		_parseDefinitionRegex_st = parseDataTemplateRegex

	End Sub

	Property SolutionName() As String
		Get
			Return _solutionName
		End Get
		Set(ByVal value As String)
			_solutionName = value
		End Set
	End Property

	Property ContactTime() As Integer
		Get
			Return _contactTime
		End Get
		Set(ByVal value As Integer)
			_contactTime = value
		End Set
	End Property

	Property FlowRate() As Integer
		Get
			Return _flowRate
		End Get
		Set(ByVal value As Integer)
			_flowRate = value
		End Set
	End Property

	Public Overrides Function ShowAddCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean
		Using dialog As InjectDialogBox = New InjectDialogBox
			dialog.InitializeDialog(Me, False)
			If dialog.ShowDialog(parent) = DialogResult.OK Then
				Return True
			End If
		End Using
		Return False
	End Function

	Public Overrides Function ShowEditCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean
		Using dialog As InjectDialogBox = New InjectDialogBox
			dialog.InitializeDialog(Me, True)
			If dialog.ShowDialog(parent) = DialogResult.OK Then
				Return True
			End If
		End Using
		Return False
	End Function

	Public Overrides ReadOnly Property CommandType() As CommandTypes
		Get
			Return CommandTypes.Inject
		End Get
	End Property

	''' <summary>
	''' Writes exactly the layout the parse regex expects, so the output of this method loads again
	''' through TryLoadFromDefinition.
	''' </summary>
	Public Overrides Function GetSaveDefinition() As String
		Dim result As StringBuilder = New StringBuilder(_COMMAND_NAME)
		result.Append(" ")
		result.Append(""""c)
		result.Append(_solutionName)
		result.Append(""""c)
		result.Append(" ")
		result.Append(_contactTime.ToString())
		result.Append(" ")
		result.Append(_flowRate.ToString())
		Return (result.ToString())
	End Function

	Public Overrides Function TryLoadFromDefinition(ByVal definition As String) As CommandBase

		' A non-matching line returns Nothing, which lets the caller try other command types on
		' the same definition.
		Dim parseDataTemplateMatch As Match = _parseDefinitionRegex_st.Match(definition)

		If parseDataTemplateMatch.Success = False Then
			Return Nothing
		End If

		Dim result As InjectCommand = New InjectCommand
		With result
			._solutionName = parseDataTemplateMatch.Groups("solutionName").Value

			Dim contactTimeString As String = parseDataTemplateMatch.Groups("contactTime").Value
			' The regex guarantees digits only, but a run of digits too large for Integer makes
			' CInt throw instead of returning Nothing.
			._contactTime = CInt(contactTimeString)

			Dim flowString As String = parseDataTemplateMatch.Groups("flow").Value
			._flowRate = CInt(flowString)
		End With

		Return result
	End Function

	Public Overrides Function CreateMDLMethodDefinition _
		  (ByVal subMethod As MDLSubMethod, _
		   ByVal settings As Cycle, _
		   ByVal commandEnvironment As CommandEnvironment) _
		As String

		Dim positionVariable As String = commandEnvironment.GetPositionId(_solutionName)


		' Calculate injection(volume) from contact time and flow 

		Dim injectionVolume As Integer = CInt((_contactTime * _flowRate) / 60)
		' The position is reserved with extra volume, while the emitted lines inject only
		' injectionVolume.
		Dim injectionOverfillVolume As Integer = injectionVolume + InjectSupport.OverfillVolume

		' Add inject definition

		Dim result As StringBuilder = New StringBuilder
		result.Append("! -- Inject ")
		result.Append(_solutionName)
		result.Append(vbLf)
		' The report point name is read here, before SetNextReportPointName below, so these lines
		' use the name left by the preceding step.
		result.Append(InjectSupport.GetMethodLines("$(" & positionVariable & ")", injectionVolume, _flowRate, commandEnvironment.GetReportPointName))

		subMethod.AddPositionVariable(positionVariable, commandEnvironment.RegionName, _solutionName, injectionOverfillVolume, False, False, False, False, "", Nothing)

		' These values stay in the shared environment after this step returns.
		commandEnvironment.LastFlow = _flowRate
		commandEnvironment.LastInjectionVolume = injectionVolume

		commandEnvironment.SetNextReportPointName(_solutionName, False)

		Return (result.ToString)
	End Function

	Public Overrides Sub GetUserInterfaceDisplayFields _
	  (ByRef command As String, _
		ByRef solution As String, _
		ByRef contactTime As String, _
		ByRef flow As String)

		command = _COMMAND_NAME
		solution = _solutionName
		contactTime = _contactTime.ToString()
		flow = _flowRate.ToString()
	End Sub

	Public Overrides Function Verify(ByRef returnedErrorMessage As String) As Boolean

		Dim flow As Integer

		' The order of these checks matters, because the contact-time check takes the flow already
		' parsed here.
		If VerifySolutionName(_solutionName, "Solution", _solutionName, returnedErrorMessage) = False Then
			Return False
		End If

		If FlowSupport.ParseAndVerifyFlow(_flowRate.ToString(), flow, returnedErrorMessage) = False Then
			Return False
		End If

		' Writes the parsed contact time back into _contactTime.
		If InjectSupport.ParseAndVerifyContactTime(_contactTime.ToString(), flow, _contactTime, returnedErrorMessage) = False Then
			Return False
		End If

		' OK

		Return True
	End Function

End Class
