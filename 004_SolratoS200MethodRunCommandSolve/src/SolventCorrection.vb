Imports System.Collections.Specialized
Imports System.Xml
Imports System.Text
Imports Solrato.MessageManagement
Imports Solrato.ConfigurationManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model


Public Class SolventCorrection
	Inherits BaseCommand

#Region "Constants"
       'SCInject Command (parameter command name), see in Model/MethodManager/CmdIfcReader
       Private Const _COMMAND_NAME As String = "solvent"

       'Dynamic data
       'see VerificationMessages.config, Config/Messages/SolventCorrection, InvalidVolume
       'Dynamic data Flow rate
       'See also Method.config CommandSolventCorrection/solventCorrection/commandDef/field/@id
       'That field must match, see also command/Constants
       Private Const _DYN_DATA_FLOW_RATE As String = "solvent_flowRate"
       'Dynamic data Solution
       'See also Method.config CommandSolventCorrection/solventCorrection/automaticData/field/@id
       'That field must match, see also command/Constants
       Private Const _DYN_DATA_SOLUTION_NAME As String = "solvent_solution"
       'Dynamic data Position
       'See also method.config CommandSolventCorrection/solventCorrection/automaticData/field/@id
       'That field must match, see also command/Constants
       Private Const _DYN_DATA_POS As String = "solvent_pos"
       'Dynamic data Injection volume
       'See also Method.config CommandSolventCorrection/solventCorrection/automaticData/field/@id
       'That field must match, see also command/Constants
       Private Const _DYN_DATA_VOLUME As String = "solvent_volume"
	'Dynamic data Overfill
	'See also Method.config CommandSolventCorrection/solventCorrection/automaticData/field/@id
       'That field must match, see also command/Constants
	Private Const _DYN_DATA_OVERFILL As String = "solvent_overfill"

       'See SolventCorrection.config
       Private Const SOLVENT_CORRECTION_CONFIGURATION_SECTION_NAME As String = "commandSolventCorrection/solventCorrectionConfiguration"

	'See Config/Method/Method.config CommandSolventCorrection/solventCorrection/commandDef/constraints
	'limits for dynamic field variable, volume: Volume (µl)
       'Field.EnumType Enum.Volume
       'Config/Messages/SolventCorrection/InvalidVolume
       Private Const _CONSTRAINT_MIN_VOLUME As String = "minVolume"
       Private Const _CONSTRAINT_MAX_VOLUME As String = "maxVolume"

	'See Config/Method/Method.config CommandSolventCorrection/solventCorrection/commandDef/constraints
	'limits for dynamic field variable, flowrate: flow rate (µl/min)
       'Field.EnumType Enum.FlowRate
       'Config/Messages/SolventCorrection/InvalidFlowRate
	Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
	Private Const _CONSTRAINT_MAX_FLOw As String = "maxFlow"

	'See Config/Method/Method.config CommandSolventCorrection/solventCorrection/commandDef/settings
	'default settings
	Private Const _SETTINGS_CONTACT_TIME As String = "defaultContactTime"
	Private Const _SETTINGS_FLOW As String = "defaultFlow"
	Private Const _SETTINGS_DISSOCIATION_TIME As String = "defaultDissociationTime"

       'ui
       Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
#End Region

#Region "Private members"
	'Dynamic data Solution, name
	'dont use private members to store its value
#End Region

