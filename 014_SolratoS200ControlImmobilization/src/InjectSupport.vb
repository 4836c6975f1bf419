' Keeps the configured method-text template for inject steps and its volume limits, both read once
' by the shared constructor from the Inject section of the wizard definition. GetMethodLines fills
' the template's placeholders for one injection. ParseAndVerifyContactTime turns the volume limits
' into a contact-time range for a given flow. InjectCommand and InjectDialogBox both call these
' members.
Option Compare Text
Option Strict On
Option Explicit On 

Imports System.Text

Imports Solrato.S200.Control.ApplicationManagement.Mdl

Imports System.Windows.Forms


Friend Class InjectSupport

	Public Shared ReadOnly Property MinVolume() As Integer
		Get
			Return _minVolume
		End Get
	End Property

	Public Shared ReadOnly Property MaxVolume() As Integer
		Get
			Return _maxVolume
		End Get
	End Property

	Public Shared ReadOnly Property OverfillVolume() As Integer
		Get
			Return _overfillVolume
		End Get
	End Property

#Region "Private"

	''' <summary>
	''' Runs before the first use of any shared property or method. An exception here surfaces as a
	''' TypeInitializationException at that use.
	''' </summary>
	Shared Sub New()
		Dim commandConfiguration As Solrato.S200.Control.InstrumentManagement.CommandConfiguration = Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance.CommandConfiguration
		_methodLines = CType(WizardDefinition_gb, Solrato.S200.Control.ApplicationManagement.XmlBagCollection).GetString(_INJECT_SECTION, _METHODLINES_KEY)

		' The raw MethodLines text is parsed into a section so the limits of its Pos position
		' variable can be read. _methodLines is then replaced with the section's own method lines,
		' which GetMethodLines fills in.
		Dim inject As Solrato.S200.Control.ApplicationManagement.Mdl.MDLSection = New Solrato.S200.Control.ApplicationManagement.Mdl.MDLSection(_methodLines)

		Dim pv As Solrato.S200.Control.ApplicationManagement.Mdl.MDLSectionPositionVariable = inject.GetPositionVariable(_POSITION_VARIABLE)

		_minVolume = pv.MinVolume
		_maxVolume = pv.MaxVolume
		_overfillVolume = pv.Overfill

		_methodLines = inject.MethodLines
	End Sub

	Private Shared _methodLines As String
	Private Shared _minVolume As Integer
	Private Shared _maxVolume As Integer
	Private Shared _overfillVolume As Integer

	Private Const _INJECT_SECTION As String = "Inject"

	Private Const _METHODLINES_KEY As String = "MethodLines"
	Private Const _POSITION_VARIABLE As String = "Pos"
	Private Const _VOLUME_VARIABLE As String = "Vol"
	Private Const _FLOW_VARIABLE As String = "Flow"
	Private Const _RPOINTNAME_VARIABLE As String = "RPointName"

#End Region

	''' <summary>
	''' Plain text replacement, Pos first. A value inserted early that contains a later placeholder
	''' is replaced too. InjectCommand passes a placeholder as the position, so $(Pos) becomes a
	''' reference to the command's own position variable.
	''' </summary>
	Public Shared Function GetMethodLines _
			  (ByVal positionName As String, _
			   ByVal volume As Integer, _
			   ByVal flow As Integer, _
			   ByVal reportPointName As String) _
		As String

		'	Variables to replace in MDL
		'	$(Vol) 
		'	$(Flow)

		Dim result As String

		result = Replace(_methodLines, "$(" & _POSITION_VARIABLE & ")", positionName)
		result = Replace(result, "$(" & _VOLUME_VARIABLE & ")", volume.ToString)
		result = Replace(result, "$(" & _FLOW_VARIABLE & ")", flow.ToString)
		result = Replace(result, "$(" & _RPOINTNAME_VARIABLE & ")", reportPointName)

		Return result
	End Function

	Public Const DEFAULT_CONTACTTIME As Integer = 420

	Public Shared Function ParseAndVerifyContactTime _
	  (ByVal contactTimeString As String, _
	   ByVal flow As Integer, _
	   ByRef returnedContactTime As Integer, _
	   ByRef returnedErrorMessage As String) _
	 As Boolean

		Dim contactTime As Integer
		Dim flowSafe As Integer = System.Math.Max(1, flow)		' Prevent divide by zero

		' Volume V at flow f takes 60 × V / f seconds. For example, with MinVolume 10, MaxVolume
		' 200 and flow 10, valid times run from 60 to 1200 s. Higher flows narrow the range, and a
		' flow of 0 or below is treated as 1.
		Dim intMinContactTime As Integer = CInt(60.0 * MinVolume / flowSafe)
		Dim intMaxContactTime As Integer = CInt(60.0 * MaxVolume / flowSafe)

		If TryParseInteger(contactTimeString, contactTime) = False Then
			' Unparseable text gets the lowest integer so it fails the lower bound and receives
			' the same range message.
			contactTime = Integer.MinValue
		End If

		If (contactTime < intMinContactTime) OrElse _
		   (contactTime > intMaxContactTime) Then

			' The message shows flowSafe, so a flow of 0 is reported as 1 µl/min.
			returnedErrorMessage = "Invalid contact time. Valid range " _
				& intMinContactTime.ToString _
				& " - " _
				& intMaxContactTime.ToString _
				& " at flow rate " _
				& flowSafe.ToString _
				& " µl/min (integer values only)"

			Return False
		End If

		' OK

		returnedContactTime = contactTime
		Return True
	End Function

End Class
