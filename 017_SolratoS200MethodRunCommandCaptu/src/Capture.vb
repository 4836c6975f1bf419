' Defines a method command that keeps its settings as named data objects in the base command,
' seeds them from the capture configuration's defaults and limits, and turns them into instruction
' text, parameter lists, cycle labels and verification messages. Initialize loads the
' configuration section, narrows its limits to the instrument's ranges, sets the identity, gets
' the detection adapter, creates the data objects and then corrects the flow path. The predip,
' extra wash and stabilization flags add or remove their optional objects, so every method that
' reads one of those objects checks its flag first. Saving and loading handle the three flags
' before the data objects, so the optional objects already exist when LoadDataClassifierObjects
' runs.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.ConfigurationManagement
Imports System.Collections.Specialized
Imports System.Text
Imports System.Xml


''' -----------------------------------------------------------------------------
''' Project	 : Solrato.S200.MethodRun.CommandCapture
''' Class	 : Capture
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Command class that inherit from BaseCommand.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Capture
	Inherits BaseCommand
	
#Region "generic constructor"
	
	''' <summary>
	''' No data objects exist after construction; every property that reads a data object needs
	''' Initialize to have run first, because Initialize creates them.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub
#End Region
	
#Region "Command specifics"
	
#Region "private member"
	
	''' <summary>
	''' These three flags always match which optional objects exist: each setter stores the flag and
	''' then adds or removes the objects. SaveCommandSpecificData writes these backing fields
	''' directly, and LoadCommandSpecificData restores them through the properties so the objects
	''' are rebuilt.
	''' </summary>
	Private _useStabilizationPeriod As Boolean
	Private _useExtraWash As Boolean
	Private _usePredip As Boolean
	''' <summary>
	''' WithEvents lets _detectionAdapter_DetectionChanged run SetFlowPath whenever detection
	''' changes. The field stays Nothing until Initialize assigns it, and GetFlowPathMDLCode,
	''' GetCurrentFlowPathValues and SetFlowPath all dereference it, so none of them can run before
	''' Initialize.
	''' </summary>
	Private WithEvents _detectionAdapter As DetectionAdapter

	Private Const _COMMAND_NAME As String = "capt"
	''' <summary>
	''' Keys under which data objects are stored in the base command. The same strings become the
	''' descriptor names, and CreateFieldData and CreateSystemData register each object under its
	''' descriptor name. Every lookup must use these exact strings, spelled as they stand.
	''' </summary>
	Private Const _DYN_DATA_SOLUTION_NAME As String = "capt_solution"
	Private Const _DYN_DATA_POS As String = "capt_pos"
	Private Const _DYN_DATA_VOL As String = "capt_volume"
	Private Const _DYN_DATA_OVERFILL As String = "capt_overfill"
	Private Const _DYN_DATA_FLOW_RATE As String = "capt_flow_rate"
	Private Const _DYN_DATA_CONTACT_TIME As String = "capt_cont_time"
	Private Const _DYN_DATA_CONC As String = "capt_conc"
	Private Const _DYN_DATA_FLOW_PATH As String = "captflow_path"
	Private Const _DYN_DATA_DISSOCIATION_TIME As String = "capt_diss"
	Private Const _DYN_DATA_RPT_DISSOCIATION_END_TIME As String = "capt_end_diss"
	Private Const _DYN_DATA_PREDIP_SOLUTION As String = "capt_predip_solution"
	Private Const _DYN_DATA_PREDIP_POSITION As String = "capt_predip_pos"
	Private Const _DYN_DATA_PREDIP_VOLUME As String = "capt_predip_vol"
	Private Const _DYN_DATA_EXTRA_WASH_W_SOLUTION As String = "capt_extra_wash_sol"
	Private Const _DYN_DATA_EXTRA_WASH_POS As String = "capt_extra_wash_pos"
	Private Const _DYN_DATA_EXTRA_WASH_VOLUME As String = "capt_extra_wash_vol"
	Private Const _DYN_DATA_EXTRA_WASH_OVERFILL As String = "capt_extra_Wash_Ove"
	Private Const _DYN_DATA_STABILIZATION_PERIOD As String = "capt_stab"
	''' <summary>
	''' Keys into CaptureConfiguration.Instance.Constraints. AdjustConfigurationLimits can lower
	''' maxima and raise minima under these keys before CreateDynamicData reads them to build the
	''' value ranges, so the ranges reflect both the configuration and the instrument.
	''' </summary>
	Private Const _CONSTRAINT_MIN_CONTACT_TIME As String = "minContactTime"
	Private Const _CONSTRAINT_MAX_CONTACT_TIME As String = "maxContactTime"
	Private Const _CONSTRAINT_MIN_STABILIZATION_PERIOD As String = "minStabilizationPeriod"
	Private Const _CONSTRAINT_MAX_STABILIZATION_PERIOD As String = "maxStabilizationPeriod"
	Private Const _CONSTRAINT_MIN_VOLUME As String = "minVolume"
	Private Const _CONSTRAINT_MAX_VOLUME As String = "maxVolume"
	Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
	Private Const _CONSTRAINT_MAX_FLOW As String = "maxFlow"
	''' <summary>
	''' Keys into CaptureConfiguration.Instance.Settings that hold the defaults for a new command.
	''' The three "defaultUse..." entries are compared without regard to case against "Yes"; any
	''' other text leaves that option off.
	''' </summary>
	Private Const _SETTINGS_SOLUTION As String = "defaultSolution"
	Private Const _SETTINGS_CONTACT_TIME As String = "defaultContactTime"
	Private Const _SETTINGS_USE_STABILIZATION_PERIOD As String = "defaultUseStabilizationPeriod"
	Private Const _SETTINGS_STABILIZATION_PERIOD As String = "defaultStabilizationPeriod"
	Private Const _SETTINGS_FLOW As String = "defaultFlow"
	Private Const _SETTINGS_PREDIP As String = "defaultUsePredip"
	Private Const _SETTINGS_USE_EXTRA_WASH As String = "defaultUseExtraWash"
	Private Const _SETTINGS_EXTRA_WASH_SOLUTION As String = "defaultExtraWashSolution"
	Private Const _SETTINGS_DISSOCIATION_TIME As String = "defaultDissociationTime"
	''' <summary>
	''' Display texts. The field texts become each object's UiText, which GetCommandDetails prints
	''' before the colon; the flow rate and contact time texts are repeated inside the cycle labels
	''' built by GetCommandDataForCycle.
	''' </summary>
	Private Const _TEXT_SOLUTION As String = "Capture solution"
	Private Const _TEXT_CONTACT_TIME As String = "Contact time (s)"
	Private Const _TEXT_EXTRA_WASH_SOLUTION As String = "Extra wash solution"
	Private Const _TEXT_STABILIZATION_PERIOD As String = "Stabilization period (s)"
	Private Const _TEXT_PREDIP As String = "Predip"
	Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
	Private Const _TEXT_FLOW_PATH As String = "Flow path"
	Private Const _TEXT_DISSOCIATION_TIME As String = "Dissociation time (s)"
	''' <summary>
	''' "Yes" serves both as the value that switches an option on when settings are read and as the
	''' text GetCommandDetails prints for an option that is on.
	''' </summary>
	Private Const _USED_YES As String = "Yes"
	Private Const _USED_NO As String = "No"
	''' <summary>
	''' Section path that Initialize passes to ConfigurationManager.GetSection before any
	''' configuration value is read.
	''' </summary>
	Private Const CAPTURE_CONFIGURATION_SECTION_NAME As String = "commandCapture/captureConfiguration"
	''' <summary>
	''' Element names for the three flags in saved method XML. SaveCommandSpecificData writes them
	''' and LoadCommandSpecificData reads them back with SelectSingleNode, so both sides must use
	''' the same spelling, which is used here as it stands.
	''' </summary>
	Private Const _COMMAND_PREDIP As String = "predip"
	Private Const _COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME As String = "useStablizationPeriod"
	Private Const _COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME As String = "useExtraWash"
	''' <summary>
	''' Message keys looked up in the "verifyMessages" section through MessageManager. The texts
	''' come from that section; this class only passes GuiName, the value under test and, in some
	''' cases, the cycle name as arguments.
	''' </summary>
	Private Const _VERIFY_MESSAGE_SOLUTION As String = "InvalidSolution"
	Private Const _VERIFY_MESSAGE_CONTACT_TIME As String = "InvalidContactTime"
	Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
	Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
	Private Const _VERIFY_MESSAGE_EXTRAWASH_SOLUTION As String = "InvalidExtraWashSolution"
	Private Const _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW As String = "InvalidVolumeWithFixedFlowRate"
	Private Const _VERIFY_MESSAGE_CONTACT_TIME_RANGE As String = "ContactTimeRange"
	Private Const _VERIFY_MESSAGE_STABILZATION_PERIOD As String = "InvalidStabilizationPeriod"
	Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
	Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"
	Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
	Private Const _VERIFY_MESSAGE_CONCENTRATION As String = "InvalidConcentration"
	''' <summary>
	''' Used by GetCommandDetails and GetCommandSummary in place of a value when the field is
	''' variable, since the real value then comes from each cycle.
	''' </summary>
	Private Const _TEXT_VARIES_BY_CYCLE As String = "Varies by cycle"
	Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "
	