#Region "Public members"
       ''' <summary>
       ''' Raised only by the FlowRate setter.
       ''' </summary>
       Public Event FlowRateChanged()
#End Region

#Region "Verify constants"
       'Verification messages
       Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
       Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
       Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
       Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
       Private Const _VERIFY_MESSAGE_INVALID_DETECTION As String = "InvalidDetection"

       'ui
       Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"
       Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "

       'MDL command name
       Private Const _MDL_COMMAND As String = "SCInject"
#End Region

#Region "Properties"
       ''' <summary>
       ''' Get/Set Flow Rate
       ''' </summary>
       ''' <value>flow rate</value>
       ''' <returns>flow rate</returns>
	Public Property FlowRate() As Integer
		Get
               ' Needs the flow field that Initialize creates. Unlike IsFlowRateVariable, there
               ' is no check for a missing entry here.
               Return CType(DirectCast(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value
		End Get
		Set(ByVal Value As Integer)
               CType(DirectCast(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value = Value
               ' The event is raised after the value is stored, so handlers read the new flow
               ' rate.
               RaiseEvent FlowRateChanged()
		End Set
       End Property

       ''' <summary>
       ''' Returns True if flowrate is varaible, False if constant
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       Public ReadOnly Property IsFlowRateVariable() As Boolean
           Get
               Dim d As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
               ' Returns False before Initialize has created the flow field.
               If (d Is Nothing) Then
                   Return False
               End If
               Return CType(d, FieldData).IsVariable
           End Get
       End Property
#End Region

#Region "Constructor"
       ''' <summary>
       ''' Constructor
       ''' </summary>
       ''' <remarks></remarks>
       Public Sub New()
           MyBase.New()
       End Sub

#End Region

#Region "Public methods"
       ''' <summary>
       ''' Generate MDL code for command
       ''' </summary>
       ''' <returns>    MDL code</returns>
       ''' <remarks></remarks>
       Public Overrides Function GenerateMDLCode() As String
           Dim result As String = ""
           Dim injectStart As String     'the string holding the syringe position in where the injection starts
           Dim reportPoint As String     'the reportpoint for the command */
           Dim flowRateCode As String    'flowrate in µL/min
           Dim settingsList As KeyValueList = SolventCorrectionConfiguration.Instance.Settings
           ' The doubled quotes put literal quote marks around the identifier. For example,
           ' NameIdentifier 3 gives INJECTID "Solvent_Correction_3".
           Dim command As String = "INJECTID " & """" & GetIdentifierForMethod() & """"
           'sk this variable will be set by the automatic data object, see below
           'which contains the solvent volume 
           Dim volumeVariablePlaceholder As String = CType(GetDataClassifierObject(_DYN_DATA_VOLUME), SystemData).ParameterIdentifier
           '-----------------------------------------------------------------
           '* and then continue with solutionName. Getting the solvent name
           CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), SystemData).Value, StringValue).Value = Name & NameIdentifier
           '* Get the syringe postion for the injection start
           injectStart = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier
           '* next check if flow rate is variable or constant and set the
           ' templates accordingly
           If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
               flowRateCode = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).ParameterIdentifier
           Else
               flowRateCode = CType(FlowRate, String)
           End If
           ' Emits Flow, INJECTID, Flowpath, the SCInject line and the report point, in that
           ' order. Each line is prefixed with a newline, so the result starts with a line break.
           result &= System.Environment.NewLine & _
                    "Flow " & flowRateCode
           result &= System.Environment.NewLine & _
                    command
           '* add the flow path to the command
           result &= System.Environment.NewLine & _
                    "Flowpath " & GetFlowPathMDLCode()
           '* create the command string itself (we need that to ask for the volume ) */
           result &= System.Environment.NewLine & _
                    "* SCInject " & injectStart & " " & injectStart & " " & volumeVariablePlaceholder & " " & flowRateCode & " " & CType(settingsList.ItemValue(_SETTINGS_DISSOCIATION_TIME), String)
           ' The report point is tied to the INJECT part, the only part listed by
           ' RefereableParts. The contact time comes from settings.
           reportPoint = CycleReference.GenerateReportPointMDLCode(Id, CType(RefereableParts().ItemValue("INJECT"), String), Nothing, CType(settingsList.ItemValue(_SETTINGS_CONTACT_TIME), String))
           result &= System.Environment.NewLine & _
                 reportPoint

           Return result
       End Function

       ''' <summary>
       ''' Get key words for this command
       ''' </summary>
       ''' <returns>null</returns>
       ''' <remarks></remarks>
       Public Overrides Function GetKeyWords() As String
           Return Nothing
       End Function

       ''' <summary>
       ''' Get parameter names for all variables
       ''' </summary>
       ''' <returns>parameter names for all variables</returns>
       ''' <remarks></remarks>
       Public Overrides Function GetParamCode() As String
           ' Lists position, volume and flow rate, in that order, each preceded by a space.
           ' GetTemplateCode builds the same sequence with variable identifiers instead of
           ' parameter identifiers.
           Dim eResult As String = ""
           Dim sd As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
           If sd.IsVariable Then eResult &= " " & sd.ParameterIdentifier
           sd = CType(GetDataClassifierObject(_DYN_DATA_VOLUME), SystemData)
           If sd.IsVariable Then eResult &= " " & sd.ParameterIdentifier
           Dim fd As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
           If fd.IsVariable Then eResult &= " " & fd.ParameterIdentifier
           Return eResult
       End Function

       ''' <summary>
       ''' Get variables' templates for all variables (variables identifier)
       ''' </summary>
       ''' <returns>
       ''' variables' templates for all variables (variables identifier)
       ''' </returns>
       ''' <remarks></remarks>
       Public Overrides Function GetTemplateCode() As String
           ' Same order as GetParamCode: position, volume, flow rate.
           Dim eResult As String = ""
           Dim sd As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
           If sd.IsVariable Then eResult &= " " & sd.VariableIdentifier
           sd = CType(GetDataClassifierObject(_DYN_DATA_VOLUME), SystemData)
           If sd.IsVariable Then eResult &= " " & sd.VariableIdentifier
           Dim fd As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
           If fd.IsVariable Then eResult &= " " & fd.VariableIdentifier
           Return eResult
       End Function

       ''' <summary>
       ''' Hide command (not implemented)
       ''' </summary>
       ''' <remarks></remarks>
       Public Overrides Sub HideCommand()
       End Sub

       ''' <summary>
       ''' Initializes the command
       ''' </summary>
       ''' <param name="id">id of the command</param>
       ''' <remarks></remarks>
       Public Overrides Sub Initialize(ByVal id As String)
           ' A failure to load the section is only written to the console. Initialization still
           ' goes on and reads SolventCorrectionConfiguration.Instance.
           Try
               ConfigurationManager.Instance.GetSection(SOLVENT_CORRECTION_CONFIGURATION_SECTION_NAME)
           Catch ex As Exception
               Console.WriteLine(ex.Message)
           End Try
           ' Limits are adjusted before the data placeholders are built, because
           ' CreateDynamicData reads the min and max constraints from the configuration.
           AdjustConfigurationLimits()
           ' Id and Name must be set before CreateInternalDataPlaceholders. Every
           ' DynamicDataDescriptor takes Id, and the flow field takes Name as its owner text.
           MyBase.Id = id
           MyBase.Name = SolventCorrectionConfiguration.Instance.solventCorrectionName
           MyBase.CommandRuleType = SolventCorrectionConfiguration.Instance.ruleType
           CreateInternalDataPlaceholders()
       End Sub

	''' <summary>
	''' Called when loading method
	''' </summary>
	''' <param name="commandVersionInLoadedMethod">version of command
	''' in loaded method.</param>
	''' <param name="node">node</param>
	''' <param name="methodRunVersion">version of method Run</param>
	''' <remarks></remarks>
	Public Overloads Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As XmlNode, ByVal methodRunVersion As String)
		' All persisted state lives in the data classifier objects. This class has no fields
		' of its own to load or save.
		MyBase.LoadDataClassifierObjects(node, methodRunVersion)
	End Sub

       ''' <summary>
       ''' Print template (not implemented) 
       ''' </summary>
       ''' <remarks></remarks>
       Public Overrides Sub PrintTemplate()
       End Sub

	''' <summary>
	''' Gets value for Refereable
	''' </summary>
	''' <value>True</value>
	''' <remarks>True</remarks>
       Public Overrides ReadOnly Property Refereable() As Boolean
		Get
			Return True
		End Get

	End Property

	''' <summary>
	''' Called when saving method
	''' </summary>
	''' <param name="method">node which parent node is xmlnode</param>
	''' <param name="node">xmlNode</param>
	''' <remarks></remarks>
	Public Overrides Sub SaveCommand(ByVal method As XmlDocument, ByVal node As XmlNode)
		MyBase.SaveDataClassifierObjects(method, node)
	End Sub

	''' <summary>
	''' Instantiates and displays the corresponding user control
	''' </summary>
	''' <param name="parentControl">pointer to the callers control,
	''' in order to create the parent-child-rel. for the new view</param>
	''' <remarks></remarks>
	Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
		Dim solventCorrectionControl As New SolventCorrectionControl(Me, parentControl)
		solventCorrectionControl.Show()
	End Sub
	''' <summary>
	''' Gets command data for the cycle
	''' </summary>
	''' <param name="commandValues"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetCommandDataForCycle(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList) As Solrato.MethodRun.Util.KeyValueList
		Return Nothing
	End Function
	''' <summary>
	''' Gets command details
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
		Dim myStringList As New StringCollection()
		myStringList.Add("Contact time (s): " & CType(ContactTime, String))
		Dim flowField As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
		If flowField.IsVariable() Then
			myStringList.Add(flowField.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
		Else
               myStringList.Add(flowField.UiText & ": " & CType(FlowRate, String))
		End If
		myStringList.Add("Flow path: " & FlowPathTextValue())
		Return myStringList
	End Function
	''' <summary>
	''' Returns a string including the most important data of command.
	''' This is used in view when expanding the command tree
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetCommandSummary() As String
		Return ""
	End Function
	''' <summary>
	''' Verifies data
	''' </summary>
	''' <param name="fieldList"></param>
	''' <param name="methodValues"></param>
	''' <param name="userDefinedVariables"></param>
	''' <param name="message"></param>
	''' <param name="verifyMode"></param>
	''' <returns></returns>
	''' <remarks>True if ok, false if not</remarks>
       Public Overloads Overrides Function Verify(ByVal fieldList As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList, ByVal userDefinedVariables As System.Collections.Specialized.StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
		Dim eResult As Boolean = True
		' In Run mode the variables are checked unconditionally, including user-defined ones,
		' and only once.
		If (verifyMode = verificationMode.runMode) Then
			'only verify variables
			If (Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message)) Then	'sk
				eResult = False
			End If
		Else
               ' When userDefinedVariables is Nothing, only the first pass checks the fields, so a
               ' failing field appends its message once.
               If userDefinedVariables Is Nothing AndAlso Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                   eResult = False
               End If
               If userDefinedVariables IsNot Nothing AndAlso Not VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then    'sk
                   eResult = False
               End If

           End If

           Return eResult
       End Function

	''' <summary>
	'''     Verify a command and create error message if necessary.
	''' </summary>
	''' <param name="message"> "appended" error message(s) if error.</param>
       Public Overloads Overrides Function Verify(ByRef message As StringBuilder) As Boolean
           If GetDataClassifierObject(_DYN_DATA_FLOW_RATE).IsVariable Then
               Return VerifyCommandAgainstDetection(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_INVALID_DETECTION, message) = 0
           End If
           Return VerifyMethodVariables(True, Nothing, Nothing, Nothing, message)
       End Function
	''' <summary>
	''' Gets refereable parts
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetRefereableParts() As Solrato.MethodRun.Util.KeyValueList
		Dim result As New KeyValueList

		Dim refListTemplate As KeyValueList = RefereableParts()
		Dim i As Integer
		For i = 0 To refListTemplate.Count - 1
               ' The key combines the command Id and the part with ":", and the display text
               ' combines GuiName and the part.
               result.Add(Id & ":" & CType(refListTemplate.Item(i).Value, String), GuiName & CType(refListTemplate.Item(i).Value, String))
		Next
		Return result
	End Function
       ''' <summary>
       ''' Sets calculated values
       ''' </summary>
       ''' <param name="commandValues"></param>
       ''' <param name="methodValues"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
	Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList) As Solrato.MethodRun.Util.KeyValueList
		Dim result As New KeyValueList
           'get the flow rate and the default contactTime
           Dim flow, overfillSCInject2, realVolume As Integer
           Dim overfillSCInject1 As Integer = 0
           Dim flowidentifier, volIdentifier, overfillIdentifier As String
           If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
               flowidentifier = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
               ' A variable flow rate comes from the per-cycle commandValues under the field's
               ' Id, not from the stored field value.
               flow = CType(commandValues.ItemValue(flowidentifier), Integer)
           Else
               flow = FlowRate
           End If
           ' Converts flow rate in µl/min and contact time in seconds into a volume in µl. For
           ' example, 30 µl/min for 120 s gives 60 µl. CInt rounds halves to the even integer, so
           ' 5 µl/min for 30 s gives 2.5 and becomes 2. This formula must stay the same as the
           ' one in VerifyVolume, so the volume that is verified is the volume that gets written.
           realVolume = CInt((flow * ContactTime) / 60.0)
           volIdentifier = CType(GetDataClassifierObject(_DYN_DATA_VOLUME), SystemData).Id
           result.Add(volIdentifier, realVolume)

           'get the overfill to add
           overfillSCInject1 = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_COMMAND, 1)
           overfillIdentifier = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id
           overfillSCInject2 = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_COMMAND, 2)
           ' The overfill written for the command is the sum of the overfills read for SCInject
           ' parts 1 and 2.
           result.Add(overfillIdentifier, overfillSCInject2 + overfillSCInject1)
           Return result
       End Function
	''' <summary>
	''' Gets all fields
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetAllFields() As Solrato.MethodRun.Model.FieldDataContainer
		Dim fList As New ArrayList()
		Dim d As DictionaryEntry
		' The command enumerates its data classifier objects as DictionaryEntry items. Here
		' every entry is included, SystemData as well as FieldData.
		For Each d In Me
			fList.Add(d.Value)
		Next

		Dim foundFieldData As New FieldDataContainer()
		foundFieldData.Add(Id, fList)
		Return foundFieldData
	End Function
	''' <summary>
	''' Gets fields
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetFields() As Solrato.MethodRun.Model.FieldDataContainer
		Dim fList As New ArrayList()
		Dim d As DictionaryEntry
		For Each d In Me
			' Only FieldData entries that are Constant or InputVary are returned. The flow
			' field is created as ResponseAndInputVary, so it is not in this list.
			If (TypeOf d.Value Is FieldData AndAlso (CType(d.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.AlwaysVaries Or _
			   CType(d.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.MayNotVary)) Then
				fList.Add(d.Value)
			End If
		Next

		Dim foundFieldData As New FieldDataContainer()
		foundFieldData.Add(Id, fList)
		Return foundFieldData
       End Function
	''' <summary>
	''' Gets variables
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetVariables() As Solrato.MethodRun.Model.FieldDataContainer
		Dim fList As New ArrayList()
		Dim d As DictionaryEntry
		For Each d In Me
			' Every entry must be a DataClassifierBase. Any other value makes the cast throw.
			If (CType(d.Value, DataClassifierBase).IsVariable) Then
				fList.Add(d.Value)
			End If
		Next

		Dim foundFieldData As New FieldDataContainer()
		foundFieldData.Add(Id, fList)
		Return foundFieldData
	End Function

       ''' <summary>
       '''     Specifies the required data collection rate.
       ''' </summary>
       ''' <remarks> Upper limit.</remarks>
       Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
		Get
               '(Not most optimal solution)
			Return 1
		End Get
	End Property

	Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
		Return Nothing
	End Function

	''' <summary>
	''' Gets command specific information
	''' </summary>
	''' <param name="commandValues"></param>
	''' <param name="methodValues"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList) As Object
		Return Nothing
	End Function

	''' <summary>
	'''     Set the default values for field variables.
	''' </summary>
	''' <param name="defaultValuesList"> KeyValueList containing the default values.</param>
	''' <remarks>     Scope public.</remarks>
	Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As Solrato.MethodRun.Util.KeyValueList)

	End Sub

	''' <summary>
	'''     Set the values for method variables.
	''' </summary>
	''' <param name="variableValuesList"> KeyValueList containing the method variable values.</param>
	''' <remarks>     Scope public.</remarks>
	Public Overrides Sub SetVariableValues(ByVal variableValuesList As Solrato.MethodRun.Util.KeyValueList)

	End Sub


	''' <summary>
	''' Creates predefined report points
	''' </summary>
	''' <remarks></remarks>
       Public Overrides Sub CreatePredefinedReportPoints()
           AddReportPoints()
	End Sub
	''' <summary>
	''' Display text for showing text box in dialog
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DisplayText() As String
		' The contact time is in seconds and the flow rate in µl/min. A variable flow rate
		' shows its stored value here.
		Return String.Format("The Solvent correction pulses will be run for {0} seconds with a flow rate of {1} µl/min.", ContactTime, FlowRate)
	End Function

#End Region

#Region "Private methods"

       ''' <summary>
       ''' Contact time
       ''' </summary>
       ''' <value>contact time</value>
       ''' <returns>contact time</returns>
       ''' <remarks></remarks>
       Private ReadOnly Property ContactTime() As Integer
		Get
               ' Contact time is always the configured default in seconds. It is not a field and
               ' cannot vary per cycle.
               Return CType(SolventCorrectionConfiguration.Instance.Settings.ItemValue(_SETTINGS_CONTACT_TIME), Integer)
		End Get

       End Property

       ''' <summary>
       ''' Creates key value list for refereable parts
       ''' </summary>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function RefereableParts() As KeyValueList
           Dim result As New KeyValueList
           result.Add("INJECT", "")
           Return result
       End Function


#Region "Internal data placeholders"

       ''' <summary>
       ''' Creates internal data placeholders
       ''' </summary>
       ''' <remarks></remarks>
       Private Sub CreateInternalDataPlaceholders()
           CreateDynamicData()
       End Sub

       ''' <summary>
       ''' Creates dynamic data
       ''' </summary>
       ''' <remarks></remarks>
       Private Sub CreateDynamicData()
           Dim constraintsList As KeyValueList = SolventCorrectionConfiguration.Instance.Constraints
           Dim settingsList As KeyValueList = SolventCorrectionConfiguration.Instance.Settings

           Dim d As New DynamicDataDescriptor(Id, _
                                                DynamicDataOwnerType.Command, _
                                                _DYN_DATA_FLOW_RATE, _
                                                DynamicDataVaries.CanVary, _
                                                DynamicDataScope.internal, _
                                                DynamicDataType.Generic, _
                                                False, _
                                                Nothing, _
                                                2, _
                                                "Inject", _
                                                True, _
                                                Nothing, _
                                                SolutionType.NotASolution)
           ' The default flow and its range come from configuration, after
           ' AdjustConfigurationLimits has run.
           Dim v As ValueBase = New IntegerRangeValue( _
                   CType(settingsList.ItemValue(_SETTINGS_FLOW), Integer), _
                   CType(constraintsList.ItemValue(_CONSTRAINT_MIN_FLOW), Integer), _
                   CType(constraintsList.ItemValue(_CONSTRAINT_MAX_FLOw), Integer))
           ' The flow rate starts as a constant, not a variable, and is created with
           ' NoVisibility.
           Dim flowField As FieldData = CreateFieldData(d, _
               v, _
               Name, _
               False, _
               _TEXT_FLOW_RATE, _
              FieldDataVisibility.MethodDefinition)
           AddDataClassifierObject(flowField.DynamicDataDescriptor.Name, flowField)

           'Create data for solution
           d = New DynamicDataDescriptor(Id, _
               DynamicDataOwnerType.Command, _
               _DYN_DATA_SOLUTION_NAME, _
               DynamicDataVaries.CanVary, _
               DynamicDataScope.internal, _
               DynamicDataType.Solution, _
               False, _
               Nothing, _
               2, _
               "SolventCorrection", _
               True, _
               Nothing, _
               SolutionType.SolventCorrection)


           Dim solution As SystemData = New SystemData(d, Nothing)
           ' The solution name is never a method variable. Its value is filled in by
           ' GenerateMDLCode.
           solution.IsVariable = False
           solution.Value = New StringValue()       ' Nothing
           ' The solution entry's Id is the dependency for the position, volume and overfill
           ' entries. So the solution must be created before them.
           Dim dependDynamicDataId As String = solution.Id
           AddDataClassifierObject(solution.DynamicDataDescriptor.Name, solution)


           'Create data for Position
           d = New DynamicDataDescriptor(Id, _
               DynamicDataOwnerType.Command, _
               _DYN_DATA_POS, _
               DynamicDataVaries.AlwaysVaries, _
               DynamicDataScope.internal, _
               DynamicDataType.Position, _
               False, _
               Nothing, _
               2, _
               "SolventCorrection", _
               True, _
               dependDynamicDataId, _
               SolutionType.NotASolution)

           Dim injectPos As SystemData = New SystemData(d, Nothing)
           ' Position and volume are created as variables, so GetParamCode and GetTemplateCode
           ' list them.
           injectPos.IsVariable = True
           injectPos.Value = New PositionValue()       ' Nothing
           AddDataClassifierObject(injectPos.DynamicDataDescriptor.Name, injectPos)


           'Create data for Volume
           d = New DynamicDataDescriptor(Id, _
               DynamicDataOwnerType.Command, _
               _DYN_DATA_VOLUME, _
               DynamicDataVaries.AlwaysVaries, _
               DynamicDataScope.internal, _
               DynamicDataType.Volume, _
               False, _
               Nothing, _
               2, _
               "SolventCorrection", _
               True, _
               dependDynamicDataId, _
               SolutionType.NotASolution)

           Dim injVolume As SystemData = New SystemData(d, Nothing)
           injVolume.IsVariable = True
           injVolume.Value = New IntegerRangeValue()
           CType(injVolume.Value, IntegerRangeValue).Min = CType(SolventCorrectionConfiguration.Instance.Constraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
           CType(injVolume.Value, IntegerRangeValue).Max = CType(SolventCorrectionConfiguration.Instance.Constraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

           AddDataClassifierObject(injVolume.DynamicDataDescriptor.Name, injVolume)

           'Create data for overfill
           d = New DynamicDataDescriptor(Id, _
               DynamicDataOwnerType.Command, _
               _DYN_DATA_OVERFILL, _
               DynamicDataVaries.AlwaysVaries, _
               DynamicDataScope.internal, _
               DynamicDataType.Overfill, _
               False, _
               Nothing, _
               2, _
               "Inject", _
               True, _
               dependDynamicDataId, _
               SolutionType.NotASolution)

           Dim overfill As SystemData = New SystemData(d, Nothing)
           overfill.IsVariable = True
           overfill.Value = New IntegerRangeValue()
           AddDataClassifierObject(overfill.DynamicDataDescriptor.Name, overfill)
       End Sub


       ''' <summary>
       ''' Gets identifier for method
       ''' </summary>
       ''' <returns>identifier for method</returns>
       ''' <remarks></remarks>
       Private Function GetIdentifierForMethod() As String
           Return "Solvent_Correction_" & CType(NameIdentifier, String)
       End Function

       ''' <summary>
       ''' Creates field data
       ''' </summary>
       ''' <param name="dynamicDataObject"></param>
       ''' <param name="value">value</param>
       ''' <param name="ownerUiText">ownerUiText</param>
       ''' <param name="isVariable"></param>
       ''' <param name="fieldUitext"></param>
       ''' <param name="visibility"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function CreateFieldData(ByVal dynamicDataObject As DynamicDataDescriptor, ByVal value As ValueBase, _
           ByVal ownerUiText As String, ByVal isVariable As Boolean, ByVal fieldUitext As String, ByVal visibility As FieldDataVisibility) As FieldData
           Dim d As New FieldData(dynamicDataObject, value, ownerUiText, fieldUitext)
           d.IsVariable = isVariable
           d.UiText = fieldUitext
           d.Visibility = visibility

           Me.AddDataClassifierObject(d.DynamicDataDescriptor.Name, d)
           Return d
       End Function
#End Region

#End Region

#Region "Private methods, Verify"

       ''' <summary>
       ''' Verifies method variables
       ''' </summary>
       ''' <param name="runMode"></param>
       ''' <param name="fieldList"></param>
       ''' <param name="methodValues"></param>
       ''' <param name="userDefinedVariables"></param>
       ''' <param name="message"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder) As Boolean
           Dim numberOfErrors As Integer = 0
           Dim errorsBeforeFlowCheck As Integer
           ' Records the error count before the flow check, so a change in the count shows that
           ' the flow check failed.
           errorsBeforeFlowCheck = numberOfErrors
           numberOfErrors += VerifyFieldData(runMode, _DYN_DATA_FLOW_RATE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, fieldList, methodValues, userDefinedVariables, message)
           Dim errorFound As Boolean
           If errorsBeforeFlowCheck <> numberOfErrors Then
               errorFound = True
           End If
           ' The volume is derived from the flow rate, so it is checked only when the flow rate
           ' check added no error. A bad flow rate then gives one message instead of a second,
           ' derived volume message.
           If (Not errorFound) Then
               numberOfErrors += VerifyVolume(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, fieldList, methodValues, userDefinedVariables, message)
           End If

           ' The detection check runs whatever the flow and volume results were.
           numberOfErrors += VerifyCommandAgainstDetection(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_INVALID_DETECTION, message)

           If numberOfErrors > 0 Then
               Return False
           End If
		Return True
	End Function

	''' <summary>
	''' Verifies field data
	''' </summary>
	''' <param name="unconditionalVerification"> Option Boolean either perform unconditional verification or
	''' verification only if data is a variable.</param>
	''' <param name="dynamicData">The id used to identify the dynamic data.</param>
	''' <param name="optionalMessageArgument">Optional message argument.</param>
	''' <param name="messageSection">key used to identify a specific MessageSection.</param>
	''' <param name="messageKey">The key used to identify a specific MessageKey.</param>
	Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, ByVal dynamicData As String, _
			ByVal optionalMessageArgument As String, ByVal messageSection As String, _
			ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder) As Integer
           Dim verificationResult As Boolean = True
           ' Checks the field unless it is user defined. unconditionalVerification overrides
           ' that. VB Or evaluates both sides, so IsFieldUserDefined always runs.
           If Not IsFieldUserDefined(userDefinedVariables, dynamicData) Or unconditionalVerification Then
               Dim d As FieldData = CType(GetDataClassifierObject(dynamicData), FieldData)
               If d.IsVariable Then
                   If Not fieldList Is Nothing Then
                       If Not VerifyValue(d, optionalMessageArgument, CType(fieldList.ItemValue(d.Id), String), messageSection, messageKey, message) Then verificationResult = False
                   Else
                       ' Without a fieldList, a variable field is verified against Nothing as its
                       ' value.
                       If Not VerifyValue(d, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then verificationResult = False
                   End If
               Else
                   ' A constant field is verified against its stored value through the other
                   ' VerifyValue overload.
                   If Not VerifyValue(d, optionalMessageArgument, messageSection, messageKey, message) Then verificationResult = False
               End If
           End If

           If verificationResult Then
               Return 0
           Else
               Return 1
           End If
       End Function

       ''' <summary>
       ''' Checks if field is user defined
       ''' </summary>
       ''' <param name="userDefinedVariables"></param>
       ''' <param name="dynamicData"></param>
       ''' <returns></returns>
       ''' <remarks>True if user defined, false if not</remarks>
       Private Function IsFieldUserDefined(ByVal userDefinedVariables As System.Collections.Specialized.StringCollection, ByVal dynamicData As String) As Boolean
           If (userDefinedVariables Is Nothing) Then
               Return False
           Else
               Return userDefinedVariables.Contains(GetDataClassifierObject(dynamicData).Id)
           End If
       End Function


       ''' <summary>
	''' Method verifies the value of one specific field, instantiating the input box and returning the errormessage
	''' in respect to the data classifier
	''' </summary>
	''' <param name="field">The field as a fielddata oject, used for verification.
	''' </param>
	''' <param name="optionalMessageArgument">Optional message argument.</param>
	''' <param name="value">The value, to be verified as string</param>
	''' <param name="messageSection">The message section for the message manager.</param>
	''' <param name="messageKey">The actual message key for the message manager.</param>
	''' <param name="message">String containing the error message.</param>
       Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal value As String, _
               ByVal messageSection As String, ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
           Dim verified As Boolean

           Dim responseMessage As StringBuilder = New StringBuilder

           ' The message text receives the arguments in this order: command name, checked value,
           ' optional argument.
           Dim messagearguments As String() = {GuiName, value, optionalMessageArgument}

           If Not field.Value.Verify(value, responseMessage) Then

               verified = False
               Dim errorMessage As String = MessageManager.Instance.GetMessageText(messageSection, messageKey, messagearguments)
               message.Append(errorMessage)
               message.Append(" " & responseMessage.ToString)

               ' field is typed FieldData and has already been dereferenced above, so the TypeOf
               ' test holds. Only IsVariable decides whether the extra message naming the cycle
               ' is added for a value set in the command.
               If Not field.IsVariable And TypeOf field Is FieldData Then

                   messagearguments = {GuiName, CycleReference.name}
                   errorMessage = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messagearguments)
                   message.Append(errorMessage)
               End If
               message.Append(System.Environment.NewLine)

           Else
               Return True
           End If
           Return verified
       End Function

       ''' <summary>
       ''' Verifies the value of one specific field
       ''' </summary>
       ''' <param name="field">The field as a fielddata object, used for verification</param>
       ''' <param name="optionalMessageArgument">Optional message argument.</param>
       ''' <param name="messageSection">The message section for the message manager.</param>
       ''' <param name="messageKey">The actual message key for the message manager.</param>
       ''' <param name="message">String containing the error message.</param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function VerifyValue(ByVal field As FieldData, _
           ByVal optionalMessageArgument As String, ByVal messageSection As String, _
           ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
           Dim verified As Boolean

           Dim responseMessage As StringBuilder = New StringBuilder

           Dim messagearguments As String() = _
               {GuiName, field.Value.ToString, optionalMessageArgument}

           If Not field.Value.Verify(responseMessage) Then
               verified = False
               Dim errorMessage As String = _
                   MessageManager.Instance.GetMessageText(messageSection, messageKey, messagearguments)
               message.Append(errorMessage)
               message.Append(" " & responseMessage.ToString & System.Environment.NewLine)

               If Not field.IsVariable And TypeOf field Is FieldData Then

                   messagearguments = {GuiName, _
                       CycleReference.name}
                   errorMessage = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messagearguments)
                   message.Append(errorMessage)
               End If
               message.Append(System.Environment.NewLine)
           Else
               Return True
           End If
           Return verified
       End Function

	''' <summary>
	''' Verifies Volume
	''' </summary>
	''' <param name="unconditionalVerification"></param>
	''' <param name="messageSection"></param>
	''' <param name="messageKey"></param>
	''' <param name="fieldList"></param>
	''' <param name="methodValues"></param>
	''' <param name="userDefinedVariables"></param>
	''' <param name="message"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function VerifyVolume(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, _
               ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder) As Integer
           Dim tempMsg As StringBuilder = New StringBuilder
           Dim verificationResult As Boolean = True
           Dim solvSys As SystemData
           Dim solvField As FieldData
           tempMsg.Length = 0
           ' Uses the flow rate's user-defined status to decide the volume check, because the
           ' volume follows from the flow rate.
           If Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_RATE) Or unconditionalVerification Then

               solvField = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
               Dim flowFieldVal As Integer
               If solvField.IsVariable Then
                   ' A variable flow rate is read from fieldList under the field's Id. CInt
                   ' throws InvalidCastException if that entry is not numeric text.
                   flowFieldVal = CInt(CType(fieldList.ItemValue(solvField.Id), String))
               Else
                   flowFieldVal = FlowRate
               End If
               ' Same flow-times-contact-time formula as GetCalculatedSystemDataValues, giving
               ' a volume in µl. If the two formulas drift apart,
               ' verification passes one volume while the method runs another.
               Dim volume As Integer = CInt((ContactTime * flowFieldVal) / 60.0)
               solvSys = CType(GetDataClassifierObject(_DYN_DATA_VOLUME), SystemData)
               If Not solvSys.Value.Verify(volume, tempMsg) Then
                   verificationResult = False

                   Dim errorMessage As String = MessageManager.Instance.GetMessageText(messageSection, messageKey, New String() {GuiName, CType(volume, String)})
                   Dim cycleMessage As String = MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, New String() {GuiName, CycleReference.name})
                   message.Append(errorMessage & " " & tempMsg.ToString & " " & cycleMessage & System.Environment.NewLine)
               End If
           End If
           If verificationResult Then
               Return 0
           Else
               Return 1
           End If
       End Function

	''' <summary>
	''' Verifies command against detection
	''' </summary>
	''' <param name="messageSection"></param>
	''' <param name="messageKey"></param>
	''' <param name="message"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function VerifyCommandAgainstDetection(ByVal messageSection As String, _
			ByVal messageKey As String, ByRef message As System.Text.StringBuilder) As Integer
           Dim tempMsg As StringBuilder = New StringBuilder
           Dim verificationResult As Boolean = True
           tempMsg.Length = 0
           ' In Single detection mode this command always fails verification.
           If MethodManager.Instance.GetDetectionAdapter.GetDetectionValue("Detection").Value.ToString.Equals("Single") Then
               verificationResult = False

               Dim errorMessage As String = MessageManager.Instance.GetMessageText(messageSection, messageKey, New String() {GuiName})

               message.Append(errorMessage & " " & tempMsg.ToString & System.Environment.NewLine)
           End If
           If verificationResult Then
               Return 0
           Else
               Return 1
           End If
       End Function

#End Region

#Region "private methods, Misc"
       ''' <summary>
       ''' Gets flow path MDL Code
       ''' </summary>
       ''' <returns>flow path MDL code</returns>
       ''' <remarks></remarks>
       Private Function GetFlowPathMDLCode() As String
           Dim result As String = ""
           Dim adapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter
           Dim d As DataClassifierBase = adapter.GetDetectionValue("Detection")
           Dim detectionField As DataClassifierBase
           ' Maps the detection mode to the Flowpath operand. Single takes the DetectionSingle
           ' value as it is. Dual "1,2" or "2-1" gives "1,2", and "3,4" or "4-3" gives "3,4".
           ' Multi gives "1,2,3,4". Any other mode or Dual value leaves the operand empty.
           If d.Value.ToString.Equals("Single") Then
               detectionField = adapter.GetDetectionValue("DetectionSingle")
               result = CType(detectionField.Value, StaticSetValue).Value
           ElseIf d.Value.ToString.Equals("Dual") Then
               detectionField = adapter.GetDetectionValue("DetectionDual")
               If CType(detectionField.Value, StaticSetValue).Value.Equals("1,2") Or CType(detectionField.Value, StaticSetValue).Value.Equals("2-1") Then
                   result = "1,2"
               ElseIf CType(detectionField.Value, StaticSetValue).Value.Equals("3,4") Or CType(detectionField.Value, StaticSetValue).Value.Equals("4-3") Then
                   result = "3,4"
               End If
           ElseIf d.Value.ToString.Equals("Multi") Then
               detectionField = adapter.GetDetectionValue("DetectionMulti")
               result = "1,2,3,4"
           End If
           Return result
       End Function

       ''' <summary>
       ''' Gets flow path for MDL code
       ''' </summary>
       ''' <returns>flow path for MDL code</returns>
       ''' <remarks></remarks>
       Private Function FlowPathTextValue() As String
           Dim result As String = ""
           Dim detectionMode As DataClassifierBase = MethodManager.Instance.GetDetectionAdapter.GetDetectionValue("Detection")
           ' Display text for the flow path: Single shows "-", Dual shows "Both" whichever pair
           ' the MDL code selects, and Multi shows "1,2,3,4". Any other mode gives an empty
           ' string.
           If detectionMode.Value.ToString.Equals("Single") Then
               result = "-"
           Else
               If detectionMode.Value.ToString.Equals("Dual") Then
                   result = "Both"
               Else
                   If detectionMode.Value.ToString.Equals("Multi") Then
                       result = "1,2,3,4"
                   End If
               End If
           End If
           Return result
       End Function
#End Region

#Region "Add report points"

       ''' <summary>
       ''' Adds report point
       ''' </summary>
       ''' <remarks></remarks>
       Private Sub AddReportPoints()
           ' Assigned in the naming loop below before every use, so nothing carries over between
           ' report points.
           Dim numberedReportPointName As String = ""
           Dim configReportPoint As XmlNode
           Dim reportPointName As String
           Dim reportPointTime As Integer
           Dim beforeAfterType As CycleAdapter.TypeBeforeAfter
           Dim startEndType As CycleAdapter.TypeStartEnd
           Dim commandPart As String
           Dim window As Integer
           Dim typeBaseline As CycleAdapter.TypeBaseLine
           Dim adapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)
           Dim numofRps As Integer = SolventCorrectionConfiguration.Instance.ReportPoints.Count

           For i As Integer = 0 To numofRps - 1
               configReportPoint = CType(SolventCorrectionConfiguration.Instance.ReportPoints(i), XmlNode)
               ' Each configured report point must carry name, time, beforeAfter, startEnd,
               ' commandPart, window and baseline attributes. A missing attribute is Nothing, so
               ' reading Value throws NullReferenceException. Non-numeric time or window text
               ' makes CInt throw.
               reportPointName = configReportPoint.Attributes("name").Value
               reportPointTime = CInt(configReportPoint.Attributes("time").Value)

               'BeforeAfter       
               If configReportPoint.Attributes("beforeAfter").Value.ToUpper.Equals("BEFORE") Then
                   beforeAfterType = CycleAdapter.TypeBeforeAfter.beforeInject
               ElseIf configReportPoint.Attributes("beforeAfter").Value.ToUpper.Equals("AFTER") Then
                   beforeAfterType = CycleAdapter.TypeBeforeAfter.afterInject
               Else
                   beforeAfterType = CType(-1, CycleAdapter.TypeBeforeAfter)
               End If

               'StartEnd          
               If configReportPoint.Attributes("startEnd").Value.ToUpper.Equals("START") Then
                   startEndType = CycleAdapter.TypeStartEnd.injectStart
               ElseIf configReportPoint.Attributes("startEnd").Value.ToUpper.Equals("END") Then
                   startEndType = CycleAdapter.TypeStartEnd.injectEnd
               Else
                   startEndType = CType(-1, CycleAdapter.TypeStartEnd)
               End If

               'Commandpart       
               commandPart = configReportPoint.Attributes("commandPart").Value
               'window            
               window = CInt(configReportPoint.Attributes("window").Value)
               'Baseline          
               If configReportPoint.Attributes("baseline").Value.ToUpper.Equals("YES") Then
                   typeBaseline = CycleAdapter.TypeBaseLine.Yes
               ElseIf configReportPoint.Attributes("baseline").Value.ToUpper.Equals("NO") Then
                   typeBaseline = CycleAdapter.TypeBaseLine.No
               Else
                   typeBaseline = CType(-1, CycleAdapter.TypeBaseLine)
               End If
               ' Finds the first free numbered name. If "Baseline_1" and "Baseline_2" already
               ' exist, "Baseline_3" is used. A suffix is added even when the bare name is free.
               Dim eValidFound As Boolean = False
               Dim eCounter As Integer = 1
               While (Not eValidFound)
                   If (Not adapter.ReportPointNameExist(reportPointName & "_" & CType(eCounter, String))) Then
                       eValidFound = True
                       numberedReportPointName = reportPointName & "_" & CType(eCounter, String)
                   Else
                       eCounter += 1
                   End If
               End While
               ' The report point is owned by this command's Id and shown under its GuiName.
               adapter.AddReportPoint(numberedReportPointName, reportPointTime, beforeAfterType, startEndType, Id, GuiName, commandPart, window, typeBaseline, Nothing)
           Next
       End Sub

#End Region

#Region "Adjust configuration limits"
       ''' <summary>
       ''' Adjusts Configuration Limits
       ''' </summary>
       ''' <remarks></remarks>
       Private Sub AdjustConfigurationLimits()
           ' Narrows the configured flow and volume limits to the range reported by the command
           ' interface reader. Limits are only tightened, never widened. For example, a
           ' configured flow range of 1..200 with a reported range of 5..100 becomes 5..100.
           Dim limit As Integer
           Dim limitMax As Integer

           'Check and update FLOWRANGE upper limit to MDL value
           Dim constraintsList As KeyValueList = SolventCorrectionConfiguration.Instance.Constraints
           MethodManager.Instance.CmdIfcReader.GetFlowRange(limit, limitMax)
           If (CType(constraintsList.ItemValue(_CONSTRAINT_MIN_FLOW), Integer) < limit) Then
               constraintsList.ItemValue(_CONSTRAINT_MIN_FLOW) = limit
           End If
           If (CType(constraintsList.ItemValue(_CONSTRAINT_MAX_FLOw), Integer) > limitMax) Then
               constraintsList.ItemValue(_CONSTRAINT_MAX_FLOw) = limitMax
           End If


           MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_COMMAND, limit, limitMax, 2)

           If (CType(constraintsList.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer) < limit) Then
               constraintsList.ItemValue(_CONSTRAINT_MIN_VOLUME) = limit
           End If
           If (CType(constraintsList.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer) > limitMax) Then
               constraintsList.ItemValue(_CONSTRAINT_MAX_VOLUME) = limitMax
           End If
       End Sub

#End Region

   End Class
