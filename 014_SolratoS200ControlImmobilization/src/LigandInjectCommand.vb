' Builds the MDL method text for the one ligand injection in an immobilization method, picking an
' aim-for-target-level injection, a fixed contact time and flow injection, or a blank according to
' the cycle's procedure. Both injecting paths follow the same steps. They register the positions
' they use on the sub-method and emit mixing lines when the ligand is diluted. They then append
' the injection lines and record flow, injected volume and the ligand report point in the command
' environment. The command holds no parameters, so it saves and loads as its bare name.
Imports System
Imports System.Text
Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.Data.ControlDataManagement

''' <remarks>
'''   Handles injection of the ligand solution, the command is LigandInject in the commandfile.
''' </remarks>
Friend Class LigandInjectCommand
	Inherits CommandBase
	''' <summary>
	''' Limits and overfill of the Pos position variable in the pulse-inject template, filled once
	''' by the shared constructor and exposed through the read-only properties below.
	''' </summary>
	Private Shared _minPulseVolume As Integer
	Private Shared _maxPulseVolume As Integer
	Private Shared _pulseOverfillVolume As Integer
	Private Const _COMMAND_NAME As String = "LIGANDINJECT"
	Private Const _LIGANDINJECT_SECTION As String = "LigandInject"
	Private Const _PULSEINJECTLINES_KEY As String = "PulseInjectLines"
	Private Const _AIMFORLIGANDLEVELLINES_KEY As String = "AimForLigandLevelLines"
	Private Const _INJECT_POSITION_VARIABLE As String = "Pos"
	Private Const _VOLUME_VARIABLE As String = "Vol"
	Private Const _FLOW_VARIABLE As String = "Flow"
	Private Const _REPORTPOINTNAME_VARIABLE As String = "RPointName"
	Private Const _TARGETLEVEL_VARIABLE As String = "TargetLevel"
	Private Const _CYCLE_VARIABLE As String = "Cycle"

	''' <summary>
	''' Accepts only whole numbers from AIMFOR_MIN to AIMFOR_MAX. Text that doesn't parse becomes
	''' Integer.MinValue so it takes the same range-failure branch and message, and
	''' returnedTargetLevel is left untouched whenever False is returned.
	''' </summary>
	Public Shared Function ParseAndVerifyTargetLevel(ByVal targetLevelText As String, ByRef returnedTargetLevel As Integer, ByRef returnedErrorMessage As String) As Boolean
		Dim iTarget As Integer
		If Not TryParseInteger(targetLevelText, iTarget) Then
			iTarget = Integer.MinValue
		End If
		If iTarget < AIMFOR_MIN OrElse iTarget > AIMFOR_MAX Then
			returnedErrorMessage = "Invalid target level. Valid range " & AIMFOR_MIN.ToString & " - " & AIMFOR_MAX.ToString &  " (integer values only)"
			Return False
		End If
		returnedTargetLevel = iTarget
		Return True
	End Function

	''' <summary>
	''' Fills the pulse-inject template with position, volume, flow and report point name and
	''' returns the substituted lines; the position goes in exactly as passed, unlike the private
	''' builders below, which wrap the id as $(id).
	''' </summary>
	Public Shared Function GetPulseInjectMDLLines(ByVal position As String, ByVal volume As Integer, ByVal flow As Integer, ByVal reportPointName As String) As String
		Dim mdlSection As New MDLSection(CType(WizardDefinition_gb, XmlBagCollection).GetString(_LIGANDINJECT_SECTION, _PULSEINJECTLINES_KEY))
		mdlSection.AddVariable(_INJECT_POSITION_VARIABLE, position)
		mdlSection.AddVariable(_VOLUME_VARIABLE, volume.ToString)
		mdlSection.AddVariable(_FLOW_VARIABLE, flow.ToString)
		mdlSection.AddVariable(_REPORTPOINTNAME_VARIABLE, reportPointName)
		mdlSection.SubstituteVariables(True)
		Return mdlSection.MethodLines
	End Function

	Public Shared ReadOnly Property MinPulseVolume() As Integer
		Get
			Return _minPulseVolume
		End Get
	End Property

	Public Shared ReadOnly Property MaxPulseVolume() As Integer
		Get
			Return _maxPulseVolume
		End Get
	End Property

	Public Shared ReadOnly Property PulseOverfillVolume() As Integer
		Get
			Return _pulseOverfillVolume
		End Get
	End Property

	''' <summary>
	''' Runs once before first use of the type; the limits come from the pulse-inject template,
	''' while CreateAimForMDLMethodDefinition reads its own limits from the aim-for template on
	''' every call.
	''' </summary>
	Shared Sub New()
		Dim mdlSection As New MDLSection(CType(WizardDefinition_gb, XmlBagCollection).GetString(_LIGANDINJECT_SECTION, _PULSEINJECTLINES_KEY))
		Dim volumeVariable As MDLSectionPositionVariable = mdlSection.GetPositionVariable(_INJECT_POSITION_VARIABLE)
		_minPulseVolume = volumeVariable.MinVolume
		_maxPulseVolume = volumeVariable.MaxVolume
		_pulseOverfillVolume = volumeVariable.Overfill
	End Sub

       ''' <summary>
       ''' CreateMDLMethodDefinition clears AimForLigandLevel before calling here, so a new
       ''' AimForTargetLevel is built from settings on each generation.
       ''' </summary>
       Private Function CreateAimForMDLMethodDefinition(ByVal subMethod As MDLSubMethod, ByVal settings As Cycle, ByVal commandEnvironment As CommandEnvironment) As String
           Dim position As String
           Dim volumeVariable As MDLSectionPositionVariable
           Dim mdlSection As New MDLSection(CType(WizardDefinition_gb, XmlBagCollection).GetString(_LIGANDINJECT_SECTION, _AIMFORLIGANDLEVELLINES_KEY))

           If settings.AimForLigandLevel Is Nothing Then
               settings.AimForLigandLevel = New AimForTargetLevel(settings)
           End If
           volumeVariable = mdlSection.GetPositionVariable(_INJECT_POSITION_VARIABLE)

           ' The requested volume must lie within the aim-for template's MinVolume..MaxVolume,
           ' both ends included; otherwise generation stops with an exception carrying the
           ' requested volume and the range.
           If settings.AimForLigandLevel.MaxLigandVolume < volumeVariable.MinVolume OrElse volumeVariable.MaxVolume < settings.AimForLigandLevel.MaxLigandVolume Then
               Throw New ImmobilizationException(ImmobilizationExceptionType.LoadVolumeForPulseInjectIsOutOfRange, New String() {"RequestedVol=" & settings.AimForLigandLevel.MaxLigandVolume, "Range: " & volumeVariable.MinVolume & " - " & volumeVariable.MaxVolume})
           End If

           ' realVolume is what is injected and recorded; totalVolume adds the template overfill
           ' and is what the position must hold, e.g. 100 requested plus an overfill of 30 gives
           ' 130.
           Dim realVolume As Integer = settings.AimForLigandLevel.MaxLigandVolume
           Dim totalVolume As Integer = realVolume + volumeVariable.Overfill

           Dim methodLines As New System.Text.StringBuilder
           methodLines.Append("! -- LigandInject Aim for target level: ")
           methodLines.Append(settings.LigandSolution)
           methodLines.Append(ControlChars.Lf)

           ' With dilution three positions take part: the neat ligand, the diluting solution and a
           ' fresh mixing position from GetPositionId(Nothing), which the injection then draws
           ' from.
           If settings.DiluteLigand Then
               ' Diluting ligand, see if new mixing is needed
               Dim ligandPosition As String = commandEnvironment.GetPositionId(settings.LigandSolution)
               Dim diluter As String = commandEnvironment.GetPositionId(settings.DiluteWithSolution)
               position = commandEnvironment.GetPositionId(Nothing)

               Dim totalMixVolume As Integer
               Dim ligandVolume As Integer
               Dim diluterVolume As Integer
               Dim extraVolume As Integer

               ' Mixing lines go first so the mixture exists before the injection uses it; the
               ' four volume variables are read only after this call, and their values then are
               ' the amounts registered for each position below.
               methodLines.Append(MixSupport.GetMethodLines("$(" & ligandPosition & ")", "$(" & diluter & ")", "$(" & position & ")", totalVolume, settings.DiluteWithPercent, totalMixVolume, ligandVolume, diluterVolume, extraVolume))

               methodLines.Append(ControlChars.Lf)

               subMethod.AddPositionVariable(ligandPosition, commandEnvironment.RegionName, settings.LigandSolution, ligandVolume, False, False, False, False, "", Nothing)
               subMethod.AddPositionVariable(diluter, commandEnvironment.RegionName, settings.DiluteWithSolution, diluterVolume, False, False, False, False, "", Nothing)
               subMethod.AddPositionVariable(position, commandEnvironment.RegionName, settings.LigandSolution & "/" & settings.DiluteWithSolution, totalMixVolume + extraVolume, totalVolume + extraVolume, True, False, "", Nothing)
           Else
               ' No dilution is needed
               position = commandEnvironment.GetPositionId(settings.LigandSolution)
               subMethod.AddPositionVariable(position, commandEnvironment.RegionName, settings.LigandSolution, totalVolume, True, False, False, False, "", Nothing)
           End If

           mdlSection.AddVariable(_FLOW_VARIABLE, settings.AimForLigandLevel.FlowRate.ToString)
           mdlSection.AddVariable(_VOLUME_VARIABLE, realVolume.ToString)
           mdlSection.AddVariable(_CYCLE_VARIABLE, settings.CycleNumber.ToString)
           mdlSection.AddVariable(_TARGETLEVEL_VARIABLE, settings.TargetLevel.ToString)
           mdlSection.AddVariable(_INJECT_POSITION_VARIABLE, "$(" & position & ")")
           mdlSection.AddVariable(_REPORTPOINTNAME_VARIABLE, commandEnvironment.GetReportPointName)
           mdlSection.SubstituteVariables(True)
           methodLines.Append(mdlSection.MethodLines)

           ' The environment keeps realVolume, not the overfilled total, alongside this
           ' injection's flow.
           commandEnvironment.LastFlow = settings.AimForLigandLevel.FlowRate
           commandEnvironment.LastInjectionVolume = realVolume
           commandEnvironment.SetLigandRPoint()
           Return methodLines.ToString
       End Function

       ''' <summary>
       ''' Builds the Time&amp;Flow injection. Volume is contact time times flow divided by 60,
       ''' rounded by CInt to nearest with ties to even: contact time 425 at flow 10 gives 70.83, so
       ''' 71. Overfill comes from InjectSupport.OverfillVolume rather than a template position
       ''' variable.
       ''' </summary>
       Private Function CreateSpecifiedContactTimeMDLMethodDefinition(ByVal subMethod As MDLSubMethod, ByVal settings As Cycle, ByVal commandEnvironment As CommandEnvironment) As String
           Dim position As String
           Dim realVolume As Integer = CInt(settings.ContactTime * settings.FlowRate / 60.0)
           Dim totalVolume As Integer = realVolume + InjectSupport.OverfillVolume
           Dim methodLines As New System.Text.StringBuilder
           methodLines.Append("! -- LigandInject Time&Flow ")
           methodLines.Append(settings.LigandSolution)
           methodLines.Append(ControlChars.Lf)

           If settings.DiluteLigand Then
               ' Diluting ligand, see if new mixing is needed
               Dim ligandPosition As String = commandEnvironment.GetPositionId(settings.LigandSolution)
               Dim diluter As String = commandEnvironment.GetPositionId(settings.DiluteWithSolution)
               position = commandEnvironment.GetPositionId(Nothing)

               Dim totalMixVolume As Integer
               Dim ligandVolume As Integer
               Dim diluterVolume As Integer
               Dim extraVolume As Integer

               methodLines.Append(MixSupport.GetMethodLines("$(" & ligandPosition & ")", "$(" & diluter & ")", "$(" & position & ")", totalVolume, settings.DiluteWithPercent, totalMixVolume, ligandVolume, diluterVolume, extraVolume))

               methodLines.Append(ControlChars.Lf)

               subMethod.AddPositionVariable(ligandPosition, commandEnvironment.RegionName, settings.LigandSolution, ligandVolume, False, False, False, False, "", Nothing)
               subMethod.AddPositionVariable(diluter, commandEnvironment.RegionName, settings.DiluteWithSolution, diluterVolume, False, False, False, False, "", Nothing)
               subMethod.AddPositionVariable(position, commandEnvironment.RegionName, settings.LigandSolution & "/" & settings.DiluteWithSolution, totalMixVolume + extraVolume, totalVolume + extraVolume, True, False, "", Nothing)
           Else
               ' No dilution is needed
               position = commandEnvironment.GetPositionId(settings.LigandSolution)
               subMethod.AddPositionVariable(position, commandEnvironment.RegionName, settings.LigandSolution, totalVolume, True, False, False, False, "", Nothing)
           End If
           ' InjectSupport receives the injected volume, not totalVolume, plus the cycle's own
           ' flow rate.
           methodLines.Append(InjectSupport.GetMethodLines("$(" & position & ")", realVolume, settings.FlowRate, commandEnvironment.GetReportPointName))
           commandEnvironment.LastFlow = settings.FlowRate
           commandEnvironment.LastInjectionVolume = realVolume
           commandEnvironment.SetLigandRPoint()
           Return methodLines.ToString
       End Function

       Public Overrides Function ShowAddCommandDialogBox(ByVal parent As Form) As Boolean
           Return False
       End Function

       Public Overrides Function ShowEditCommandDialogBox(ByVal parent As Form) As Boolean
           Beep()
           Return False
       End Function

       Public Overrides ReadOnly Property CommandType() As CommandTypes
           Get
               Return CommandTypes.LigandInject
           End Get
       End Property

       'GetSaveDefinition returns the method string of the command.
       Public Overrides Function GetSaveDefinition() As String
           ' Only the command name is written; TryLoadFromDefinition recognizes it, and nothing
           ' else about the injection lives in the method text.
           Return _COMMAND_NAME
       End Function

       Public Overrides Function TryLoadFromDefinition(ByVal definition As String) As CommandBase
           ' Compares the trimmed line with LIGANDINJECT ignoring case, so ' ligandinject ' loads;
           ' any other line gives Nothing so the caller can try the next command type.
           If [String].Compare(definition.Trim, _COMMAND_NAME, True) = 0 Then
               Return New LigandInjectCommand
           End If
           Return Nothing
       End Function

       'CreateMDLMethodDefinition creates the method lines of the ligand injection.
       'The lines depend on the chosen procedure:
       '"Aim for target level", "Time&Flow" or "Blank".
       Public Overrides Function CreateMDLMethodDefinition(ByVal subMethod As MDLSubMethod, ByVal settings As Cycle, ByVal commandEnvironment As CommandEnvironment) As String
           'Sets the aim for ligand level to nothing.
           settings.AimForLigandLevel = Nothing
           ' A procedure not listed falls through to Nothing. Blank returns a single comment line,
           ' registers no position and leaves the environment's last flow and volume as they were.
           Select Case settings.Procedure
               Case ImmobilizationProcedure.TargetLevel
                   Return CreateAimForMDLMethodDefinition(subMethod, settings, commandEnvironment)
               Case ImmobilizationProcedure.Blank
                   Return "! -- Blank - No ligand is injected"
               Case ImmobilizationProcedure.TimeAndFlow
                   Return CreateSpecifiedContactTimeMDLMethodDefinition(subMethod, settings, commandEnvironment)
           End Select
           Return Nothing
       End Function
       'GetUserInterfaceDisplayFields gets the strings for displaying the action
       'in the UI. The ligand solution is specified in "Immobilization Setup".
	Public Overrides Sub GetUserInterfaceDisplayFields(ByRef command As String, ByRef solution As String, ByRef contactTime As String, ByRef flow As String)
		command = _COMMAND_NAME
		solution = "Specified in Immobilization Setup"
		' Empty contact time and flow make Method.CreatePrintoutXML leave out those attributes for
		' this command.
		contactTime = ""
		flow = ""
	End Sub

	''' <summary>
	''' Always passes; the volume range is checked only when method lines are generated.
	''' </summary>
	Public Overrides Function Verify(ByRef returnedErrorMessage As String) As Boolean
		Return True
	End Function
End Class