#End Region
#Region "command external properties"

	''' <summary>
	''' Integer codes accepted by GetFieldByEnum. Codes 3 and 4 point at optional objects, which
	''' exist only while extra wash or the stabilization period is switched on; any integer outside
	''' 0 to 4 yields Nothing.
	''' </summary>
	Enum FieldDataType As Integer

		solution = 0
		flowRate = 1
		contactTime = 2
		extraWashWith = 3
		stabilizationPeriod = 4

	End Enum
	
	' fields
	' solution
	
	Public Event SolutionNameChanged()
	''' <summary>
	''' Each of these is raised by the matching property setter after the stored value has changed.
	''' VariableStatusChanged is also raised when an optional flag changes and whenever the base
	''' class reports that a data object changed.
	''' </summary>
	Public Event ContactTimeChanged()
	Public Event UseStabilizationPeriodChanged()
	Public Event StabilizationPeriodChanged()
	Public Event PredipChanged()
	Public Event FlowRateChanged()
	Public Event ExtraWashChanged()
	Public Event UseExtraWashChanged()
	Public Event VariableStatusChanged()
	Public Event FlowPathChanged()
	
	''' <summary>
	''' Reads and writes the string inside the solution field. No event is raised here, unlike
	''' ContactTime and FlowRate.
	''' </summary>
	Public Property CaptureSolution() As String
		Get
			Return CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value
		End Get
		Set(ByVal Value As String)
			CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value = Value
		End Set
	End Property
	
	''' <summary>
	''' Default property that yields the solution as an instruction argument for one flow cell.
	''' GetFlowPathMDLCode is tested as a substring for the cell number: with flow path code "1,2",
	''' cell 2 gives the parameter identifier when the field is variable, or the name in double
	''' quotes, such as "Buffer" with its quotes; cell 3 gives an empty string.
	''' </summary>
	Default Public ReadOnly Property CaptureSolutionArgument(ByVal flowcell As Integer) As String
		Get
			Dim mdldata As String
			Dim dataclass As FieldData
			
			If GetFlowPathMDLCode.Contains(flowcell.ToString()) Then
				dataclass = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
				If dataclass.IsVariable Then
					mdldata = dataclass.ParameterIdentifier
				Else
					mdldata = """" & CaptureSolution & """"
				End If
			Else
				mdldata = ""
			End If
			Return mdldata
		End Get
	End Property
	
	''' <summary>
	''' Stores the integer inside the contact time range value and raises ContactTimeChanged.
	''' Whether the value lies in range is checked by the Verify methods, not here.
	''' </summary>
	Public Property ContactTime() As Integer
		Get
			Return CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
		End Get
		Set(ByVal Value As Integer)
			CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = Value
			RaiseEvent ContactTimeChanged()
		End Set
	End Property
	
	''' <summary>
	''' The flag is stored before UpdateExtraWashField runs, and both events fire last, so handlers
	''' see the flag and the objects already in step. Setting True again keeps the existing objects
	''' and their values, because UpdateExtraWashField only creates them when they are missing.
	''' </summary>
	Public Property useExtraWash() As Boolean
		Get
			Return _useExtraWash
		End Get
		Set(ByVal Value As Boolean)
			_useExtraWash = Value
			UpdateExtraWashField(Value)
			RaiseEvent UseExtraWashChanged()
			RaiseEvent VariableStatusChanged()
		End Set
	End Property
	
	''' <summary>
	''' The getter returns an empty string while extra wash is off, without touching the removed
	''' objects. The setter does not check the flag and always looks up the solution object, so
	''' SetDefaultValues checks useExtraWash before calling it.
	''' </summary>
	Public Property extraWash() As String
		Get
			If useExtraWash = True Then
				Return CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value
			Else
				Return ""
			End If
		End Get
		Set(ByVal Value As String)
			CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value = Value
		End Set
	End Property
	
	''' <summary>
	''' Same order as useExtraWash: flag, then the object is added or removed, then
	''' UseStabilizationPeriodChanged and VariableStatusChanged. Switching off discards the stored
	''' period; switching on again creates a fresh object seeded with the configured default.
	''' </summary>
	Public Property useStabilizationPeriod() As Boolean
		Get
			Return _useStabilizationPeriod
		End Get
		Set(ByVal Value As Boolean)
			_useStabilizationPeriod = Value
			UpdateStabilizationPeriodField(Value)
			RaiseEvent UseStabilizationPeriodChanged()
			RaiseEvent VariableStatusChanged()
		End Set
	End Property
	
	''' <summary>
	''' While the stabilization period is off, the getter takes no Return path, so Visual Basic
	''' returns the Integer default, 0. The setter silently ignores values and raises no event while
	''' it is off, so a caller has to enable the period before assigning it.
	''' </summary>
	Public Property stabilizationPeriod() As Integer
		Get
			If _useStabilizationPeriod = True Then
				Return CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
			End If
		End Get
		Set(ByVal Value As Integer)
			If _useStabilizationPeriod = True Then
				CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value = Value
				RaiseEvent StabilizationPeriodChanged()
			End If
		End Set
	End Property
	
	''' <summary>
	''' Unlike the other two option toggles, UpdatePredipFields does no existence check, so every
	''' True assignment builds the three predip objects again and adds them under the same keys.
	''' What a repeated add does depends on AddDataClassifierObject.
	''' </summary>
	Public Property Predip() As Boolean
		Get
			Return _usePredip
		End Get
		Set(ByVal Value As Boolean)
			_usePredip = Value
			UpdatePredipFields(Value)
			RaiseEvent PredipChanged()
		End Set
	End Property
	
	''' <summary>
	''' Stores the integer inside the flow rate range value and raises FlowRateChanged. The range
	''' limits come from the configuration after AdjustConfigurationLimits has clamped them.
	''' </summary>
	Public Property FlowRate() As Integer
		Get
			Return CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value
		End Get
		Set(ByVal Value As Integer)
			CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value = Value
			RaiseEvent FlowRateChanged()
		End Set
	End Property

	''' <summary>
	''' The flow path is a plain string. VerifyFlowPath accepts it only if GetCurrentFlowPathValues
	''' contains it, and SetFlowPath rewrites it through this setter, which raises FlowPathChanged.
	''' </summary>
	Public Property FlowPath() As String
		Get
			Return CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
		End Get
		Set(ByVal Value As String)
			CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value = Value
			RaiseEvent FlowPathChanged()
		End Set
	End Property
	
	''' <summary>
	''' Each Is...Variable property returns False when its object is absent instead of failing, so a
	''' caller can ask about an optional field while that field is switched off.
	''' </summary>
	Public ReadOnly Property IsSolutionVariable() As Boolean
		Get
			Dim dco As DataClassifierBase
			
			dco = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
			If dco Is Nothing Then
				Return False
			Else
				Return CType(dco, FieldData).IsVariable
			End If
		End Get
	End Property
	
	Public ReadOnly Property IsContactTimeVariable() As Boolean
		Get
			Dim dco As DataClassifierBase
			
			dco = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
			If dco Is Nothing Then
				Return False
			Else
				Return CType(dco, FieldData).IsVariable
			End If
		End Get
	End Property
	
	Public ReadOnly Property IsExtraWashSolutionVariable() As Boolean
		Get
			Dim dco As DataClassifierBase
			
			dco = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
			If dco Is Nothing Then
				Return False
			Else
				Return CType(dco, FieldData).IsVariable
			End If
		End Get
	End Property
	
	''' <summary>
	''' The stabilization object exists only while useStabilizationPeriod is True, so this property
	''' returns False whenever the period is off, whatever variable status the object had before it
	''' was removed.
	''' </summary>
	Public ReadOnly Property IsStabilizationPeriodVariable() As Boolean
		Get
			Dim dco As DataClassifierBase
			
			dco = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
			If dco Is Nothing Then
				Return False
			Else
				Return CType(dco, FieldData).IsVariable
			End If
		End Get
	End Property
	
	Public ReadOnly Property IsFlowRateVariable() As Boolean
		Get
			Dim dco As DataClassifierBase
			
			dco = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
			If dco Is Nothing Then
				Return False
			Else
				Return CType(dco, FieldData).IsVariable
			End If
		End Get
	End Property
	
#End Region
	
#Region "private methods"
	
       ''' <summary>
       ''' Narrows the shared configuration limits to the ranges the instrument interface reports,
       ''' writing the results back into the Constraints list. Each limit is only ever tightened: a
       ''' configured minimum below the instrument minimum is raised, and a configured maximum above
       ''' the instrument maximum is lowered. Initialize calls this before CreateDynamicData, so the
       ''' ranges built there use the clamped limits.
       ''' </summary>
       Private Sub AdjustConfigurationLimits()
           Dim min As Integer
           Dim max As Integer
           Dim constraints As KeyValueList
           Dim flowMin As Integer
           Dim flowMax As Integer
           Dim volMin As Integer
           Dim volMax As Integer
           Dim contactTimeMax As Integer
           Dim FlowForVol As Integer

           constraints = CaptureConfiguration.Instance.Constraints

           ' Flow rate limits. For example, a configured range of 1 to 200 with an instrument
           ' range of 5 to 100 becomes 5 to 100.
           MethodManager.Instance.CmdIfcReader.GetFlowRange(flowMin, flowMax)
           If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < flowMin Then
               constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = flowMin
           End If
           If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)) > flowMax Then
               constraints.ItemValue(_CONSTRAINT_MAX_FLOW) = flowMax
           End If

           ' flowMin and flowMax are reused here to hold the "Inject" volume range, which is then
           ' narrowed by the "Washpos" range. The result is the overlap of both: Washpos 10 to 200
           ' and Inject 20 to 150 give 20 to 150, which then clamps the volume constraints.
           MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", volMin, volMax, 1)
           MethodManager.Instance.CmdIfcReader.GetVolRange("Inject", flowMin, flowMax, 2)
           If volMin > flowMin Then
               flowMin = volMin
           End If
           If volMax < flowMax Then
               flowMax = volMax
           End If

           If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)) < flowMin Then
               constraints.ItemValue(_CONSTRAINT_MIN_VOLUME) = flowMin
           End If
           If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) > flowMax Then
               constraints.ItemValue(_CONSTRAINT_MAX_VOLUME) = flowMax
           End If
           ' Volume equals flow times time divided by 60, so the longest contact time that stays
           ' within the maximum volume is reached at the minimum flow. With a maximum volume of
           ' 100 and a minimum flow of 5, Floor(100 * 60 / 5) = 1200, and a configured maximum
           ' contact time of 1500 is lowered to 1200. A minimum flow of zero makes the division
           ' yield infinity or NaN, which CInt rejects with an OverflowException.
           FlowForVol = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
           contactTimeMax = CInt(System.Math.Floor((CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / FlowForVol))
           If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contactTimeMax Then
               constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contactTimeMax
           End If

           ' The stabilization period limits are clamped to the instrument's "Wait" time range,
           ' since GenerateMDLCode emits the period as a "Wait -b" line.
           MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", min, max)
           If CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < min Then
               constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = min
           End If
           If CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > max Then
               constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = max
           End If
       End Sub

       Private Sub CreateInternalDataPlaceholders()
           CreateDynamicData()
       End Sub

       ''' <summary>
       ''' Builds every data object a new command needs, in an order that matters: the capture
       ''' solution comes first because its Id is passed as the parent link in the position, volume
       ''' and overfill descriptors. The option flags are read from the settings and written to the
       ''' backing fields directly, so no change events fire during initialization, and the matching
       ''' Update... helpers then create or skip the optional objects.
       ''' </summary>
       Private Sub CreateDynamicData()
           Dim ddo As DynamicDataDescriptor
           Dim val As ValueBase
           Dim constraints As KeyValueList
           Dim settings As KeyValueList
           Dim captureSolutionId As String

           constraints = CaptureConfiguration.Instance.Constraints
           settings = CaptureConfiguration.Instance.Settings

           ' create capture solution dynamic data object
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_SOLUTION_NAME, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.solution, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.Capture _
           )
           ' The solution starts from the configured default name and is created as a fixed field,
           ' not a variable; SetVariableValues can change that later.
           val = New StringValue()
           CType(val, StringValue).Value = CType(settings.ItemValue(_SETTINGS_SOLUTION), String)
           captureSolutionId = CreateFieldData(ddo, val, Name, False, _TEXT_SOLUTION, FieldDataVisibility.MethodDefinition).Id

           ' create system data for position
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_POS, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.position, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               captureSolutionId, _
               SolutionType.NotASolution _
           )
           ' Position, volume and overfill are system data created as variables, so
           ' GenerateMDLCode, GetParamCode and GetTemplateCode always refer to them by identifier,
           ' and GetVariables includes them.
           val = New PositionValue()
           CreateSystemData(ddo, val, True)

           ' create system data for volume
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_VOL, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.volume, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               captureSolutionId, _
               SolutionType.NotASolution _
           )
           ' The volume range uses the clamped volume limits. No value is set here; VerifyRunMode,
           ' VerifyVolume and VerifyCaptureVolume verify the computed volume against this range,
           ' and GetCalculatedSystemDataValues supplies the value for each cycle.
           val = New IntegerRangeValue()
           CType(val, IntegerRangeValue).Min = CType(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
           CType(val, IntegerRangeValue).Max = CType(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
           CreateSystemData(ddo, val, True)

           ' create system data for Overfill
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_OVERFILL, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.overfill, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               captureSolutionId, _
               SolutionType.NotASolution _
           )
           ' The overfill value comes straight from the instrument interface for "Inject" with
           ' argument 2, the same call GetCalculatedSystemDataValues uses as the base overfill.
           val = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2))
           CreateSystemData(ddo, val, True)


           ' create field data for contact time
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_CONTACT_TIME, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Generic, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.NotASolution _
           )
           ' Default, minimum and maximum, in that order. The maximum may already have been
           ' lowered by AdjustConfigurationLimits so that contact time at minimum flow stays
           ' within the volume range.
           val = New IntegerRangeValue( _
               CType(settings.ItemValue(_SETTINGS_CONTACT_TIME), Integer), _
               CType(constraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME), Integer), _
               CType(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer) _
           )
           CreateFieldData(ddo, val, Name, False, _TEXT_CONTACT_TIME, FieldDataVisibility.MethodDefinition)

           
           ' create field data for flowrate
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_FLOW_RATE, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Generic, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.NotASolution _
           )
           val = New IntegerRangeValue( _
               CType(settings.ItemValue(_SETTINGS_FLOW), Integer), _
               CType(constraints.ItemValue(_CONSTRAINT_MIN_FLOW), Integer), _
               CType(constraints.ItemValue(_CONSTRAINT_MAX_FLOW), Integer) _
           )
           CreateFieldData(ddo, val, Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)

           ' create field data for flowpath
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_FLOW_PATH, _
               DynamicDataVaries.MayNotVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Generic, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.NotASolution _
               ) 
           ' The flow path starts as an empty string and is marked MayNotVary, so GetFields omits
           ' it. Initialize runs SetFlowPath right afterwards, which replaces the empty value
           ' unless the detection mode's list of allowed paths contains it.
           val = New StringValue()
           CreateFieldData(ddo, val, Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.MethodDefinition)

           ' String.Compare with ignoreCase True returns 0 for "Yes", "yes" or "YES"; every other
           ' text, including "No", leaves predip off and removes its objects.
           If String.Compare(CStr(settings.ItemValue(_SETTINGS_PREDIP)), _USED_YES, True) = 0 Then
               _usePredip = True
               UpdatePredipFields(True)
           Else
               _usePredip = False
               UpdatePredipFields(False)
           End If

           If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_EXTRA_WASH)), _USED_YES, True) = 0 Then
               _useExtraWash = True
               UpdateExtraWashField(True)
           Else
               _useExtraWash = False
               UpdateExtraWashField(False)
           End If

           If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_STABILIZATION_PERIOD)), _USED_YES, True) = 0 Then
               _useStabilizationPeriod = True
               UpdateStabilizationPeriodField(True)
           Else
               _useStabilizationPeriod = False
               UpdateStabilizationPeriodField(False)
           End If

           ' create disssociation time field data
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_DISSOCIATION_TIME, _
               DynamicDataVaries.MayNotVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Generic, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.NotASolution _
           )
           ' The dissociation time gets only a value and no explicit range. It is fixed for the
           ' method because it is MayNotVary, yet GenerateMDLCode and GetParamCode still check its
           ' IsVariable flag.
           val = New IntegerRangeValue( _
               CType(settings.ItemValue(_SETTINGS_DISSOCIATION_TIME), Integer) _
           )
           CreateFieldData(ddo, val, Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.MethodDefinition)

           ' create system data for report point end of dissociation
           ddo = New DynamicDataDescriptor( _
               Id, _
               DynamicDataOwnerType.command, _
               _DYN_DATA_RPT_DISSOCIATION_END_TIME, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Generic, _
               False, _
               Nothing, _
               1, _
               "", _
               True, _
               Nothing, _
               SolutionType.NotASolution _
           )
           ' Holds the end time of the dissociation report point. GetCalculatedSystemDataValues
           ' sets it to contact time plus dissociation time, and GenerateMDLCode refers to it by
           ' parameter identifier.
           val = New IntegerRangeValue()
           CreateSystemData(ddo, val, True)

       End Sub

       ''' <summary>
       ''' Builds a user-facing field, applies its variable flag, display text and visibility, and
       ''' registers it under its descriptor name. It returns the object so callers can take its Id
       ''' as the parent link for dependent system data.
       ''' </summary>
       Private Function CreateFieldData( _
           ByVal dynamicDataObject As DynamicDataDescriptor, _
           ByVal value As ValueBase, _
           ByVal ownerUiText As String, _
           ByVal isVariable As Boolean, _
           ByVal fieldUiText As String, _
           ByVal visibility As FieldDataVisibility _
       ) As FieldData
           Dim data As FieldData

           data = New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)
           data.IsVariable = isVariable
           data.UiText = fieldUiText
           data.Visibility = visibility
           AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)

           Return data
       End Function

       ''' <summary>
       ''' Same as CreateFieldData for computed values, which have no display text or visibility.
       ''' Every call in this class passes True, so all system data starts out as a variable.
       ''' </summary>
       Private Function CreateSystemData( _
           ByVal dynamicDataObject As DynamicDataDescriptor, _
           ByVal value As ValueBase, _
           ByVal isVariable As Boolean _
       ) As SystemData
           Dim data As SystemData

           data = New SystemData(dynamicDataObject, value)
           data.IsVariable = isVariable
           AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)

           Return data
       End Function

	''' <summary>
	''' Passing False removes the stabilization object. Passing True creates it only when it is
	''' missing, seeded with the configured default and the clamped min and max, so a repeated True
	''' keeps the user's current value.
	''' </summary>
	Private Sub UpdateStabilizationPeriodField(ByVal includeStabilizationPeriod As Boolean)
		Dim ddo As DynamicDataDescriptor
		Dim val As ValueBase
		Dim constraints As KeyValueList
		Dim settings As KeyValueList

		constraints = CaptureConfiguration.Instance.Constraints
		settings = CaptureConfiguration.Instance.Settings
       
		If includeStabilizationPeriod = False Then
			RemoveDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
		Else
			If DataClassifierObjectExists(_DYN_DATA_STABILIZATION_PERIOD) = False Then
				ddo = New DynamicDataDescriptor( _
				Id, _
				DynamicDataOwnerType.command, _
				_DYN_DATA_STABILIZATION_PERIOD, _
				DynamicDataVaries.MayNotVary, _
				DynamicDataScope.internal, _
				DynamicDataType.Generic, _
				False, _
				Nothing, _
				3, _
				"", _
				True, _
				Nothing, _
				SolutionType.NotASolution _
				)
				val = New IntegerRangeValue( _
					CType(settings.ItemValue(_SETTINGS_STABILIZATION_PERIOD), Integer), _
					CType(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer), _
					CType(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer) _
				)
				CreateFieldData(ddo, val, Name, False, _TEXT_STABILIZATION_PERIOD, FieldDataVisibility.MethodDefinition)
			End If
		End If
		
	End Sub

	''' <summary>
	''' The presence of the solution object stands for all four extra wash objects, because they are
	''' always added and removed together. Switching off drops all four; switching on builds the
	''' solution first so its Id can link the position, volume and overfill objects.
	''' </summary>
	Private Sub UpdateExtraWashField(ByVal includeExtraWash As Boolean)
		Dim ddo As DynamicDataDescriptor
		Dim extraWashSolutionId As String
		Dim val As ValueBase
		Dim constraints As KeyValueList
		Dim settings As KeyValueList

		constraints = CaptureConfiguration.Instance.Constraints
		settings = CaptureConfiguration.Instance.Settings

		If includeExtraWash = False Then
			RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
			RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS)
			RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME)
			RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL)
		Else
			If DataClassifierObjectExists(_DYN_DATA_EXTRA_WASH_W_SOLUTION) = False Then
				' create field data for extra wash solution
				ddo = New DynamicDataDescriptor( _
				   Id, _
				   DynamicDataOwnerType.command, _
				   _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
				   DynamicDataVaries.MayNotVary, _
				   DynamicDataScope.internal, _
				   DynamicDataType.solution, _
				   False, _
				   Nothing, _
				   3, _
				   "", _
				   True, _
				   Nothing, _
				   SolutionType.Wash _
				)
				' The extra wash solution starts from the configured default and is MayNotVary, so
				' GetFields does not offer it even though SetVariableValues can mark it as a
				' variable.
				val = New StringValue()
				CType(val, StringValue).Value = CType(settings.ItemValue(_SETTINGS_EXTRA_WASH_SOLUTION), String)
				extraWashSolutionId = CreateFieldData(ddo, val, Name, False, _TEXT_EXTRA_WASH_SOLUTION, FieldDataVisibility.MethodDefinition).Id

				' create system data for position
				ddo = New DynamicDataDescriptor( _
					Id, _
					DynamicDataOwnerType.command, _
					_DYN_DATA_EXTRA_WASH_POS, _
					DynamicDataVaries.CanVary, _
					DynamicDataScope.internal, _
					DynamicDataType.position, _
					False, _
					Nothing, _
					3, _
					"", _
					True, _
					extraWashSolutionId, _
					SolutionType.NotASolution _
				)
				val = New PositionValue()
				CreateSystemData(ddo, val, True)

				' create system data for volume
				ddo = New DynamicDataDescriptor( _
					Id, _
					DynamicDataOwnerType.command, _
					_DYN_DATA_EXTRA_WASH_VOLUME, _
					DynamicDataVaries.CanVary, _
					DynamicDataScope.internal, _
					DynamicDataType.volume, _
					False, _
					Nothing, _
					3, _
					"", _
					True, _
					extraWashSolutionId, _
					SolutionType.NotASolution _
				)
				' The range is left at its defaults; GetCalculatedSystemDataValues reports this
				' volume as 0 for every cycle.
				val = New IntegerRangeValue()
				CreateSystemData(ddo, val, True)

				' create system data for Overfill
				ddo = New DynamicDataDescriptor( _
					Id, _
					DynamicDataOwnerType.command, _
					_DYN_DATA_EXTRA_WASH_OVERFILL, _
					DynamicDataVaries.CanVary, _
					DynamicDataScope.internal, _
					DynamicDataType.overfill, _
					False, _
					Nothing, _
					3, _
					"", _
					True, _
					extraWashSolutionId, _
					SolutionType.NotASolution _
				)
				val = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1))
				CreateSystemData(ddo, val, True)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Passing False removes the three predip objects. Passing True builds them again without
	''' checking whether they already exist. The predip solution is system data rather than a field,
	''' because its value is derived from the capture solution in GetCalculatedSystemDataValues.
	''' </summary>
	Private Sub UpdatePredipFields(ByVal includePredip As Boolean)
		Dim ddo As DynamicDataDescriptor
		Dim predipSolutionId As String
		Dim val As ValueBase
		Dim constraints As KeyValueList
		Dim settings As KeyValueList

		constraints = CaptureConfiguration.Instance.Constraints
		settings = CaptureConfiguration.Instance.Settings

		If includePredip = False Then
			RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION)
			RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION)
			RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME)
		Else
			' create system data for predip solution
			ddo = New DynamicDataDescriptor( _
				Id, _
				DynamicDataOwnerType.command, _
				_DYN_DATA_PREDIP_SOLUTION, _
				DynamicDataVaries.CanVary, _
				DynamicDataScope.internal, _
				DynamicDataType.solution, _
				False, _
				Nothing, _
				2, _
				"", _
				True, _
				Nothing, _
				SolutionType.Predip _
			)
			val = New StringValue()
			predipSolutionId = CreateSystemData(ddo, val, True).Id

			' create system data for position
			ddo = New DynamicDataDescriptor( _
				Id, _
				DynamicDataOwnerType.command, _
				_DYN_DATA_PREDIP_POSITION, _
				DynamicDataVaries.CanVary, _
				DynamicDataScope.internal, _
				DynamicDataType.position, _
				False, _
				Nothing, _
				2, _
				"", _
				True, _
				predipSolutionId, _
				SolutionType.NotASolution _
			)
			val = New PositionValue()
			CreateSystemData(ddo, val, True)

			' create system data for volume
			ddo = New DynamicDataDescriptor( _
				Id, _
				DynamicDataOwnerType.command, _
				_DYN_DATA_PREDIP_VOLUME, _
				DynamicDataVaries.CanVary, _
				DynamicDataScope.internal, _
				DynamicDataType.volume, _
				False, _
				Nothing, _
				2, _
				"", _
				True, _
				predipSolutionId, _
				SolutionType.NotASolution _
			)
			' The volume range is set to the full Integer span, so it places no limit of its own
			' beyond what Verify on the value applies.
			val = New IntegerRangeValue()
			CType(val, IntegerRangeValue).Min = Integer.MinValue
			CType(val, IntegerRangeValue).Max = Integer.MaxValue
			CreateSystemData(ddo, val, True)
		End If
	End Sub

	''' <summary>
	''' Forwards every base-class data change as VariableStatusChanged, so listeners hear about
	''' variable status changes made through the base class as well as through the option setters
	''' here.
	''' </summary>
	Protected Sub DataClassifierObjectChanged(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectChangedEvent
		RaiseEvent VariableStatusChanged()
	End Sub

	''' <summary>
	''' Keys identify the referable parts; values are suffixes. GetRefereableParts turns each value
	''' into a key "Id:" plus suffix and a label GuiName plus suffix; for a GuiName of "Capture 1"
	''' that gives "Capture 1" and "Capture 1 - Dissociation Time". GenerateMDLCode passes the same
	''' values to GenerateReportPointMDLCode.
	''' </summary>
	Private Function RefereableParts() As KeyValueList
		Dim parts As KeyValueList

		parts = New KeyValueList()
		parts.Add("INJECT", "")
		parts.Add("DISSTIME", " - Dissociation Time")
		Return parts
	End Function

	''' <summary>
	''' Joins the configured command name and this instance's NameIdentifier; a name of "capt" with
	''' identifier 2 gives "capt_2", used in the INJECTID and KEYWORD lines.
	''' </summary>
	Private Function GetIdentifierForMethod() As String
		Return Name & "_" & CStr(NameIdentifier)
	End Function

	''' <summary>
	''' Restores the three flags through their properties, so the optional objects are created or
	''' removed and the change events fire. The text must be exactly "True" or "False", matched
	''' case-sensitively; anything else throws ModelException. If an element is missing,
	''' SelectSingleNode returns Nothing and reading InnerText throws a NullReferenceException.
	''' </summary>
	Private Sub LoadCommandSpecificData(ByVal node As XmlNode)
		Dim curNode As XmlNode

		curNode = node.SelectSingleNode(_COMMAND_PREDIP)
		If curNode.InnerText.Equals("True") Then
			Predip = True
		ElseIf curNode.InnerText.Equals("False") Then
			Predip = False
		Else
			Throw New ModelException("Unknown usePredip setting: " & curNode.InnerText)
		End If

		curNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
		If curNode.InnerText.Equals("True") Then
			useExtraWash = True
		ElseIf curNode.InnerText.Equals("False") Then
			useExtraWash = False
		Else
			Throw New ModelException("Unknown useExtraWash setting: " & curNode.InnerText)
		End If

		curNode = node.SelectSingleNode(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
		If curNode.InnerText.Equals("True") Then
			useStabilizationPeriod = True
		ElseIf curNode.InnerText.Equals("False") Then
			useStabilizationPeriod = False
		Else
			Throw New ModelException("Unknown useStabilizationPeriod setting: " & curNode.InnerText)
		End If
	End Sub

	''' <summary>
	''' Writes the flags from the backing fields as "True" or "False" child elements, using the same
	''' names LoadCommandSpecificData reads. SaveCommand calls this before the base class saves the
	''' data objects.
	''' </summary>
	Private Sub SaveCommandSpecificData(ByVal method As XmlDocument, ByVal node As XmlNode)
		Dim newElement As XmlElement

		newElement = method.CreateElement(_COMMAND_PREDIP)
		If _usePredip = True Then
			newElement.InnerText = "True"
		Else
			newElement.InnerText = "False"
		End If
		node.AppendChild(newElement)

		newElement = method.CreateElement(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
		If _useExtraWash = True Then
			newElement.InnerText = "True"
		Else
			newElement.InnerText = "False"
		End If
		node.AppendChild(newElement)

		newElement = method.CreateElement(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
		If _useStabilizationPeriod = True Then
			newElement.InnerText = "True"
		Else
			newElement.InnerText = "False"
		End If
		node.AppendChild(newElement)
	End Sub

	''' <summary>
	''' Checks solution, contact time and flow rate, then the capture volume derived from them, then
	''' the optional fields that are switched on. Variable fields are checked with their per-cycle
	''' text from fieldList, fixed fields with their stored value. A failure sets the result to
	''' False but does not stop the checks, so message collects every problem, each on its own line.
	''' </summary>
	Private Function VerifyRunMode(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByRef message As StringBuilder) As Boolean
		Dim verify As Boolean
		Dim msg As String
		Dim errorMessage As New StringBuilder()
		Dim fieldId As String
		Dim contactTimeValue As Integer
		Dim flowRateValue As Integer
		Dim capturevolume As Integer

		verify = True

		' solution
		errorMessage = New StringBuilder()
		' fieldList is keyed by the field's Id, not by its key name, so the per-cycle value is
		' looked up with FieldData.Id.
		If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable = True Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
			If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(CStr(fieldList.ItemValue(fieldId)), errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, GuiName, CStr(fieldList.ItemValue(fieldId)))
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		Else
			If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, GuiName, CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.ToString())
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		End If

		' contact time
		errorMessage = New StringBuilder()
		If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable = True Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
			If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(CStr(fieldList.ItemValue(fieldId)), errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, GuiName, CStr(fieldList.ItemValue(fieldId)))
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		Else
			If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, GuiName, CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.ToString())
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		End If

		' flow rate
		errorMessage = New StringBuilder()
		If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable = True Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
			If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.Verify(CStr(fieldList.ItemValue(fieldId)), errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, GuiName, CStr(fieldList.ItemValue(fieldId)))
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		Else
			If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.Verify(errorMessage) = False Then
				verify = False
				msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, GuiName, CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.ToString())
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		End If

		' capturevolume
		errorMessage = New StringBuilder()
		' The volume check needs numbers, so the per-cycle texts are converted with CInt; a
		' non-numeric cycle value throws InvalidCastException here instead of producing a message.
		If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable = True Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
			flowRateValue = CInt(fieldList.ItemValue(fieldId))
		Else
			flowRateValue = Me.FlowRate
		End If

		If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable = True Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
			contactTimeValue = CInt(fieldList.ItemValue(fieldId))
		Else
			contactTimeValue = Me.ContactTime
		End If
	
		' Volume = contact time times flow rate divided by 60; "/" divides as Double, and CInt
		' rounds half to even. For example, 120 s at 30 µl/min gives 60, and 15 s at 10 µl/min
		' gives 2.5, which rounds to 2.
		capturevolume = CInt((contactTimeValue * flowRateValue) / 60)
		If CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value.Verify(capturevolume, errorMessage) = False Then
			verify = False
			msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, GuiName, CStr(capturevolume))
			message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
		End If

		' extraWash
		If useExtraWash Then
			errorMessage = New StringBuilder()
			If CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).IsVariable = True Then
				fieldId = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id
				If CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(CStr(fieldList.ItemValue(fieldId)), errorMessage) = False Then
					verify = False
					msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, GuiName, CStr(fieldList.ItemValue(fieldId)))
					message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
				End If
			Else
				If CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(errorMessage) = False Then
					verify = False
					msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, GuiName, CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.ToString())
					message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
				End If
			End If
		End If

		' stabilizationPeriod
		If useStabilizationPeriod Then
			errorMessage = New StringBuilder()
			If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable = True Then
				fieldId = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
				If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(CStr(fieldList.ItemValue(fieldId)), errorMessage) = False Then
					verify = False
					msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, GuiName, CStr(fieldList.ItemValue(fieldId)))
					message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
				End If
			Else
				If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(errorMessage) = False Then
					verify = False
					msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, GuiName, CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.ToString())
					message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
				End If
			End If
		End If

		Return verify
	End Function

	''' <summary>
	''' Adds a 0 or 1 from each check to a fail count and succeeds only when the count stays at 0,
	''' so every check runs and all messages are collected. runMode is passed down as the
	''' "unconditional" switch: when True, fields listed in userDefinedVariables are checked as
	''' well.
	''' </summary>
	Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder) As Boolean
		Dim verifyFailCount As Integer
		Dim failCountBefore As Integer

		verifyFailCount = 0
		verifyFailCount += VerifyFieldData(runMode, _
		                                   _DYN_DATA_SOLUTION_NAME, _
		                                   "", _
		                                   _VERIFY_MESSAGE_SECTION, _
		                                   _VERIFY_MESSAGE_SOLUTION, _
		                                   fieldList, _
		                                   methodValues, _
		                                   userDefinedVariables, _
		                                   message)
		' Snapshot of the count before the contact time check; comparing it afterwards shows
		' whether that check alone failed.
		failCountBefore = verifyFailCount
		verifyFailCount += VerifyFieldData(runMode, _
		                                   _DYN_DATA_CONTACT_TIME, _
		                                   "", _
		                                   _VERIFY_MESSAGE_SECTION, _
		                                   _VERIFY_MESSAGE_CONTACT_TIME, _
		                                   fieldList, _
		                                   methodValues, _
		                                   userDefinedVariables, _
		                                   message)
		Dim contactTimeFailed, flowRateFailed As Boolean
		' These flags are set when that field's verification added a failure, by comparing the
		' running fail count before and after.
		If failCountBefore <> verifyFailCount Then
			contactTimeFailed = True
		End If
		failCountBefore = verifyFailCount
		verifyFailCount += VerifyFieldData(runMode, _
		                                   _DYN_DATA_FLOW_RATE, _
		                                   "", _
		                                   _VERIFY_MESSAGE_SECTION, _
		                                   _VERIFY_MESSAGE_FLOW_RATE, _
		                                   fieldList, _
		                                   methodValues, _
		                                   userDefinedVariables, _
		                                   message)
		
		If failCountBefore <> verifyFailCount Then
			flowRateFailed = True
		End If
		' Verify FlowPath
		verifyFailCount += VerifyFlowPath(runMode, _
		                                   _VERIFY_MESSAGE_SECTION, _
		                                   _VERIFY_MESSAGE_FLOW_PATH, _
		                                   fieldList, _
		                                   methodValues, _
		                                   userDefinedVariables, _
		                                   message)
		' Only verify volume if both contact time and flow rate passed verification
		If Not contactTimeFailed And Not flowRateFailed Then

			' The volume is derived from contact time and flow rate, so a failure in either would
			' only repeat as a misleading volume error; the volume is therefore checked only when
			' both passed.
			verifyFailCount += VerifyVolume(runMode, _
			                                _VERIFY_MESSAGE_SECTION, _
			                                _VERIFY_MESSAGE_VOLUME, _
			                                fieldList, _
			                                methodValues, _
			                                userDefinedVariables, _
			                                message)
		End If

		' The optional fields are checked only while they are switched on, because their objects
		' are removed when they are off.
		If useStabilizationPeriod Then
			verifyFailCount += VerifyFieldData(runMode, _
			                                   _DYN_DATA_STABILIZATION_PERIOD, _
			                                   "", _
			                                   _VERIFY_MESSAGE_SECTION, _
			                                   _VERIFY_MESSAGE_STABILZATION_PERIOD, _
			                                   fieldList, _
			                                   methodValues, _
			                                   userDefinedVariables, _
			                                   message)
		End If

		If useExtraWash Then
			verifyFailCount += VerifyFieldData(runMode, _
			                                   _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
			                                   "", _
			                                   _VERIFY_MESSAGE_SECTION, _
			                                   _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, _
			                                   fieldList, _
			                                   methodValues, _
			                                   userDefinedVariables, _
			                                   message)
		End If
		If verifyFailCount > 0 Then
			Return False
		Else
			Return True
		End If

	End Function

	''' <summary>
	''' Returns 0 on success and 1 on failure, so callers can add the result to a fail count. A
	''' field whose Id is in userDefinedVariables is skipped and counts as passed unless
	''' unconditionalVerification is True.
	''' </summary>
	Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, _
	                                 ByVal dynamicData As String, _
	                                 ByVal optionalMessageArgument As String, _
	                                 ByVal messageSection As String, _
	                                 ByVal messageKey As String, _
	                                 ByVal fieldList As KeyValueList, _
	                                 ByVal methodValues As KeyValueList, _
	                                 ByVal userDefinedVariables As StringCollection, _
	                                 ByRef message As StringBuilder) As Integer

		Dim success As Boolean
		Dim field As FieldData

		success = True
		' Or is not short-circuit, so IsFieldUserDefined always runs and looks up the object even
		' when unconditionalVerification is True. With the Id in the user-defined list and
		' unconditionalVerification False, the whole check is skipped and 0 is returned.
		If Not IsFieldUserDefined(userDefinedVariables, dynamicData) Or unconditionalVerification Then
			field = CType(GetDataClassifierObject(dynamicData), FieldData)

			' If the selected field is a variable field and the field list is not Nothing, 
			' get value from field list. If field list is Nothing, the value may be unknown, 
			' so only verify that if it is a variable, it has the correct syntax
			If field.IsVariable Then
				If fieldList IsNot Nothing Then
					If Not VerifyValue(field, _
					                   optionalMessageArgument, _
					                   CStr(fieldList.ItemValue(field.Id)), _
					                   messageSection, _
					                   messageKey, _
					                   message) Then
						success = False
					End If
				Else
					If Not VerifyValue(field, _
					                   optionalMessageArgument, _
					                   Nothing, _
					                   messageSection, _
					                   messageKey, _
					                   message) Then
						success = False
					End If
				End If

			' If the selected field is not a variable, get value from field
			Else
				' A fixed field has no per-cycle value, so the overload without a value string
				' verifies the stored value.
				If Not VerifyValue(field, _
				                   optionalMessageArgument, _
				                   messageSection, _
				                   messageKey, _
				                   message) Then
					success = False
				End If
			End If
		End If

		If success Then
			Return 0
		Else
			Return 1
		End If
	End Function

	''' <summary>
	''' Matches by the data object's Id, not by its key name. A Nothing list means no field is
	''' user-defined, so every field is checked.
	''' </summary>
	Private Function IsFieldUserDefined(ByVal userDefinedVariables As StringCollection, _
	                                                    ByVal dynamicData As String) As Boolean
		If userDefinedVariables Is Nothing Then
			Return False
		Else
			Return userDefinedVariables.Contains(GetDataClassifierObject(dynamicData).Id)
		End If
		
	End Function
	
	''' <summary>
	''' Verifies a given value text against the field's value object. On failure it appends the
	''' configured message, filled with GuiName, the value and the optional argument, then the
	''' validator's own error text; for a fixed field it adds a note naming the cycle, because the
	''' value then comes from the command and not from the cycle. Assigning to the function name
	''' makes the function return False.
	''' </summary>
	Private Function VerifyValue(ByVal field As FieldData, _
	                             ByVal optionalMessageArgument As String, _
	                             ByVal value As String, _
	                             ByVal messageSection As String, _
	                             ByVal messageKey As String, _
	                             ByVal message As StringBuilder) As Boolean

		Dim errorMessage As New StringBuilder()
		Dim curMessageString As String
		Dim args() As String = {GuiName, value, optionalMessageArgument}

		If field.Value.Verify(value, errorMessage) = False Then
			VerifyValue = False
			curMessageString = MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _
			                                                                            messageKey, _
			                                                                            args)
			message.Append(curMessageString)
			message.Append(" " & errorMessage.ToString())
			If field.IsVariable = False And TypeOf field Is FieldData Then
				args = New String() {GuiName, CycleReference.name}
				curMessageString = " " & MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _
					                                                                                _VERIFY_MESSAGE_VALUE_IN_CMD, _
					                                                                                args)
				message.Append(curMessageString)
			End If
			message.Append(System.Environment.NewLine)

		Else
			Return True
		End If

	End Function
	
	''' <summary>
	''' Same as the overload above, but verifies the stored value and puts its ToString text into
	''' the message in place of a per-cycle value.
	''' </summary>
	Private Function VerifyValue(ByVal field As FieldData, _
	                             ByVal optionalMessageArgument As String, _
	                             ByVal messageSection As String, _
	                             ByVal messageKey As String, _
	                             ByVal message As StringBuilder) As Boolean

		Dim errorMessage As New StringBuilder()
		Dim curMessageString As String
		Dim args() As String = {GuiName, _
		                        field.Value.ToString(), _
		                        optionalMessageArgument}

		If field.Value.Verify(errorMessage) = False Then
			VerifyValue = False
			curMessageString = MessageManagement.MessageManager.Instance.GetMessageText( _
			                                                                            messageSection, _
			                                                                            messageKey, _
			                                                                            args)
			message.Append(curMessageString)
			message.Append(" " & errorMessage.ToString())
			If Not field.IsVariable And TypeOf field Is FieldData Then
				args = New String() {GuiName, CycleReference.name}
				curMessageString = " " & MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _
					                                                                                 _VERIFY_MESSAGE_VALUE_IN_CMD, _
					                                                                                 args)
				message.Append(curMessageString)
			End If
			message.Append(System.Environment.NewLine)

		Else
			Return True
		End If

	End Function

       ''' <summary>
       ''' Turns the flow path selection into the flow cell list used in the "Flowpath" instruction,
       ''' according to the detection mode. In Single mode the configured single flow cell is used
       ''' whatever the selection; in Dual mode the pair setting and the selection choose cells; in
       ''' Multi mode the selection is passed through unchanged. Any combination not matched here
       ''' returns an empty string.
       ''' </summary>
       Private Function GetFlowPathMDLCode() As String
           Dim fcPos As String
           Dim fpDetection As DetectionAdapter

           fcPos = ""

           Dim fpPos As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

           fpDetection = _detectionAdapter

           Dim detValueDco As DataClassifierBase = fpDetection.GetDetectionValue("Detection")
           Dim fcDco As DataClassifierBase
           If (detValueDco.Value.ToString().Equals("Single")) Then
               fcDco = fpDetection.GetDetectionValue("DetectionSingle")
               fcPos = CType(fcDco.Value, StaticSetValue).Value
           ElseIf (detValueDco.Value.ToString().Equals("Dual")) Then
               fcDco = fpDetection.GetDetectionValue("DetectionDual")
               ' Both spellings of a pair, "1,2" or "2-1" and "3,4" or "4-3", map to the same
               ' cells. For example, pair "4-3" with selection "Second" gives "4", and with "Both"
               ' gives "3,4".
               If (fpPos.Equals("First")) Then
                   If ((CType(fcDco.Value, StaticSetValue).Value).Equals("1,2") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("2-1")) Then
                       fcPos = "1"
                   ElseIf ((CType(fcDco.Value, StaticSetValue).Value).Equals("3,4") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("4-3")) Then
                       fcPos = "3"
                   End If
               ElseIf (fpPos.Equals("Second")) Then
                   If ((CType(fcDco.Value, StaticSetValue).Value).Equals("1,2") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("2-1")) Then
                       fcPos = "2"
                   ElseIf ((CType(fcDco.Value, StaticSetValue).Value).Equals("3,4") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("4-3")) Then
                       fcPos = "4"
                   End If
               ElseIf (fpPos.Equals("Both")) Then
                   If ((CType(fcDco.Value, StaticSetValue).Value).Equals("1,2") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("2-1")) Then
                       fcPos = "1,2"
                   ElseIf ((CType(fcDco.Value, StaticSetValue).Value).Equals("3,4") Or (CType(fcDco.Value, StaticSetValue).Value).Equals("4-3")) Then
                       fcPos = "3,4"
                   End If
               End If
           ElseIf (detValueDco.Value.ToString().Equals("Multi")) Then
               fcPos = fpPos
           End If

           Return fcPos
       End Function

	''' <summary>
	''' Lists the flow path texts that are allowed in the current detection mode. Single mode allows
	''' only "-"; Dual and Multi allow the available values of their flow cell settings, converted
	''' to strings. An unrecognised mode gives an empty list, so every flow path then fails
	''' VerifyFlowPath.
	''' </summary>
	Friend Function GetCurrentFlowPathValues() As ArrayList
		Dim avSet As ArrayList
		Dim ssv As StaticSetValue
		Dim detectionDco As DataClassifierBase

		avSet = New ArrayList()
		detectionDco = _detectionAdapter.GetDetectionValue("Detection")

		If detectionDco.Value.ToString().Equals("Single") Then
			avSet.Add("-")
		ElseIf detectionDco.Value.ToString().Equals("Dual") Then
			ssv = CType(_detectionAdapter.GetDetectionValue("FlowCellDual").Value, StaticSetValue)
			For i As Integer = 0 To ssv.AvailableValues.Count - 1
				avSet.Add(CStr(ssv.AvailableValues(i).Value))
			Next
		ElseIf detectionDco.Value.ToString().Equals("Multi") Then
			ssv = CType(_detectionAdapter.GetDetectionValue("FlowCellMulti").Value, StaticSetValue)
			For i As Integer = 0 To ssv.AvailableValues.Count - 1
				avSet.Add(CStr(ssv.AvailableValues(i).Value))
			Next
		End If

		Return avSet
	End Function
       
	''' <summary>
	''' Does nothing when the object is absent, so marking a switched-off optional field as variable
	''' has no effect and is not remembered when the field is switched on later.
	''' </summary>
	Private Sub SetVariableStatus(ByVal fieldIdentifier As String, ByVal variable As Boolean)
		Dim dco As DataClassifierBase

		dco = GetDataClassifierObject(fieldIdentifier)
		If Not dco Is Nothing Then
			CType(dco, FieldData).IsVariable = variable
		End If
	End Sub
       
	''' <summary>
	''' Keeps the current flow path when the detection mode allows it; otherwise it picks a fallback
	''' per mode, such as "Both" in Dual mode. The fallback is assigned through FlowPath, so
	''' FlowPathChanged fires. This runs at the end of Initialize and each time detection changes.
	''' </summary>
	Private Sub SetFlowPath()
		Dim selected As String
           Dim dco As DataClassifierBase

           selected = Me.FlowPath
           If (Not GetCurrentFlowPathValues.Contains(selected)) Then
               'If the method being loaded was made on S200 or 4000-3000 then we should 
               'set the currentFlowPath value accordingly
               dco = _detectionAdapter.GetDetectionValue("Detection")
               If dco.Value.ToString().Equals("Single") Then
                   Me.FlowPath = "-"
               ElseIf dco.Value.ToString().Equals("Dual") Then
                   Me.FlowPath = "Both"
               ElseIf dco.Value.ToString().Equals("Multi") Then
                   Me.FlowPath = "1,2,3,4"
               End If
           End If

	End Sub
	
	''' <summary>
	''' Adds one report point to this command's cycle for each report point node in the
	''' configuration. Attributes are read by name, and a missing one makes Attributes(...) return
	''' Nothing, which throws on .Value; "time" and "window" must be integer text, or CInt throws.
	''' </summary>
	Private Sub AddReportPoints()
		Dim adapter As CycleAdapter
		Dim curReportPoint As XmlNode
		Dim pointName As String
		Dim rpName As String = ""
		Dim time As Integer
		Dim beforeAfter As CycleAdapter.TypeBeforeAfter
		Dim startEnd As CycleAdapter.TypeStartEnd
		Dim commandPart As String
		Dim window As Integer
		Dim baseline As CycleAdapter.TypeBaseLine

		adapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)

		For i As Integer = 0 To CaptureConfiguration.Instance.ReportPoints.Count - 1
			curReportPoint = CType(CaptureConfiguration.Instance.ReportPoints(i), XmlNode)

			pointName = curReportPoint.Attributes("name").Value
			time = CInt(curReportPoint.Attributes("time").Value)

			If curReportPoint.Attributes("beforeAfter").Value.ToUpper.Equals("BEFORE") Then
				beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
			ElseIf curReportPoint.Attributes("beforeAfter").Value.ToUpper.Equals("AFTER") Then
				beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
			Else
				' Text other than BEFORE or AFTER, in any case, is passed on as -1 cast to the
				' enum; the same holds for startEnd and baseline below. How -1 is treated is up to
				' CycleAdapter.
				beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
			End If

			If curReportPoint.Attributes("startEnd").Value.ToUpper.Equals("START") Then
				startEnd = CycleAdapter.TypeStartEnd.injectStart
			ElseIf curReportPoint.Attributes("startEnd").Value.ToUpper.Equals("END") Then
				startEnd = CycleAdapter.TypeStartEnd.injectEnd
			Else
				startEnd = CType(-1, CycleAdapter.TypeStartEnd)
			End If

			commandPart = curReportPoint.Attributes("commandPart").Value

			window = CInt(curReportPoint.Attributes("window").Value)

			If curReportPoint.Attributes("baseline").Value.ToUpper.Equals("YES") Then
				baseline = CycleAdapter.TypeBaseLine.yes
			ElseIf curReportPoint.Attributes("baseline").Value.ToUpper.Equals("NO") Then
				baseline = CycleAdapter.TypeBaseLine.no
			Else
				baseline = CType(-1, CycleAdapter.TypeBaseLine)
			End If

			' Finds the first unused name: the plain name first, then "_2", "_3" and so on,
			' because idx goes from 1 straight to 2. If "Capture" and "Capture_2" already exist,
			' the point is named "Capture_3".
			Dim bDone As Boolean = False
			Dim idx As Integer = 1
			While Not bDone

				If (idx = 1) Then
					If Not adapter.ReportPointNameExist(pointName) Then
						bDone = True
						rpName = pointName
					Else
						idx = idx + 1
					End If
				Else
					If Not adapter.ReportPointNameExist(pointName & "_" & idx) Then
						bDone = True
						rpName = pointName & "_" & idx
					Else
						idx = idx + 1
					End If
				End If

			End While

			' The point is tied to this command through Id and GuiName, so its name must be unique
			' within the cycle, which the loop above ensures.
			adapter.AddReportPoint(rpName, _
										time, _
										beforeAfter, _
										startEnd, _
										Id, _
										GuiName, _
										commandPart, _
										window, _
										baseline, _
										Nothing)
		Next
	End Sub

	''' <summary>
	''' Re-checks the flow path whenever detection settings change, because the allowed values
	''' depend on the detection mode.
	''' </summary>
	Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
           SetFlowPath()
	End Sub

#End Region
	
#Region "public model methods"
	
       ''' <summary>
       ''' Builds this command's instructions as CRLF-separated lines, with a CRLF before the first
       ''' line too: Flow, INJECTID, Flowpath, the "* Inject" line, the report point code for the
       ''' inject and dissociation parts, then WashPos and "Wait -b" when those options are on. Each
       ''' variable field is written as its parameter identifier and each fixed field as its value.
       ''' </summary>
       Public Overrides Function GenerateMDLCode() As String
           Dim mdlcode As String
           Dim keywords As String
           Dim capturevol As String
           Dim position As String
           Dim predipPosition As String
           Dim flowRateText As String
           Dim flowcell As String
           Dim contactTimeText As String
           Dim refPartCode As String = Nothing
           Dim reportPoints As String = Nothing
           Dim disspationReportpd As String
           Dim disspationReportpdEtime As String
           Dim extrawashposition As String
           Dim extrawashcapturevol As String
           Dim stabilization As String
           Dim diss As String
           Dim dissField As FieldData

           mdlcode = ""

           ' Chr(34) is a double quote, so this gives, for example, INJECTID "capt_2".
           keywords = "INJECTID " & Chr(34) & GetIdentifierForMethod() & Chr(34)

           ' Volume and position are system data created as variables, so they always appear as
           ' parameter identifiers; GetCalculatedSystemDataValues supplies the actual volume for
           ' each cycle.
           capturevol = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier

           position = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier


           If (CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable = True) Then
               flowRateText = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).ParameterIdentifier
           Else
               flowRateText = CStr(Me.FlowRate)
           End If

           If (CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable = True) Then
               contactTimeText = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
           Else
               contactTimeText = CStr(Me.ContactTime)
           End If

           ' With predip on, the inject line uses the predip position in place of the capture
           ' position; the capture position is then not written anywhere in these lines.
           If (Predip = True) Then
               predipPosition = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
           Else
               predipPosition = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier
           End If

           dissField = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
           If (dissField.IsVariable = True) Then
               diss = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).ParameterIdentifier
           Else
               ' A fixed dissociation time is written from its value object's ToString text,
               ' whereas flow rate and contact time go through CStr of their properties.
               diss = CType(dissField.Value, IntegerRangeValue).ToString()
           End If
           mdlcode = mdlcode & Chr(13) & Chr(10) & _
           "Flow " & flowRateText

           mdlcode = mdlcode & Chr(13) & Chr(10) & keywords

           mdlcode = mdlcode & Chr(13) & Chr(10) & "Flowpath " & GetFlowPathMDLCode()


           ' With flow 30, dissociation 60 and no predip, this reads "* Inject", then the position
           ' identifier, the volume identifier, 30 and 60, separated by spaces.
           mdlcode = mdlcode & Chr(13) & Chr(10) & "* Inject " & predipPosition & " " & capturevol & " " & flowRateText & " " & diss

           ' The contact time text is passed in the last argument for the inject part and in the
           ' third argument for the dissociation part, which ends at the report-end identifier;
           ' that end value is contact time plus dissociation time from
           ' GetCalculatedSystemDataValues.
           refPartCode = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts.ItemValue("INJECT")), Nothing, contactTimeText)
           disspationReportpdEtime = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
           reportPoints = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts.ItemValue("DISSTIME")), contactTimeText, disspationReportpdEtime)
           mdlcode = mdlcode & Chr(13) & Chr(10) & refPartCode
           mdlcode = mdlcode & Chr(13) & Chr(10) & reportPoints
           If (useExtraWash = True) Then
               extrawashposition = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).ParameterIdentifier
               ' The wash line reuses the capture volume identifier; the extra wash volume object
               ' is not referred to here.
               extrawashcapturevol = capturevol
               mdlcode = mdlcode & Chr(13) & Chr(10) & "WashPos " & extrawashposition & " " & extrawashcapturevol
           End If

           If (useStabilizationPeriod = True) Then
               If (CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable = True) Then
                   stabilization = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).ParameterIdentifier
               Else
                   stabilization = CStr(stabilizationPeriod)
               End If
               mdlcode = mdlcode & Chr(13) & Chr(10) & "Wait -b " & stabilization
           End If


           Return mdlcode
       End Function
	
	''' <summary>
	''' Enumerating Me yields DictionaryEntry items from the base command's stored data objects;
	''' both fields and system data are returned, in one list under this command's Id.
	''' </summary>
	Public Overrides Function GetAllFields() As FieldDataContainer
		Dim fields As ArrayList
		Dim curField As DictionaryEntry
		Dim result As FieldDataContainer

		fields = New ArrayList()

		For Each curField In Me
			fields.Add(curField.Value)
		Next

		result = New FieldDataContainer()
		result.Add(Id, fields)

		Return result
	End Function
	
	''' <summary>
	''' Computes the values of the system data for one cycle, keyed by each object's Id. Variable
	''' flow rate and contact time are read from commandValues, fixed ones from the properties. The
	''' dissociation time is always taken from the stored value, without looking in commandValues.
	''' </summary>
	Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, _
	                                                        ByVal methodValues As KeyValueList) _
	                                          As KeyValueList

		Dim result As KeyValueList
		Dim flowRateValue As Integer
		Dim contactTimeValue As Integer
		Dim capturevolume As Integer
		Dim capturevolumeId As String
		Dim extraWashVolume As Integer
		Dim extraWashOverfill As Integer
		Dim extraWashOverfillId As String
		Dim overfill As Integer
		Dim overfillId As String
		Dim fieldId As String
		Dim contactTimeId As String
		Dim predipSolutionId As String
		Dim predipOverfill As Integer = 0
		Dim predipSolution As String
		Dim captureSolutionId As String
		Dim predipVolume As Integer
		Dim predipVolumeId As String
		Dim disstime As Integer
		Dim rptEndId As String
		Dim rptEndVal As Integer
		Dim dissField As FieldData

		result = New KeyValueList()

		' calculate capture volume
		If (CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable) Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
			flowRateValue = CInt(commandValues.ItemValue(fieldId))
		Else
			flowRateValue = Me.FlowRate
		End If
		If (CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable) Then
			contactTimeId = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
			contactTimeValue = CInt(commandValues.ItemValue(contactTimeId))
		Else
			contactTimeValue = Me.ContactTime
		End If
		' For example, flow 20 µl/min and contact 90 s give 20 * 90 / 60 = 30; CInt rounds half to
		' even when the result is not whole.
		capturevolume = CInt((flowRateValue * contactTimeValue) / 60)
		capturevolumeId = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Id
		result.Add(capturevolumeId, capturevolume)

		' calculate the extra wash volume
		If useExtraWash Then
			contactTimeId = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData).Id
			result.Add(contactTimeId, 0)
			extraWashOverfillId = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL), SystemData).Id
			extraWashOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1)
			result.Add(extraWashOverfillId, extraWashOverfill)
		End If
		' The amount from GetOverfill("Inject", 1) goes to one of two places: without predip it is
		' added to the capture overfill; with predip it becomes the predip volume below, and the
		' overfill is only the amount from GetOverfill("Inject", 2).
		If Predip = False Then
			predipOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
		End If
		overfillId = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id
		overfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2) + predipOverfill
		result.Add(overfillId, overfill)

		' calculate predip volume
		If Predip Then
			If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
				captureSolutionId = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
				' The predip solution is named after the capture solution with " (predip)"
				' appended, so "Buffer" becomes "Buffer (predip)"; for a variable solution the
				' per-cycle name is used.
				predipSolution = CStr(commandValues.ItemValue(captureSolutionId)) & " (predip)"
			Else
				predipSolution = CaptureSolution & " (predip)"
			End If
			predipSolutionId = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION), SystemData).Id
			result.Add(predipSolutionId, predipSolution)

			predipVolumeId = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME), SystemData).Id
			result.Add(predipVolumeId, MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1))
		End If

		' calc rptEnd of dissociation report point
		dissField = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
		disstime = CType(dissField.Value, IntegerRangeValue).Value
		' With contact time 90 and dissociation time 120 this gives 210, the end time of the
		' dissociation report point.
		rptEndVal = contactTimeValue + disstime
		rptEndId = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).Id
		result.Add(rptEndId, rptEndVal)

		Return result
	End Function
	
	''' <summary>
	''' Labels each variable field's per-cycle value for the cycle table as the name, the identifier
	''' and a description, such as "capt 2 Contact time (s)". Fixed fields are left out. Only the
	''' solution, contact time, flow rate and, while on, the stabilization period are considered.
	''' </summary>
	Public Overrides Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList
		Dim result As KeyValueList
		Dim fieldId As String
		Dim curValue As String

		result = New KeyValueList(True)

		If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
			curValue = CStr(commandValues.ItemValue(fieldId))
			result.Add(Name & " " & NameIdentifier & " Ligand", curValue)
		End If

		If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
			curValue = CStr(commandValues.ItemValue(fieldId))
			result.Add(Name & " " & NameIdentifier & " Contact time (s)", curValue)
		End If

		If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
			fieldId = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
			curValue = CStr(commandValues.ItemValue(fieldId))
			result.Add(Name & " " & NameIdentifier & " Flow rate (µl/min)", curValue)
		End If

		If useStabilizationPeriod Then
			If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable Then
				fieldId = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
				curValue = CStr(commandValues.ItemValue(fieldId))
				result.Add(Name & " " & NameIdentifier & " Stabilization period (s)", curValue)
			End If
		End If

		Return result
	End Function
	
	''' <summary>
	''' Produces one "text: value" line per setting, with "Varies by cycle" in place of the value
	''' for variable fields. Optional settings that are off appear as "Extra wash: No" or
	''' "Stabilization period: No" instead of their field text.
	''' </summary>
	Public Overrides Function GetCommandDetails() As StringCollection
		Dim result As StringCollection
		Dim curField As FieldData

		result = New StringCollection()

		curField = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
		If curField.IsVariable Then
			result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
		Else
			result.Add(curField.UiText & ": " & CaptureSolution)
		End If

		curField = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
		If curField.IsVariable Then
			result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
		Else
			result.Add(curField.UiText & ": " & CStr(Me.ContactTime))
		End If

		curField = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
		If curField.IsVariable Then
			result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
		Else
			result.Add(curField.UiText & ": " & CStr(Me.FlowRate))
		End If

           curField = CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData)
           If curField.IsVariable Then
               result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
           Else
               result.Add(curField.UiText & ": " & Me.FlowPath)
           End If

		If Predip Then
			result.Add(_TEXT_PREDIP & ": " & _USED_YES)
		Else
			result.Add(_TEXT_PREDIP & ": " & _USED_NO)
		End If
		
		If useExtraWash Then
			curField = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData)
			If curField.IsVariable Then
				result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
			Else
				result.Add(curField.UiText & ": " & extraWash)
			End If
		Else
			result.Add("Extra wash: " & _USED_NO)
		End If
		
		If useStabilizationPeriod Then
			curField = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
			If curField.IsVariable Then
				result.Add(curField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
			Else
				result.Add(curField.UiText & ": " & CStr(stabilizationPeriod))
			End If
		Else
			result.Add("Stabilization period: " & _USED_NO)
		End If

		Return result
	End Function
	
	''' <summary>
	''' Gives, for example, "Buffer, 120s", or "Varies by cycle, Varies by cycle" when both fields
	''' are variable.
	''' </summary>
	Public Overrides Function GetCommandSummary() As String
		Dim summary As String
		
		If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
			summary = _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR
		Else
			summary = CaptureSolution & _TEXT_SUMMARY_SEPARATOR
		End If
			
		If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
			summary &= _TEXT_VARIES_BY_CYCLE
		Else
			summary &= CStr(Me.ContactTime) & "s"
		End If
		
		Return summary
	End Function
	
	Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
		Return Nothing
	End Function
	
	''' <summary>
	''' Offers only fields whose descriptor is CanVary, compared as integers: the solution, contact
	''' time and flow rate. The flow path, dissociation time, extra wash solution and stabilization
	''' period are MayNotVary, and system data is never included.
	''' </summary>
	Public Overrides Function GetFields() As FieldDataContainer
		Dim validFieldList As ArrayList
		Dim curField As DictionaryEntry
		Dim validFields As FieldDataContainer

		validFieldList = New ArrayList()
		For Each curField In Me
			If TypeOf curField.Value Is FieldData Then
				If CType(CType(curField.Value, FieldData).DynamicDataDescriptor.Varies, Integer) = CType(DynamicDataVaries.CanVary, Integer) Then
					validFieldList.Add(curField.Value)
				End If
			End If
		Next

		validFields = New FieldDataContainer()
		validFields.Add(Id, validFieldList)

		Return validFields
	End Function
	
	''' <summary>
	''' A fixed solution gives, for example, KEYWORD "capt_2_Solution" "Buffer"; a variable one ends
	''' with the parameter identifier instead, and Trim removes the trailing space if that
	''' identifier is empty.
	''' </summary>
	Public Overrides Function GetKeyWords() As String
		Dim keywords As String
		Dim fd As FieldData

		keywords = "KEYWORD " & Chr(34) & GetIdentifierForMethod()
		fd = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
		If (fd.IsVariable = True) Then
			keywords = keywords & "_Solution" & Chr(34) & " " & fd.ParameterIdentifier
			keywords = keywords.Trim()
		Else
			keywords = keywords & "_Solution" & Chr(34) & " " & Chr(34) & CaptureSolution & Chr(34)
		End If
		Return keywords
	End Function
	
	''' <summary>
	''' Lists the parameter identifiers of the variable objects, each preceded by a space, so a
	''' non-empty result starts with a space. It walks the same objects in the same order as
	''' GetTemplateCode, skipping the optional ones whose options are off.
	''' </summary>
	Public Overrides Function GetParamCode() As String
		Dim paramlist As String
		Dim data1 As SystemData
		Dim data2 As FieldData

		paramlist = ""
		data1 = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.ParameterIdentifier
		End If

		data1 = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.ParameterIdentifier
		End If

		If (Predip = True) Then
			data1 = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
			If (data1.IsVariable = True) Then
				paramlist = paramlist & " " & data1.ParameterIdentifier
			End If
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.ParameterIdentifier
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.ParameterIdentifier
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.ParameterIdentifier
		End If

		data1 = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.ParameterIdentifier
		End If

		If (useExtraWash = True) Then
			data1 = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
			If (data1.IsVariable = True) Then
				paramlist = paramlist & " " & data1.ParameterIdentifier
			End If
		End If

		If (useStabilizationPeriod = True) Then
			data2 = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
			If (data2.IsVariable = True) Then
				paramlist = paramlist & " " & data2.ParameterIdentifier
			End If
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.ParameterIdentifier
		End If

		Return paramlist

	End Function
	
	Public Overrides Function GetRefereableParts() As KeyValueList
		Dim i As Integer
		Dim parts As KeyValueList
		Dim refParts As KeyValueList

		refParts = New KeyValueList()
		parts = RefereableParts()
		For i = 0 To parts.Count - 1
			refParts.Add(Id & ":" & CStr(parts(i).Value), GuiName & CStr(parts(i).Value))
		Next i

		Return refParts

	End Function
	
	''' <summary>
	''' Mirrors GetParamCode object by object and in the same order, but lists each
	''' VariableIdentifier instead of the ParameterIdentifier.
	''' </summary>
	Public Overrides Function GetTemplateCode() As String
		Dim paramlist As String
		Dim data1 As SystemData
		Dim data2 As FieldData

		paramlist = ""
		data1 = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.VariableIdentifier
		End If

		data1 = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.VariableIdentifier
		End If

		If (Predip = True) Then
			data1 = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
			If (data1.IsVariable = True) Then
				paramlist = paramlist & " " & data1.VariableIdentifier
			End If
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.VariableIdentifier
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.VariableIdentifier
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.VariableIdentifier
		End If

		data1 = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
		If (data1.IsVariable = True) Then
			paramlist = paramlist & " " & data1.VariableIdentifier
		End If

		If (useExtraWash = True) Then
			data1 = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
			If (data1.IsVariable = True) Then
				paramlist = paramlist & " " & data1.VariableIdentifier
			End If
		End If

		If (useStabilizationPeriod = True) Then
			data2 = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
			If (data2.IsVariable = True) Then
				paramlist = paramlist & " " & data2.VariableIdentifier
			End If
		End If

		data2 = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
		If (data2.IsVariable = True) Then
			paramlist = paramlist & " " & data2.VariableIdentifier
		End If

		Return paramlist
	End Function
	
	''' <summary>
	''' Looks up the object for a FieldDataType code; code 4 returns whatever
	''' GetDataClassifierObject gives for the stabilization key, which has been removed while the
	''' period is off. Codes outside 0 to 4 return Nothing.
	''' </summary>
	Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
		Dim result As DataClassifierBase

		result = Nothing

		Select Case enumType
			Case FieldDataType.solution
				result = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
			Case FieldDataType.flowRate
				result = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
			Case FieldDataType.contactTime
				result = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
			Case FieldDataType.extraWashWith
				result = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
			Case FieldDataType.stabilizationPeriod
				result = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
		End Select

		Return result
	End Function

       ''' <summary>
       ''' Includes every stored object whose IsVariable is True. Every system data object here is
       ''' created as a variable, so position, volume, overfill and report-end data are always in
       ''' the list next to any variable fields.
       ''' </summary>
       Public Overrides Function GetVariables() As FieldDataContainer
           Dim variables As ArrayList
           Dim curField As DictionaryEntry
           Dim result As FieldDataContainer

           variables = New ArrayList()

           For Each curField In Me
               If CType(curField.Value, DataClassifierBase).IsVariable Then
                   variables.Add(curField.Value)
               End If
           Next

           result = New FieldDataContainer()
           result.Add(Id, variables)

           Return result
       End Function

       ''' <summary>
       ''' The command has nothing to hide, so this returns at once.
       ''' </summary>
       Public Overrides Sub HideCommand()
           Return
       End Sub
	
	''' <summary>
	''' The order matters: the limits are adjusted before the data objects are built from them, Id
	''' is set before the descriptors capture it, and the detection adapter is obtained before
	''' SetFlowPath reads it.
	''' </summary>
	Public Overrides Sub Initialize(ByVal id As String)

           Try
               ' The section object is not kept. If GetSection throws, the message is only written
               ' to the console and Initialize carries on with the configuration as it stands.
               Dim configSection As Object = ConfigurationManager.Instance.GetSection(CAPTURE_CONFIGURATION_SECTION_NAME)
           Catch curException As Exception
               Console.WriteLine(curException.Message)
           End Try
           AdjustConfigurationLimits()
		Me.Id = id
		' Name comes from the configuration, so the identifiers built by GetIdentifierForMethod
		' and the cycle labels follow the configured command name.
		Name = CaptureConfiguration.Instance.commandName
		CommandRuleType = CaptureConfiguration.Instance.ruleType

		' instantiate detection adapter
		_detectionAdapter = MethodManager.Instance.GetDetectionAdapter()

		CreateInternalDataPlaceholders()
           SetFlowPath()
       End Sub
	
	Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)
		' The flags are loaded first, so the optional objects exist before
		' LoadDataClassifierObjects runs.
		LoadCommandSpecificData(node)
		LoadDataClassifierObjects(node, methodRunVersion)
	End Sub
	
	Public Overrides Sub PrintTemplate()

	End Sub
	
	''' <summary>
	''' Report points may refer to this command; GetRefereableParts lists the parts they can use.
	''' </summary>
	Public Overrides ReadOnly Property Refereable() As Boolean
		Get
			Return True
		End Get
	End Property
	
	Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
		Get
			Return 1
		End Get
	End Property
	
	Public Overrides Sub SaveCommand(ByVal method As XmlDocument, ByVal node As XmlNode)
		' The flags are written before the data objects, matching the order LoadCommand reads them
		' back.
		SaveCommandSpecificData(method, node)
		SaveDataClassifierObjects(method, node)
	End Sub
	
	''' <summary>
	''' A new CaptureControl is built for this command under parentControl on every call.
	''' </summary>
	Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
		Dim cc As New CaptureControl(Me, parentControl)
		cc.Show()
	End Sub
	
	''' <summary>
	''' In run mode every field is checked, even those listed in userDefinedVariables; in other
	''' modes, fields in that list are skipped when a list is given.
	''' </summary>
	Public Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As verificationMode) As Boolean
		Dim success As Boolean

		success = True
		If verifyMode = verificationMode.runMode Then
			If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
				success = False
			End If
		Else
			' With no user-defined list, IsFieldUserDefined is False for every field, so the
			' unconditional pass alone covers them all. Otherwise the conditional pass runs.
			If userDefinedVariables Is Nothing Then
				If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
					success = False
				End If
			Else
				If Not VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then
					success = False
				End If
			End If
		End If

		Return success
	End Function
	
	''' <summary>
	''' Checks only fixed values through the public Verify... helpers; variable solution and contact
	''' time are left to the per-cycle checks. And is not short-circuit, so every check runs and
	''' adds its message even after an earlier failure.
	''' </summary>
	Public Overrides Function Verify(ByRef message As System.Text.StringBuilder) As Boolean
		Dim success As Boolean

		success = True
		If IsSolutionVariable = False Then
			success = success And VerifySolutionName(CaptureSolution, message)
		End If
		If IsContactTimeVariable = False Then
			success = success And VerifyContactTime(ContactTime.ToString(), message)
		End If
		success = success And VerifyFlowRate(FlowRate.ToString(), message)
		success = success And VerifyFlowPath(FlowPath, message)
		If _useExtraWash = True Then
			success = success And VerifyExtraWashSolution(extraWash, message)
		End If
		If _useStabilizationPeriod = True Then
			success = success And VerifyStabilizationPeriod(stabilizationPeriod.ToString, message)
		End If

		' The capture volume is checked only for a fixed contact time, and always with the stored
		' FlowRate, whether or not the flow rate is variable.
		If IsContactTimeVariable = False Then
			success = success And VerifyCaptureVolume(Me.FlowRate, _
			                                          Me.ContactTime, _
			                                          message)
		End If

		Return success
	End Function
	
	''' <summary>
	''' Applies defaults in list order with case-sensitive key matching; unknown keys are ignored.
	''' Order counts: "extraWashSolution" and "stabilizationTime" only take effect after their
	''' include keys have switched the option on, because those values are ignored while the option
	''' is off.
	''' </summary>
	Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)

		For i As Integer = 0 To defaultValuesList.Count - 1
			If CStr(defaultValuesList(i).Key).Equals("captureSolution") Then
				Me.CaptureSolution = CType(defaultValuesList(i).Value, String)
			ElseIf CStr(defaultValuesList(i).Key).Equals("contactTime") Then
				Me.ContactTime = CType(defaultValuesList(i).Value, Integer)
			ElseIf CStr(defaultValuesList(i).Key).Equals("flowRate") Then
				Me.FlowRate = CType(defaultValuesList(i).Value, Integer)
			ElseIf CStr(defaultValuesList(i).Key).Equals("usePredip") Then
				' Any value other than "YES", compared case-insensitively, switches the option
				' off, which removes its objects.
				If CType(defaultValuesList(i).Value, String).ToUpper.Equals("YES") Then
					Me.Predip = True
				Else
					Me.Predip = False
				End If 
			ElseIf CStr(defaultValuesList(i).Key).Equals("includeExtraWash") Then
				If CType(defaultValuesList(i).Value, String).ToUpper.Equals("YES") Then
					useExtraWash = True
				Else
					useExtraWash = False
				End If 
			ElseIf CStr(defaultValuesList(i).Key).Equals("extraWashSolution") Then
				' The extra wash solution object exists only while useExtraWash is True, so the
				' value is ignored otherwise. It takes effect only if "includeExtraWash" = YES
				' comes earlier in the list.
				If useExtraWash Then
					extraWash = CType(defaultValuesList(i).Value, String)
				End If
			ElseIf CStr(defaultValuesList(i).Key).Equals("includeStabilizationTime") Then
				If CType(defaultValuesList(i).Value, String).ToUpper.Equals("YES") Then
					useStabilizationPeriod = True
				Else
					useStabilizationPeriod = False
				End If
			ElseIf CStr(defaultValuesList(i).Key).Equals("stabilizationTime") Then
				' The stabilizationPeriod setter ignores the value while the period is off, so
				' this only has an effect after "includeStabilizationTime" = YES.
				stabilizationPeriod = CType(defaultValuesList(i).Value, Integer)
			End If
		Next
	End Sub

	''' <summary>
	''' Marks fields as variable ("YES", in any case) or fixed (any other text). SetVariableStatus
	''' ignores fields whose objects are absent, so the extra wash solution and stabilization period
	''' must be switched on first.
	''' </summary>
	Public Overrides Sub SetVariableValues(ByVal variableValuesList As KeyValueList)
		For i As Integer = 0 To variableValuesList.Count - 1
			If CStr(variableValuesList(i).Key).Equals("captureSolution") Then
				If CType(variableValuesList(i).Value, String).ToUpper.Equals("YES") Then
					SetVariableStatus(_DYN_DATA_SOLUTION_NAME, True)
				Else
					SetVariableStatus(_DYN_DATA_SOLUTION_NAME, False)
				End If
			ElseIf CStr(variableValuesList(i).Key).Equals("contactTime") Then
				If CType(variableValuesList(i).Value, String).ToUpper.Equals("YES") Then
					SetVariableStatus(_DYN_DATA_CONTACT_TIME, True)
				Else
					SetVariableStatus(_DYN_DATA_CONTACT_TIME, False)
				End If
			ElseIf CStr(variableValuesList(i).Key).Equals("flowRate") Then
				If CType(variableValuesList(i).Value, String).ToUpper.Equals("YES") Then
					SetVariableStatus(_DYN_DATA_FLOW_RATE, True)
				Else
					SetVariableStatus(_DYN_DATA_FLOW_RATE, False)
				End If
			ElseIf CStr(variableValuesList(i).Key).Equals("extraWashSolution") Then
				If CType(variableValuesList(i).Value, String).ToUpper.Equals("YES") Then
					SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, True)
				Else
					SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, False)
				End If
			ElseIf CStr(variableValuesList(i).Key).Equals("stabilizationTime") Then
				If CType(variableValuesList(i).Value, String).ToUpper.Equals("YES") Then
					SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, True)
				Else
					SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, False)
				End If
			End If
		Next
	End Sub


       ''' <summary>
       ''' Verifies a candidate solution name against the solution field's value object. On failure
       ''' it appends the configured message and the validator's error text without a trailing
       ''' newline, and returns False through the function name.
       ''' </summary>
       Public Function VerifySolutionName(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String


           fieldId = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id

           If (CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifySolutionName = False
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Same pattern as VerifySolutionName, for the contact time text against its range value.
       ''' </summary>
       Public Function VerifyContactTime(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String

           fieldId = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
           If (CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifyContactTime = False
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Same pattern as VerifySolutionName, for the object stored under the concentration key,
       ''' with the InvalidConcentration message.
       ''' </summary>
       Public Function VerifyConcentration(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String

           fieldId = CType(GetDataClassifierObject(_DYN_DATA_CONC), FieldData).Id
           If (CType(GetDataClassifierObject(_DYN_DATA_CONC), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONCENTRATION, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifyConcentration = False
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Same pattern, for the extra wash solution. The object exists only while extra wash is on,
       ''' which is why the Verify overload calls this only in that case.
       ''' </summary>
       Public Function VerifyExtraWashSolution(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String

           fieldId = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id
           If (CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifyExtraWashSolution = False
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Same pattern, for the stabilization period. The overload Verify calls this only while the
       ''' period is on, since the object is removed otherwise.
       ''' </summary>
       Public Function VerifyStabilizationPeriod(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String

           fieldId = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
           If (CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifyStabilizationPeriod = False
           Else
               Return True
           End If
       End Function

       ''' <summary>
       ''' Same pattern, for the flow rate text against its clamped range.
       ''' </summary>
       Public Function VerifyFlowRate(ByVal value As String, ByVal message As StringBuilder) As Boolean

           Dim msg As String
           Dim errorMessage As New StringBuilder()
           Dim fieldId As String

           fieldId = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
           If (CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.Verify(value, errorMessage) = False) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, GuiName, value)
               message.Append(msg & " ")
               message.Append(errorMessage.ToString())
               VerifyFlowRate = False
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Accepts the value only if the current detection mode allows it. Unlike the other public
       ''' helpers, this one appends a newline after the message; errorMessage stays empty, so
       ''' nothing is added after it.
       ''' </summary>
       Public Function VerifyFlowPath(ByVal value As String, ByRef message As StringBuilder) As Boolean

           Dim errorMessage As New StringBuilder()
           Dim msg As String
           errorMessage.Length = 0
           If Not GetCurrentFlowPathValues.Contains(value) Then
               msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, GuiName, value)
               message.Append(msg)
               message.Append(System.Environment.NewLine)
               message.Append(errorMessage.ToString())
               VerifyFlowPath = False
           Else
               Return True
           End If

       End Function

       'public function Verify Capture volume 
       'Verify the capturevolume, the equation is capturevolume=contacttime*flowrate/60
       'as all these three are variables, need to make sure capture volume is between the volume range defined in the cfg file
       Public Function VerifyCaptureVolume(ByVal flowRate As Integer, _
                                       ByVal contactTime As Integer, _
                                        ByVal message As StringBuilder, _
                                         Optional ByVal fixedFlowRate As Boolean = False) As Boolean

           Dim CaptureVolId As String
           Dim errorMessage As New StringBuilder()
           Dim msg As String
           Dim capturevolume As Integer

           ' By default the computed volume is verified against the volume range. With
           ' fixedFlowRate True, the allowed contact time range is derived from the volume range
           ' instead: a range of 10 to 100 at flow 30 gives 20 to 200 s, so a contact time of 250
           ' fails with "It must be in the range 20-200". A flow of 0 there makes the division
           ' infinite, which CInt rejects.
           If (fixedFlowRate = False) Then
               capturevolume = CInt((contactTime * flowRate) / 60)
               CaptureVolId = GetDataClassifierObject(_DYN_DATA_VOL).Id
               If (GetDataClassifierObject(_DYN_DATA_VOL).Value.Verify(capturevolume, errorMessage) = False) Then
                   msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, GuiName, CStr(capturevolume))
                   message.Append(msg & " ")
                   message.Append(errorMessage.ToString())
                   VerifyCaptureVolume = False
               Else
                   Return True
               End If
           Else
               Dim capVolRange As IntegerRangeValue = CType(GetDataClassifierObject(_DYN_DATA_VOL).Value, IntegerRangeValue)
               Dim minContactTime As Integer = CInt(((capVolRange.Min * 60) / flowRate))
               Dim MaxContactTime As Integer = CInt((capVolRange.Max * 60) / flowRate)
               If (contactTime < minContactTime OrElse contactTime > MaxContactTime) Then
                   message.Append(MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW, GuiName))
                   message.Append(System.Environment.NewLine)
                   msg = MessageManagement.MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, GuiName, contactTime.ToString())
                   msg &= " It must be in the range " & CStr(minContactTime) & "-" & CStr(MaxContactTime)
                   message.Append(msg)

                   VerifyCaptureVolume = False
               Else
                   Return True
               End If
           End If


       End Function

	''' <summary>
	''' Returns 0 or 1 for the fail count, like VerifyFieldData. The check is skipped when either
	''' contact time or flow rate is user-defined, unless unconditionalVerification is True, because
	''' the volume depends on both. A failure message always ends with the note naming the cycle.
	''' </summary>
	Private Function VerifyVolume(ByVal unconditionalVerification As Boolean, _
	                            ByVal messageSection As String, _
	                            ByVal messageKey As String, _
	                            ByVal fieldList As KeyValueList, _
	                            ByVal methodValues As KeyValueList, _
	                            ByVal userDefinedVariables As StringCollection, _
	                            ByRef message As StringBuilder) As Integer

		Dim errorMessage As New StringBuilder()
		Dim msg As String
		Dim cycleMessage As String
		Dim success As Boolean = True
		Dim capturevolume As Integer
		Dim contactTimefield As FieldData
		Dim flowRatefield As FieldData
		Dim flowRateValue As Integer
		Dim contactTimeValue As Integer
		Dim additionalInformation As String()

		errorMessage.Length = 0
		If Not (IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME) _
		   Or IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_RATE)) _
		   Or unconditionalVerification Then

			' Start verification of volume depending on flowrate and contacttime

			' find out if flow is variable and get value for flow
			flowRatefield = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
			' For a variable field the cycle's text is converted with CInt; fieldList must then
			' hold a numeric entry under the field's Id, or the conversion throws.
			If flowRatefield.IsVariable Then
				flowRateValue = CInt(CStr(fieldList.ItemValue(flowRatefield.Id)))
			Else
				flowRateValue = FlowRate
			End If

			' find out if contacttime is variable and get value for time
			contactTimefield = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
			If contactTimefield.IsVariable Then
				contactTimeValue = CInt(CStr(fieldList.ItemValue(contactTimefield.Id)))
			Else
				contactTimeValue = ContactTime
			End If
			' Same formula as VerifyRunMode: 60 s at 45 µl/min gives 45, and a result such as 7.5
			' rounds to 8 because CInt rounds half to even.
			capturevolume = CInt(contactTimeValue * flowRateValue / 60)

			If CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value.Verify(capturevolume, errorMessage) = False Then
				success = False
				additionalInformation = New String() {GuiName, CStr(capturevolume)}
				msg = MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _
					                                                                messageKey, _
					                                                                additionalInformation)
				additionalInformation = New String() {GuiName, Me.CycleReference.name}
				cycleMessage = MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _
																					 _VERIFY_MESSAGE_VALUE_IN_CMD, _
																					 additionalInformation)
				message.Append(msg & " " & errorMessage.ToString() & " " & cycleMessage & System.Environment.NewLine)
			End If
		End If

		If success = True Then
			Return 0
		Else
			Return 1
		End If
	End Function

	''' <summary>
	''' Checks the stored flow path against the values allowed in the current detection mode, unless
	''' the flow path is user-defined and the check is conditional. errorMessage stays empty, so a
	''' failure adds the configured message, a space and a newline.
	''' </summary>
	Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, _
							  ByVal messageSection As String, _
							  ByVal messageKey As String, _
							  ByVal fieldList As KeyValueList, _
							  ByVal methodValues As KeyValueList, _
							  ByVal userDefinedVariables As StringCollection, _
							  ByRef message As StringBuilder) As Integer

		Dim msg As String
		Dim errorMessage As New StringBuilder()
		Dim success As Boolean = True
		Dim args() As String

		errorMessage.Length = 0
		If Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH) _
			Or unconditionalVerification Then

			Dim path As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
			If Not GetCurrentFlowPathValues.Contains(path) Then
				success = False
				args = New String() {GuiName, path}
				msg = MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
				message.Append(msg & " " & errorMessage.ToString() & System.Environment.NewLine)
			End If
		End If

		If success Then
			Return 0
		Else
			Return 1
		End If

	End Function

#End Region

	''' <summary>
	''' Report points come from the capture configuration; AddReportPoints gives them unique names
	''' within the cycle.
	''' </summary>
	Public Overrides Sub CreatePredefinedReportPoints()
		AddReportPoints()
	End Sub
       ''' <summary>
       ''' Asks the cycle for the fields it holds for this command's Id and keeps only FieldData
       ''' entries, skipping system data, before the type filter below.
       ''' </summary>
       Public Function GetCommandOriginalVariables() As ArrayList
           Dim cmdVar As KeyValueList
           Dim dco As DataClassifierBase
           Dim fd As FieldData
           Dim dco2 As ValueBase
           Dim formattedFields As New ArrayList()

           cmdVar = CycleReference.GetFields.CreateFieldList(Id)

           For i As Integer = 0 To cmdVar.Count - 1
               dco = CType(cmdVar(i).Value, DataClassifierBase)
               If TypeOf dco Is FieldData Then
                   fd = CType(dco, FieldData)
                   ' Contact time, flow rate, flow path, dissociation time and stabilization
                   ' period are all described with DynamicDataType.Generic here, so this filter
                   ' drops them. The solution fields remain.
                   If fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.Generic Then
                       formattedFields.Add(fd)
                   End If
               End If
           Next

           Return formattedFields
       End Function
#End Region
   End Class
