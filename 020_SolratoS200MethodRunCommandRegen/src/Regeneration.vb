' Defines the regeneration step of a method. It keeps the step's settings as named field and
' system data objects registered with the base command, checks them against limits from
' configuration and from CmdIfcReader, and turns them into script lines, keyword lines and
' parameter lists. Initialize must run first: it loads the configuration section, narrows both
' constraint lists, sets Id and the detection adapter, creates the data objects and then picks a
' flow path that is valid for the current detection mode. Four Boolean options live in private
' fields: high viscosity, predip, extra wash and stabilization period. Outside creation, their
' property setters add or remove the optional data objects and swap limits. Verification has an
' edit-time form that works on stored values and a run-time form that works on per-cycle values
' from a key/value list. Both append readable text to a shared StringBuilder.
Imports Solrato.MethodRun.Model
Imports Solrato.S200.MethodRun.CommandSample
Imports Solrato.MessageManagement
Imports Solrato.ConfigurationManagement
Imports System.Text
Imports System.Xml
Imports Solrato.MethodRun.Util
Imports System.Collections.Specialized
Imports Solrato.MethodRun.Designer

''' <summary>
''' Every data object is registered and looked up by one of the _DYN_DATA names below. Changing one
''' of those strings changes which object each property, verifier and generator reaches.
''' </summary>
Public Class Regeneration
    Inherits BaseCommand

#Region "Class Definitions"
    ''' <summary>
    ''' The three numbers that GetFieldByEnum accepts. Any other number passed there gives Nothing.
    ''' </summary>
    Public Enum FieldDataType
        RegenerationSolution
        ContactTime
        FlowRate
    End Enum
#End Region

#Region "Class variables"
    ' Fields on the regeneration form
    Private _highViscositySolution As Boolean
    ''' <summary>
    ''' Each flag decides whether its optional data objects exist. The flags are saved to and loaded
    ''' from the method XML as True or False text. CreateDynamicData assigns them directly from
    ''' settings, so no change events fire during creation.
    ''' </summary>
    Private _useStabilizationPeriod As Boolean
    Private _useExtraWash As Boolean
    Private _usePredip As Boolean
    ''' <summary>
    ''' Set in Initialize from the method manager. Its Detection value picks the allowed flow paths
    ''' and the flow cell text in the script, and its DetectionChanged event rechecks the stored
    ''' flow path.
    ''' </summary>
    Private WithEvents _detectionAdapter As DetectionAdapter
#End Region

#Region "Events"
    Public Event SolutionChanged()
    Public Event ContactTimeChanged()
    Public Event FlowRateChanged()
    Public Event UseStablizationPeriodChanged()
    Public Event StabilizationPeriodAfterInjectionChanged()
    Public Event UseExtraWashChanged()
    Public Event ExtraWashAfterInjectionChanged()
    ''' <summary>
    ''' Raised after either optional toggle and after any classifier change of a parameter, because
    ''' those change which fields can vary per cycle.
    ''' </summary>
    Public Event VariableStatusChanged()
    Public Event PredipChanged()
    Public Event HighViscositySolutionChanged()
    Public Event FlowPathChanged()
#End Region

#Region "Constants"
    ' Command attribute constants
    Private Const _COMMAND_NAME As String = "reg"
    ' Dynamic data constants
    Private Const _DYN_DATA_SOLUTION_NAME As String = _COMMAND_NAME & "_solution"
    ''' <summary>
    ''' Names of the data objects, each formed by prefixing the command name. Position, volume and
    ''' overfill entries are created as SystemData. Solution, contact time, flow rate, flow path,
    ''' stabilization period and extra wash solution are FieldData with user labels.
    ''' </summary>
    Private Const _DYN_DATA_POS As String = _COMMAND_NAME & "_pos"
    Private Const _DYN_DATA_SAMPLE_VOL As String = _COMMAND_NAME & "_volume" ' Is named sample volume, can be changed!
    Private Const _DYN_DATA_OVERFILL As String = _COMMAND_NAME & "_overfill"
    ''' <summary>
    ''' The regeneration volume is never edited directly. It is derived as contact time × flow rate
    ''' / 60 and checked against its range, which holds the min and max regeneration volume
    ''' constraints.
    ''' </summary>
    Private Const _DYN_DATA_REGVOL As String = _COMMAND_NAME & "_regVolume"
    Private Const _DYN_DATA_SAMPLEVOL As String = _COMMAND_NAME & "_sampleVolume"
    Private Const _DYN_DATA_CONTACT_TIME As String = _COMMAND_NAME & "_cont_time"
    Private Const _DYN_DATA_FLOW_RATE As String = _COMMAND_NAME & "_flowRate"
    Private Const _DYN_DATA_FLOW_PATH As String = _COMMAND_NAME & "flow_path" ' No underscore!
    Private Const _DYN_DATA_PREDIP_SOLUTION As String = _COMMAND_NAME & "_predip_solution"
    Private Const _DYN_DATA_PREDIP_POSITION As String = _COMMAND_NAME & "_predip_pos"
    Private Const _DYN_DATA_PREDIP_VOLUME As String = _COMMAND_NAME & "_predip_vol"
    Private Const _DYN_DATA_STABILIZATION_PERIOD As String = _COMMAND_NAME & "_stab"
    Private Const _DYN_DATA_EXTRA_WASH_W_SOLUTION As String = _COMMAND_NAME & "_wash_sol"
    ''' <summary>
    ''' The four extra wash objects are created together and removed together by
    ''' UpdateExtraWashField. The position and overfill carry the extra wash solution's Id.
    ''' </summary>
    Private Const _DYN_DATA_EXTRA_WASH_POS As String = _COMMAND_NAME & "_wash_pos"
    Private Const _DYN_DATA_EXTRA_WASH_VOLUME As String = _COMMAND_NAME & "_extra_wash_vol"
    Private Const _DYN_DATA_EXTRA_WASH_OVERFILL As String = _COMMAND_NAME & "_extra_Wash_Ove"
    ' Constraint constants
    Private Const _CONSTRAINT_MIN_CONTACT_TIME As String = "minContactTime"
    ''' <summary>
    ''' Keys into whichever constraint list the high-viscosity flag selects.
    ''' AdjustConfigurationLimits may already have narrowed these values before anything reads them.
    ''' </summary>
    Private Const _CONSTRAINT_MAX_CONTACT_TIME As String = "maxContactTime"
    Private Const _CONSTRAINT_MIN_STABILIZATION_PERIOD As String = "minStabilizationPeriod"
    Private Const _CONSTRAINT_MAX_STABILIZATION_PERIOD As String = "maxStabilizationPeriod"
    Private Const _CONSTRAINT_MIN_REGVOLUME As String = "minRegenerationVolume"
    Private Const _CONSTRAINT_MAX_REGVOLUME As String = "maxRegenerationVolume"
    Private Const _CONSTRAINT_MIN_FLOW_RATE As String = "minFlowRate"
    Private Const _CONSTRAINT_MAX_FLOW_RATE As String = "maxFlowRate"

    ' Settings constants
    Private Const _SETTINGS_SOLUTION As String = "defaultSolution"
    ''' <summary>
    ''' Keys into RegenerationConfiguration settings that give the values used when data objects are
    ''' created. The Use... and HighViscosity entries count as on only when they equal Yes, ignoring
    ''' case.
    ''' </summary>
    Private Const _SETTINGS_CONTACT_TIME As String = "defaultContactTime"
    Private Const _SETTINGS_HIGH_VISCOSITY_SOLUTION As String = "defaultHighViscosity"
    Private Const _SETTINGS_USE_STABILIZATION_PERIOD As String = "defaultUseStabilizationPeriod"
    Private Const _SETTINGS_STABILIZATION_PERIOD As String = "defaultStabilizationPeriod"
    Private Const _SETTINGS_USE_EXTRA_WASH As String = "defaultUseExtraWash"
    Private Const _SETTINGS_EXTRA_WASH_SOLUTION As String = "defaultExtraWashSolution"
    Private Const _SETTINGS_USE_PREDIP As String = "defaultUsePredip"
    Private Const _SETTINGS_FLOW_RATE As String = "defaultFlowRate"
    ' UI Text constants
    Private Const _TEXT_SOLUTION As String = "Regeneration solution"
    ''' <summary>
    ''' Labels stored as UiText on the field data. GetCommandDetails prints each label before its
    ''' value.
    ''' </summary>
    Private Const _TEXT_CONTACT_TIME As String = "Contact time (s)"
    Private Const _TEXT_EXTRA_WASH_SOLUTION As String = "Extra wash solution"
    Private Const _TEXT_STABILIZATION_PERIOD As String = "Stabilization period (s)"
    Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
    Private Const _TEXT_FLOW_PATH As String = "Flow path"
    Private Const _TEXT_PREDIP As String = "Predip"
    ' File name constants
    Private Const REGENERATION_CONFIGURATION_SECTION_NAME As String = "commandRegeneration/regenerationConfiguration"
    ''' <summary>
    ''' Compared without regard to case wherever it is read from settings or value lists.
    ''' </summary>
    Private Const _USED_YES As String = "Yes"
    ''' <summary>
    ''' Printed by GetCommandDetails when an option is off.
    ''' </summary>
    Private Const _USED_NO As String = "No"

    ' Attribute constants
    Private Const _COMMAND_HIGH_VISCOSITY_ATTRIBUTE_NAME As String = "highViscosity"
    ''' <summary>
    ''' Element names under the command node in the method XML. They are written as child elements,
    ''' not XML attributes. Changing any of these strings changes which element
    ''' LoadCommandSpecificData looks for.
    ''' </summary>
    Private Const _COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME As String = "useStablizationPeriod"
    Private Const _COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME As String = "useExtraWash"
    Private Const _COMMAND_USE_PREDIP_ATTRIBUTE_NAME As String = "usePredip"

    ' Verification constants
    Private Const _VERIFY_MESSAGE_SOLUTION As String = "InvalidSolution"
    ''' <summary>
    ''' Keys in the verifyMessages section of MessageManager. Each text is given the command's
    ''' GuiName first and usually the rejected value second.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_CONTACT_TIME As String = "InvalidContactTime"
    Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
    Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
    Private Const _VERIFY_MESSAGE_EXTRAWASH_SOLUTION = "InvalidExtraWashSolution"
    Private Const _VERIFY_MESSAGE_STABILZATION_PERIOD As String = "InvalidStabilizationPeriod"
    Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
    Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"
    Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
    ''' <summary>
    ''' Used only by the fixed flow rate branch of the public VerifyVolume, together with the
    ''' contact time text and an appended range.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW As String = "InvalidVolumeWithFixedFlowRate"
    Private Const _VERIFY_MESSAGE_CONTACT_TIME_RANGE As String = "ContactTimeRange"

    ' Text constants
    Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"
    ''' <summary>
    ''' GetCommandSummary places this separator between the solution part and the contact time part.
    ''' </summary>
    Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "

    ' MDL convertion constants
    Private Const _MDL_V_REGEN As String = "v_Regen"
    ''' <summary>
    ''' Command names passed to CmdIfcReader to read volume ranges and overfill parts. v_Regen is
    ''' used when HighViscositySolution is set, Regen otherwise, and Washpos for the extra wash.
    ''' </summary>
    Private Const _MDL_REGEN As String = "Regen"
    Private Const _MDL_WASHPOS As String = "Washpos"
#End Region

#Region "Class properties"
    Public Property Solution() As String
        Get
            ' Reads and writes through the StringValue held by the solution field. The value
            ' object is changed in place, so setting the solution raises no event. The solution
            ' field must exist, which is true from Initialize on.
            Dim stringValue As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue)
            Return stringValue.Value
        End Get
        Set(ByVal Value As String)
            Dim stringValue As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue)
            stringValue.Value = Value
        End Set
    End Property

    Public Property ContactTime() As Integer
        Get
            ' The setter stores the number in the field's IntegerRangeValue, whose limits are the
            ' contact time constraints last written by UpdateConstraintValues, and then raises
            ' ContactTimeChanged.
            Dim value As IntegerRangeValue = CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue)
            Return value.Value
        End Get
        Set(ByVal value As Integer)
            Dim rangeValue As IntegerRangeValue = CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue)
            rangeValue.Value = value
            RaiseEvent ContactTimeChanged()
        End Set
    End Property

    Public Property FlowRate() As Integer
        Get
            ' GenerateMDLCode and GetKeyWords write this stored number directly whenever the flow
            ' rate field is not variable. Verify checks it even when the flow rate does vary.
            Dim value As IntegerRangeValue = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue)
            Return value.Value
        End Get
        Set(ByVal value As Integer)
            Dim rangeValue As IntegerRangeValue = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue)
            rangeValue.Value = value
            RaiseEvent FlowRateChanged()
        End Set
    End Property

    Public Property FlowPath() As String
        Get
            ' Holds the selected flow path text. After SetFlowPath has run it is one of the
            ' entries from GetCurrentFlowPathValues. GetFlowPathMDLCode translates it into flow
            ' cell numbers for the script.
            Dim value As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue)
            Return value.Value
        End Get
        Set(ByVal value As String)
            Dim flowPathStringValue As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue)
            flowPathStringValue.Value = value
            RaiseEvent FlowPathChanged()
        End Set
    End Property

    Public Property Predip() As Boolean
        Get
            ' The setter adds or removes the predip solution, position and volume objects before
            ' raising PredipChanged, so handlers already see the new set of objects.
            Return _usePredip
        End Get
        Set(ByVal Value As Boolean)
            _usePredip = Value
            UpdatePredipFields(Value)
            RaiseEvent PredipChanged()
        End Set
    End Property

    Public Property [HighViscositySolution]() As Boolean
        Get
            ' The setter re-reads the matching constraint list and rewrites the bounds on contact
            ' time, regeneration volume and, when enabled, stabilization period. No object is
            ' recreated. The flag also switches the script between Regen and v_Regen and changes
            ' which overfill figures are read.
            Return _highViscositySolution
        End Get
        Set(ByVal Value As Boolean)
            _highViscositySolution = Value
            UpdateConstraintValues(Value)
            RaiseEvent HighViscositySolutionChanged()
        End Set
    End Property


    Public Property UseStabilizationPeriod() As Boolean
        Get
            ' Turning the option off removes the period field and loses its value. Turning it back
            ' on creates a fresh field from the default setting, not from the earlier value. The
            ' field's limits follow the high-viscosity flag at that moment.
            Return _useStabilizationPeriod
        End Get
        Set(ByVal Value As Boolean)
            _useStabilizationPeriod = Value
            UpdateStabilizationPeriodField(Value)
            RaiseEvent UseStablizationPeriodChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property StabilizationPeriod() As Integer
        Get
            If _useStabilizationPeriod Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
            End If
        End Get
        Set(ByVal value As Integer)
            ' The setter needs the period field to exist, so UseStabilizationPeriod must be True
            ' first. In SetDefaultValues this means the includeStabilizationTime entry must come
            ' before stabilizationTime.
            Dim rangeValue As IntegerRangeValue = CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue)
            rangeValue.Value = value
            RaiseEvent StabilizationPeriodAfterInjectionChanged()
        End Set
    End Property

    Public Property UseExtraWash() As Boolean
        Get
            ' Off removes all four extra wash objects. On creates them only when the wash solution
            ' object is missing, so an existing extra wash setup keeps its values.
            Return _useExtraWash
        End Get
        Set(ByVal Value As Boolean)
            _useExtraWash = Value
            UpdateExtraWashField(Value)
            RaiseEvent UseExtraWashChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property ExtraWash() As String
        Get
            ' Returns Nothing while extra wash is off, because the field is absent then. Verify
            ' and GetCommandDetails read it only while UseExtraWash is on.
            If UseExtraWash Then
                Dim extraWashSolutionValue As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue)
                Return extraWashSolutionValue.Value
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            Dim extraWashSolutionValue As StringValue = CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue)
            extraWashSolutionValue.Value = value
        End Set
    End Property

    Friend ReadOnly Property IsRegenerationSolutionVariable() As Boolean
        Get
            ' Each Is...Variable property returns False instead of failing when its object is
            ' absent. This matters for the stabilization and extra wash fields, which are removed
            ' while their option is off.
            Dim data As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsContactTimeVariable() As Boolean
        Get
            Dim data As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsStabilizationPeriodVariable() As Boolean
        Get
            ' False whenever the stabilization period is off, because its field is removed then.
            Dim data As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsExtraWashVariable() As Boolean
        Get
            Dim data As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' The public counterpart of the Friend Is...Variable properties. It follows the same rule:
    ''' False when the flow rate object is absent.
    ''' </summary>
    Public ReadOnly Property IsFlowRateVariable() As Boolean
        Get
            Dim data As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property
#End Region


#Region "Constructors"
    ''' <summary>
    ''' Creates an empty command. No data objects exist until Initialize(id) runs, so every property
    ''' that reads a field fails before that.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "public methods"

#Region "Verification methods"
    ''' <summary>
    ''' Checks a candidate text rather than the stored one, using the solution value's own rules. On
    ''' failure it appends the InvalidSolution text, a space and the verifier's details, then
    ''' returns False. Nothing is appended on success.
    ''' </summary>
    Public Function VerifySolutionName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id

        If Not (CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(value, details)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_SOLUTION, _
                                                    messageArgs)
            message.Append(s + " ")
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Takes the value as text, so input that has not yet been converted to Integer can be checked.
    ''' The range is whatever UpdateConstraintValues last set for the viscosity in use.
    ''' </summary>
    Public Function VerifyContactTime(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id

        If Not (CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(value, details)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_CONTACT_TIME, _
                                                    messageArgs)
            message.Append(s + " ")
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Performs the same check as VerifyStabilizationPeriod. The only difference is that the
    ''' message and details are joined by a space, not a line break. Both need the period field to
    ''' exist.
    ''' </summary>
    Public Function VerifyStabilizationTime(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id

        If Not (CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, details)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_STABILZATION_PERIOD, _
                                                    messageArgs)
            message.Append(s + " ")
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Used by Verify. The line break puts the verifier's details on a line of their own.
    ''' </summary>
    Public Function VerifyStabilizationPeriod(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id

        If Not CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, details) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_STABILZATION_PERIOD, _
                                                    messageArgs)
            message.Append(s)
            message.Append(Environment.NewLine)
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Verify calls this even when the flow rate varies by cycle, so the stored flow rate must also
    ''' lie in range.
    ''' </summary>
    Public Function VerifyFlowRate(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id

        If Not (CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.Verify(value, details)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_FLOW_RATE, _
                                                    messageArgs)
            message.Append(s + " ")
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Accepts only a value listed by GetCurrentFlowPathValues for the present detection mode. If
    ''' the Detection value is not Single, Dual or Multi, the list is empty and every value fails.
    ''' The details builder stays empty, so a failure adds only the message text and a line break.
    ''' </summary>
    Public Function VerifyFlowPath(ByVal value As String, ByRef message As StringBuilder) As Boolean
        Dim details As New StringBuilder
        details.Length = 0

        Dim currentFlowPathValues As ArrayList = GetCurrentFlowPathValues()
        If Not (currentFlowPathValues.Contains(value)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_FLOW_PATH, _
                                                    messageArgs)
            message.Append(s)
            message.Append(Environment.NewLine)
            message.Append(details.ToString)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Needs the extra wash solution field, so callers check UseExtraWash first, as Verify does.
    ''' </summary>
    Public Function VerifyExtraWashSolution(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder()
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id

        If Not (CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(value, details)) Then
            Dim messageArgs() As String = {GuiName, value}
            Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                    _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, _
                                                    messageArgs)
            message.Append(s + " ")
            message.Append(details.ToString)

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' First rewrites the command's constraint bounds for the given viscosity. Calling it with a
    ''' flag that differs from HighViscositySolution therefore leaves those bounds changed. Without
    ''' a fixed flow rate, the volume is contact time × flow rate / 60, converted by CType, which
    ''' rounds halves to the even integer. For example, 45 s at 10 µl/min gives 7.5, stored as 8,
    ''' and 30 s at 25 µl/min gives 12.5, stored as 12.
    ''' </summary>
    Public Function VerifyVolume(ByVal contactTimeValue As Integer, ByVal flowRateValue As Integer, ByVal highViscosity As Boolean, ByVal message As StringBuilder, Optional ByVal fixedFlowRate As Boolean = False) As Boolean
        Dim details As New StringBuilder()

        UpdateConstraintValues(highViscosity)
        If Not fixedFlowRate Then
            Dim regnerationVolume As Integer = CType((contactTimeValue * flowRateValue / 60), Integer)
            Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData).Id

            If Not (CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData).Value.Verify(regnerationVolume, details)) Then
                Dim messageArgs() As String = {GuiName, regnerationVolume}
                Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                        _VERIFY_MESSAGE_VOLUME, _
                                                        messageArgs)
                message.Append(s + " ")
                message.Append(details.ToString)

                Return False
            End If
            Return True
        Else
            ' Check for fixed flow rate
            ' Calculate minimumContactTime and maximum contact time from flow rate and min_max regVolumes

            Dim regenerationValue As IntegerRangeValue
            ' Turns the volume limits into contact time limits at the stored FlowRate. Example: a
            ' volume range of 10 to 100 at FlowRate 20 gives 10*60/20 = 30 s and 100*60/20 = 300
            ' s, so 25 s fails and 300 s passes.
            regenerationValue = CType(GetDataClassifierObject(_DYN_DATA_REGVOL).Value, IntegerRangeValue)
            Dim minimumContactTime As Integer = CType((regenerationValue.Min * 60 / FlowRate), Integer)
            Dim maximumContactTime As Integer = CType((regenerationValue.Max * 60 / FlowRate), Integer)

            If contactTimeValue < minimumContactTime OrElse contactTimeValue > maximumContactTime Then
                ' Create an error message, showing the range
                ' Invalid volume with fixed flow rate. Min - Max
                Dim messageArgs() As String = {GuiName}
                Dim s As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                        _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW, _
                                                        messageArgs)
                message.Append(s)
                message.Append(Environment.NewLine)
                Dim messageArgs2() As String = {GuiName, contactTimeValue.ToString}
                Dim s2 As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                        _VERIFY_MESSAGE_CONTACT_TIME, _
                                                        messageArgs2)
                ' The range is appended as plain text after the contact time message, for example
                ' "It must be in the range 30-300".
                s2 = s2 & " It must be in the range " & minimumContactTime & "-" & maximumContactTime
                message.Append(s2)
                Return False
            Else
                Return True
            End If
        End If
    End Function

#End Region

#Region "Public inherited methods"
    ''' <summary>
    ''' Builds the script block for one regeneration, in this order: a Flow line, the INJECTID line,
    ''' a Flowpath line, the injection line, the report point code for the INJECT part, then the
    ''' optional WashPos and Wait lines. Each line starts with a line break, so the block itself
    ''' begins with one. Values that vary by cycle are written as their ParameterIdentifier. Fixed
    ''' contact time and flow rate are written as numbers through CStr.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String
        Dim mdl As String = ""
        Dim pos As String
        Dim washPos As String
        Dim reportPointCode As String
        Dim regenerationVolume As String
        Dim sampleVolume As String
        Dim flowRateCode As String
        Dim contactTimeCode As String
        Dim stabilizationPeriodCode As String
        Dim extraWashVolume As String
        Dim predipPosition As String

        ' Injectid
        Dim injectIdCode As String = "INJECTID """ + GetIdentifierForMethod() + """"

        ' Volume
        regenerationVolume = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData).ParameterIdentifier
        ' Positions and volumes are written only as identifiers, never as numbers, whether or not
        ' anything varies.
        sampleVolume = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_VOL), SystemData).ParameterIdentifier
        pos = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier
        If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
            flowRateCode = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).ParameterIdentifier
        Else
            flowRateCode = CStr(FlowRate)
        End If

        ' Without predip, the main position is passed again in the predip slot. The injection line
        ' therefore always has five arguments: predip position, position, sample volume,
        ' regeneration volume and flow rate.
        If Predip Then
            predipPosition = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
        Else
            predipPosition = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier
        End If
        ' Create flow rates
        mdl &= Environment.NewLine & "Flow " & flowRateCode
        ' Add injectid
        mdl &= Environment.NewLine & injectIdCode
        ' Create flowpath
        mdl &= Environment.NewLine + "Flowpath " + GetFlowPathMDLCode()
        ' With a fixed flow of 10, for example, the line is "* Regen" followed by the four
        ' identifiers and 10. The v_Regen form differs only in the command word.
        If Not HighViscositySolution Then
            mdl &= Environment.NewLine + "* Regen " + predipPosition + " " + pos + " " + sampleVolume + " " + regenerationVolume + " " + flowRateCode
        Else
            mdl &= Environment.NewLine + "* v_Regen " + predipPosition + " " + pos + " " + sampleVolume + " " + regenerationVolume + " " + flowRateCode
        End If
        ' Contact time
        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            contactTimeCode = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
        Else
            contactTimeCode = CStr(ContactTime)
        End If
        ' The contact time, as a number or an identifier, goes to the report point generator
        ' together with this command's Id and the value of the INJECT part from RefereableParts.
        reportPointCode = CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts().ItemValue("INJECT")), Nothing, contactTimeCode)
        mdl &= Environment.NewLine + reportPointCode
        ' Wash pos
        If UseExtraWash Then
            ' Only the wash position and volume identifiers are written. The extra wash overfill
            ' value from GetCalculatedSystemDataValues is not part of this line.
            washPos = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).ParameterIdentifier
            extraWashVolume = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData).ParameterIdentifier
            mdl &= Environment.NewLine + "WashPos " + washPos + " " + extraWashVolume
        End If

        If UseStabilizationPeriod Then
            ' Written as "Wait -b" followed by the number or identifier, after any WashPos line.
            If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable Then
                stabilizationPeriodCode = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).ParameterIdentifier
            Else
                stabilizationPeriodCode = CStr(StabilizationPeriod)
            End If
            mdl &= Environment.NewLine
            mdl &= "Wait -b " + stabilizationPeriodCode
        End If
        Return mdl
    End Function

    ''' <summary>
    ''' Produces three KEYWORD lines named from Name_NameIdentifier: solution, contact time and flow
    ''' rate, in that order. Fixed values are quoted. With identifier R_1 and contact time 30, the
    ''' second line is KEYWORD "R_1_ContactTime" "30". Numbers use the invariant culture, so
    ''' regional settings cannot change the text. The flow rate line is appended without a trailing
    ''' line break.
    ''' </summary>
    Public Overrides Function GetKeyWords() As String
        Dim keywords As New StringBuilder

        keywords.Append("KEYWORD """ & GetIdentifierForMethod)
        Dim fieldData As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If fieldData.IsVariable Then
            ' A varying value is written unquoted as its parameter identifier. Trim removes
            ' surrounding whitespace from the joined text.
            keywords.AppendLine(("_Solution"" " & fieldData.ParameterIdentifier).Trim)
        Else
            keywords.AppendLine("_Solution"" """ & Solution & """")
        End If

        keywords.Append("KEYWORD """ & GetIdentifierForMethod)
        fieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If fieldData.IsVariable Then
            keywords.AppendLine(("_ContactTime"" " & fieldData.ParameterIdentifier).Trim)
        Else
            keywords.AppendLine("_ContactTime"" """ & ContactTime.ToString(System.Globalization.CultureInfo.InvariantCulture) & """")
        End If

        keywords.Append("KEYWORD """ & GetIdentifierForMethod)
        fieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If fieldData.IsVariable Then
            keywords.Append(("_FlowRate"" " & fieldData.ParameterIdentifier).Trim)
        Else
            keywords.Append("_FlowRate"" """ & FlowRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & """")
        End If
        Return keywords.ToString
    End Function

    ''' <summary>
    ''' Lists, each preceded by a space, the parameter identifiers of every object now marked
    ''' variable, in a fixed order: solution, regeneration volume, sample volume, position, flow
    ''' rate and contact time, then the predip position, extra wash position and volume, and
    ''' stabilization period while those options are on. CreateSystemData marks all system data
    ''' variable, so volume and position identifiers are normally present.
    ''' </summary>
    Public Overrides Function GetParamCode() As String
        Dim code As String = ""

        Dim fieldData As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.ParameterIdentifier
        End If

        Dim systemData As SystemData = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.ParameterIdentifier
        End If

        systemData = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_VOL), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.ParameterIdentifier
        End If

        systemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.ParameterIdentifier
        End If

        fieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.ParameterIdentifier
        End If

        fieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.ParameterIdentifier
        End If

        ' The option checks come before the lookups because the optional objects are absent while
        ' their option is off, and a lookup of an absent object cannot be read.
        If Predip Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.ParameterIdentifier
            End If
        End If

        If UseExtraWash Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.ParameterIdentifier
            End If
        End If

        If UseExtraWash Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.ParameterIdentifier
            End If
        End If

        If UseStabilizationPeriod Then
            fieldData = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If fieldData.IsVariable Then
                code &= " " & fieldData.ParameterIdentifier
            End If
        End If
        Return code
    End Function


    ''' <summary>
    ''' Mirrors GetParamCode object for object and in the same order, but writes each
    ''' VariableIdentifier instead of the ParameterIdentifier.
    ''' </summary>
    Public Overrides Function GetTemplateCode() As String
        Dim code As String = ""

        Dim fieldData As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.VariableIdentifier
        End If

        Dim systemData As SystemData = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.VariableIdentifier
        End If

        systemData = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_VOL), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.VariableIdentifier
        End If

        systemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If systemData.IsVariable Then
            code &= " " & systemData.VariableIdentifier
        End If

        fieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.VariableIdentifier
        End If

        fieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If fieldData.IsVariable Then
            code &= " " & fieldData.VariableIdentifier
        End If

        If Predip Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.VariableIdentifier
            End If
        End If

        If UseExtraWash Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.VariableIdentifier
            End If
        End If

        If UseExtraWash Then
            systemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData)
            If systemData.IsVariable Then
                code &= " " & systemData.VariableIdentifier
            End If
        End If

        If UseStabilizationPeriod Then
            fieldData = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If fieldData.IsVariable Then
                code &= " " & fieldData.VariableIdentifier
            End If
        End If

        Return code
    End Function


    Public Overrides Sub HideCommand()
        ' Command specific: Not needed for this command
    End Sub


    ''' <summary>
    ''' The order matters. The configuration section is loaded and its limits narrowed first. Id and
    ''' the detection adapter are set next, because CreateDynamicData builds every descriptor with
    ''' Id and SetFlowPath asks the adapter for allowed paths. A failure to load the section is only
    ''' printed to the console, and initialization continues with whatever RegenerationConfiguration
    ''' then holds.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        Try
            ConfigurationManager.Instance.GetSection(REGENERATION_CONFIGURATION_SECTION_NAME)
        Catch exc As Exception
            System.Console.WriteLine(exc.Message)
        End Try

        ' Adjust default values with values from method reader. And store modified values in the regneration configuration.
        AdjustConfigurationLimits()


        MyBase.Id = id
        Name = RegenerationConfiguration.Instance.regenerationName
        CommandRuleType = RegenerationConfiguration.Instance.ruleType
        _detectionAdapter = MethodManager.Instance.GetDetectionAdapter()
        ' Creates all data objects from the narrowed limits and the configured defaults. The
        ' optional objects are created according to the Use... settings.
        CreateInternalDataPlaceholders()

        ' Replaces the new flow path value with the detection mode's default unless the value is
        ' already allowed.
        SetFlowPath()
    End Sub


    ''' <summary>
    ''' The four option elements are read first because their setters create or remove the optional
    ''' objects that LoadDataClassifierObjects then fills from the same node.
    ''' </summary>
    Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As XmlNode, ByVal methodRunVersion As String)
        LoadCommandSpecificData(node)
        LoadDataClassifierObjects(node, methodRunVersion)
    End Sub


    Public Overrides Sub PrintTemplate()
        ' Command specific: Not needed for this command
    End Sub


    ''' <summary>
    ''' Marks the command as one that others can refer to. The referable parts come from
    ''' GetRefereableParts.
    ''' </summary>
    Public Overrides ReadOnly Property Refereable() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Writes the option elements before the data objects, which is the order LoadCommand reads
    ''' them in.
    ''' </summary>
    Public Overrides Sub SaveCommand(ByVal method As XmlDocument, ByVal node As XmlNode)
        SaveCommandSpecificData(method, node)
        SaveDataClassifierObjects(method, node)
    End Sub


    ''' <summary>
    ''' Creates a new RegenerationControl for this command and parent control on every call and
    ''' shows it.
    ''' </summary>
    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        Dim form As New RegenerationControl(Me, parentControl)
        form.Show()
    End Sub


    ''' <summary>
    ''' Edit-time check of the stored values. VB's And does not short-circuit, so every check runs
    ''' and appends its message even after an earlier failure, and the user sees all problems at
    ''' once. Solution and contact time are skipped when they vary by cycle. The volume check is
    ''' skipped when contact time varies, because GetCalculatedSystemDataValues then takes the
    ''' cycle's value instead of the stored one.
    ''' </summary>
    Public Overrides Function Verify(ByRef message As System.Text.StringBuilder) As Boolean
        Dim ok As Boolean = True

        If Not IsRegenerationSolutionVariable Then
            ok = ok And VerifySolutionName(Solution, message)
        End If
        If Not IsContactTimeVariable Then
            ok = ok And VerifyContactTime(ContactTime.ToString, message)
        End If
        ok = ok And VerifyFlowRate(FlowRate.ToString, message)
        ' The allowed paths depend on the detection mode at the time of the check, so a path that
        ' was valid when saved can fail later.
        ok = ok And VerifyFlowPath(Me.FlowPath, message)
        If _useExtraWash Then
            ok = ok And VerifyExtraWashSolution(ExtraWash, message)
        End If
        If _useStabilizationPeriod Then
            ok = ok And VerifyStabilizationPeriod(StabilizationPeriod.ToString, message)
        End If

        If Not IsContactTimeVariable Then
            ' Passes HighViscositySolution, so the bounds that VerifyVolume rewrites match the
            ' command's own flag.
            ok = ok And VerifyVolume(ContactTime, FlowRate, HighViscositySolution, message)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Run-time and classifier check. In run mode every relevant field is verified unconditionally.
    ''' Outside run mode, with no user-defined list every field is verified. With a list, fields
    ''' whose Ids appear in it are skipped and only the rest are checked.
    ''' </summary>
    Public Overrides Function Verify(ByVal fieldList As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList, ByVal userDefinedVariables As System.Collections.Specialized.StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        Dim ok As Boolean = True

        If verifyMode = verificationMode.runMode Then
            If (Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message)) Then
                ok = False
            End If
        Else
            ' Variable check is not necessary if the fields were edited in the CommandRegeneration user control
            ' and userDefinedVariables is empty. Then only the values specified in the Keyvaluelist shall
            ' be verified against the SolratoStringType
            If userDefinedVariables Is Nothing AndAlso Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                ok = False
            End If
            If userDefinedVariables IsNot Nothing AndAlso Not VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then
                ok = False
            End If
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Turns each internal referable part into a key made of Id, a colon and the part value,
    ''' labelled GuiName followed by the value. RefereableParts holds only INJECT with an empty
    ''' value, so the single entry is keyed Id &amp; ":" and labelled GuiName.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As Solrato.MethodRun.Util.KeyValueList
        Dim refParts As New KeyValueList

        Dim reportPoints As KeyValueList = RefereableParts()

        For i As Integer = 0 To reportPoints.Count - 1
            refParts.Add(Id & ":" & CStr(reportPoints.Item(i).Value), GuiName & CStr(reportPoints.Item(i).Value))
        Next

        Return refParts
    End Function

    ''' <summary>
    ''' Maps the FieldDataType numbers to the three fields that always exist. Any other number
    ''' leaves the result Nothing.
    ''' </summary>
    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As Solrato.MethodRun.Model.DataClassifierBase
        Dim field As DataClassifierBase = Nothing
        Select Case enumType
            Case FieldDataType.RegenerationSolution
                field = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
            Case FieldDataType.ContactTime
                field = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            Case FieldDataType.FlowRate
                field = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
        End Select
        Return field
    End Function

    ''' <summary>
    ''' Collects every data object the command holds, system data included, and files the list under
    ''' the command's Id.
    ''' </summary>
    Public Overrides Function GetAllFields() As Solrato.MethodRun.Model.FieldDataContainer
        Dim fieldDataList As New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            fieldDataList.Add(entry.Value)
        Next

        Dim fields As New FieldDataContainer
        fields.Add(Id, fieldDataList)
        Return fields
    End Function

    ''' <summary>
    ''' Only FieldData marked CanVary is returned. The flow path, which is MayNotVary, and all
    ''' SystemData are left out.
    ''' </summary>
    Public Overrides Function GetFields() As Solrato.MethodRun.Model.FieldDataContainer
        Dim fieldDataList As New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            If TypeOf entry.Value Is FieldData Then
                If CType(entry.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.CanVary Then
                    ' Don't add datafields with Initial.
                    fieldDataList.Add(entry.Value)
                End If
            End If
        Next

        Dim fields As New FieldDataContainer
        fields.Add(Id, fieldDataList)
        Return fields
    End Function

    ''' <summary>
    ''' Returns every object currently marked variable. System data is created variable, so
    ''' positions, volumes and overfills appear here along with any fields that vary per cycle.
    ''' </summary>
    Public Overrides Function GetVariables() As Solrato.MethodRun.Model.FieldDataContainer
        Dim variables As New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            If CType(entry.Value, DataClassifierBase).IsVariable Then
                variables.Add(entry.Value)
            End If
        Next

        Dim fields As New FieldDataContainer
        fields.Add(Id, variables)
        Return fields

    End Function

    ''' <summary>
    ''' Computes one cycle's values for the system data this command derives: regeneration volume,
    ''' sample volume and overfill, plus the extra wash and predip amounts when those options are
    ''' on. Flow rate and contact time come from commandValues, looked up by field Id, when they
    ''' vary, and from the stored values otherwise. Each result is added under the Id of the object
    ''' it belongs to.
    ''' </summary>
    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList
        Dim values As New KeyValueList

        Dim flowRateValue As Integer
        Dim contactTimeValue As Integer
        If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
            Dim parameterId As String = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
            ' CType converts the cycle's entry to Integer, so an entry that is not numeric text
            ' throws here.
            flowRateValue = CType(commandValues.ItemValue(parameterId), Integer)
        Else
            flowRateValue = FlowRate
        End If

        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            Dim parameterId As String = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            contactTimeValue = CType(commandValues.ItemValue(parameterId), Integer)
        Else
            contactTimeValue = ContactTime
        End If

        ' Example: 20 µl/min and 45 s give 20*45/60 = 15. CType rounds a half to the even integer,
        ' so 25 µl/min and 30 s give 12.5, stored as 12.
        Dim regenerationVolume As Integer = CType((flowRateValue * contactTimeValue / 60), Integer)
        Dim regenerationVolumeKey As String = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData).Id

        values.Add(regenerationVolumeKey, regenerationVolume)

        ' Calculate sample volume
        Dim sampleSpecificInformation As SampleSpecificInformation
        Dim sampleVolume As Integer
        Dim sampleKey As String
        Dim firstOverfillPart As Integer = 0

        ' The user can change the sample volume by selecting a lower contact time. But Not less than
        ' the same values specified in the MDL script. At the moment MDL has 20 and 40 as sample volumes.
        Dim mdlMinimum As Integer
        Dim mdlMaximum As Integer

        Dim sampleClass As String = CommandSample.Sample.ClassName
        ' Asks the cycle for the nearest sample command before this one and for its
        ' sample-specific information. When there is none, the sample volume falls back to the
        ' minimum that CmdIfcReader reports.
        sampleSpecificInformation = CType(CycleReference.GetCommandSpecificValues(Cycle.searchOrder.searchNearestBefore, _
                                                                       sampleClass, _
                                                                       Id, _
                                                                       commandValues, _
                                                                       methodValues), CommandSample.SampleSpecificInformation)

        If HighViscositySolution Then
            MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_V_REGEN, mdlMinimum, mdlMaximum, 3)
        Else
            MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_REGEN, mdlMinimum, mdlMaximum, 3)
        End If

        ' Example: with a reported minimum of 20, a sample volume of 15 becomes 20, while 50 stays
        ' 50.
        If sampleSpecificInformation Is Nothing Then
            sampleVolume = mdlMinimum
        Else
            ' The sample volume should be the same as the contact time value
            sampleVolume = Math.Max(sampleSpecificInformation.SampleVolume, mdlMinimum)
        End If
        sampleKey = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_VOL), SystemData).Id

        values.Add(sampleKey, sampleVolume)

        If UseExtraWash Then
            Dim extraWashVolumeKey As String
            Dim extraWashOverfillKey As String

            extraWashVolumeKey = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData).Id
            ' The extra wash volume is the larger of the regeneration and sample volumes. For
            ' example, 15 and 20 give 20. The wash overfill is part 1 of the Washpos overfill.
            values.Add(extraWashVolumeKey, Math.Max(regenerationVolume, sampleVolume))
            extraWashOverfillKey = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL), SystemData).Id
            values.Add(extraWashOverfillKey, MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_WASHPOS, 1))
        End If

        ' The first overfill part is added to the main overfill only without predip. With
        ' predip it becomes the predip volume instead. For example, with a first part of 5 and
        ' a second part of 10: without predip the overfill is 15; with predip the overfill is
        ' 10 and the predip volume is 5.
        If Not Predip Then
            If HighViscositySolution Then
                firstOverfillPart = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_V_REGEN, 1)
            Else
                firstOverfillPart = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_REGEN, 1)
            End If
        End If


        ' Part 2 of the overfill is always included. Part 1 is added only without predip, as the
        ' comment above explains.
        Dim overfillkey As String = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id
        Dim overfill As Integer
        If HighViscositySolution Then
            overfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_V_REGEN, 2) + firstOverfillPart
        Else
            overfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_REGEN, 2) + firstOverfillPart
        End If
        values.Add(overfillkey, overfill)

        If Predip Then
            ' When predipping is enabled, the same injection (same solution and amount as
            ' the actual injection) is injected before again. To avoid veto violation during run,
            ' calculate the corresponding parameter values here.

            ' Add info to the method_value list to be used during the run and to avoid duplicate calculations

            Dim regenInfoKey As String
            Dim solutioninfo As String
            Dim predipVolumeKey As String

            ' The predip label is the regeneration solution with " (predip)" appended, taken from
            ' the cycle's value when the solution varies. A solution named X gives "X (predip)".
            If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
                regenInfoKey = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
                solutioninfo = CStr(commandValues.ItemValue(regenInfoKey)) & " (predip)"
            Else
                solutioninfo = Solution & " (predip)"
            End If
            regenInfoKey = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION), SystemData).Id
            values.Add(regenInfoKey, solutioninfo)

            predipVolumeKey = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME), SystemData).Id
            ' The predip volume is overfill part 1 of the same variant, which is exactly the part
            ' left out of the overfill above.
            If HighViscositySolution Then
                values.Add(predipVolumeKey, MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_V_REGEN, 1))
            Else
                values.Add(predipVolumeKey, MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_REGEN, 1))
            End If
        End If

        Return values
    End Function

    Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList) As Object
        ' Command specific: Not needed for this command
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists only the fields that vary, for per-cycle display, keyed by Name, NameIdentifier and a
    ''' label. The labels are written here as literals, so they do not follow the _TEXT constants.
    ''' Optional fields are included only while their option is on.
    ''' </summary>
    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList) As Solrato.MethodRun.Util.KeyValueList
        Dim [key] As String
        Dim values As New KeyValueList(True)

        If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
            [key] = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
            Dim commandSolution As String = CStr(commandValues.ItemValue([key]))
            values.Add(Name & " " & NameIdentifier & " Solution", commandSolution)
        End If
        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            [key] = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            Dim commandContactTime As String = CStr(commandValues.ItemValue([key]))
            values.Add(Name & " " & NameIdentifier & " Contact time (s)", commandContactTime)
        End If
        If CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
            [key] = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
            Dim commandFlowRate As String = CStr(commandValues.ItemValue([key]))
            values.Add(Name & " " & NameIdentifier & " Flow rate (µl/min)", commandFlowRate)
        End If
        If UseExtraWash Then
            If CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).IsVariable Then
                [key] = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id
                Dim commandExtraWashSolution As String = CStr(commandValues.ItemValue([key]))
                values.Add(Name & " " & NameIdentifier & " Extra wash solution", commandExtraWashSolution)
            End If
        End If
        If UseStabilizationPeriod Then
            If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable Then
                [key] = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
                Dim commandStabilizationPeriod As String = CStr(commandValues.ItemValue([key]))
                values.Add(Name & " " & NameIdentifier & " Stabilization period (s)", commandStabilizationPeriod)
            End If
        End If
        Return values
    End Function


    ''' <summary>
    ''' Returns one line per setting in a fixed order. Varying fields print "varies by cycle" and
    ''' options print Yes or No. When off, the extra wash and stabilization lines become a plain No
    ''' line instead of a value. Example: a fixed contact time of 30 gives "Contact time (s): 30".
    ''' </summary>
    Public Overrides Function GetCommandDetails() As StringCollection
        Dim commandDetails As New StringCollection

        ' Solution (only Name)
        Dim field As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If field.IsVariable() Then
            commandDetails.Add(field.UiText & ": varies by cycle")
        Else
            commandDetails.Add(field.UiText & ": " & Solution)
        End If

        ' Contact time
        field = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If field.IsVariable() Then
            commandDetails.Add(field.UiText & ": varies by cycle")
        Else
            commandDetails.Add(field.UiText & ": " & ContactTime)
        End If

        ' Flow rate
        field = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If field.IsVariable() Then
            commandDetails.Add(field.UiText & ": varies by cycle")
        Else
            commandDetails.Add(field.UiText & ": " & FlowRate)
        End If

        ' Flow path
        field = CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData)
        If field.IsVariable Then
            commandDetails.Add(field.UiText & ": varies by cycle")
        Else
            commandDetails.Add(field.UiText & ": " & FlowPath)
        End If

        ' Predip
        If Predip Then
            commandDetails.Add("Predip: " & _USED_YES)
        Else
            commandDetails.Add("Predip: " & _USED_NO)
        End If

        ' High viscosity solution
        If HighViscositySolution Then
            commandDetails.Add("High viscosity solution: " & _USED_YES)
        Else
            commandDetails.Add("High viscosity solution: " & _USED_NO)
        End If

        ' Extra wash
        If UseExtraWash Then
            field = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData)
            If field.IsVariable() Then
                commandDetails.Add(field.UiText & ": varies by cycle")
            Else
                commandDetails.Add(field.UiText & ": " & ExtraWash)
            End If
        Else
            commandDetails.Add("Extra wash: " + _USED_NO)
        End If

        ' Stabilization period
        If UseStabilizationPeriod Then
            field = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable() Then
                commandDetails.Add(field.UiText & ": varies by cycle")
            Else
                commandDetails.Add(field.UiText & ": " & StabilizationPeriod)
            End If
        Else
            commandDetails.Add("Stabilization period: " + _USED_NO)
        End If
        Return commandDetails
    End Function

    ''' <summary>
    ''' Short text of solution and contact time, for example "X, 30s", or "varies by cycle, varies
    ''' by cycle" when both vary.
    ''' </summary>
    Public Overrides Function GetCommandSummary() As String
        Dim summary As String

        If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
            summary = _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR
        Else
            summary = Solution & _TEXT_SUMMARY_SEPARATOR
        End If

        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            summary &= _TEXT_VARIES_BY_CYCLE
        Else
            summary &= ContactTime & "s"
        End If

        Return summary
    End Function


    ''' <summary>
    ''' Applies the name/value pairs in list order. Keys must match exactly, case included. Option
    ''' values count as on only when they equal Yes ignoring case, so any other text turns the
    ''' option off. extraWashSolution and stabilizationTime write into optional fields, so their
    ''' include entries must come earlier in the list with Yes. Properties are used, so the usual
    ''' events fire and optional objects are created or removed.
    ''' </summary>
    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)
        Dim i As Integer
        For i = 0 To defaultValuesList.Count - 1
            If CStr(defaultValuesList.Item(i).Key).Equals("regenerationSolution") Then
                Solution = CStr(defaultValuesList.Item(i).Value)
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("contactTime") Then
                ContactTime = CType(defaultValuesList.Item(i).Value, Integer)
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("flowRate") Then
                FlowRate = CType(defaultValuesList.Item(i).Value, Integer)
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME) Then
                If CStr(defaultValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    Predip = True
                Else
                    Predip = False
                End If
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("highViscositySolution") Then
                If CStr(defaultValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    HighViscositySolution = True
                Else
                    HighViscositySolution = False
                End If
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("includeExtraWash") Then
                If CStr(defaultValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    UseExtraWash = True
                Else
                    UseExtraWash = False
                End If
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("extraWashSolution") Then
                ExtraWash = CStr(defaultValuesList.Item(i).Value)
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("includeStabilizationTime") Then
                If CStr(defaultValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    UseStabilizationPeriod = True
                Else
                    UseStabilizationPeriod = False
                End If
            ElseIf CStr(defaultValuesList.Item(i).Key).Equals("stabilizationTime") Then
                StabilizationPeriod = CType(defaultValuesList.Item(i).Value, Integer)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Marks fields as varying per cycle when the value is Yes in any case, and as fixed otherwise.
    ''' SetVariableStatus skips fields that do not exist, such as a disabled extra wash solution.
    ''' The flow path has no entry here.
    ''' </summary>
    Public Overrides Sub SetVariableValues(ByVal variableValuesList As KeyValueList)
        For i As Integer = 0 To variableValuesList.Count - 1
            If CStr(variableValuesList.Item(i).Key).Equals("regenerationSolution") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME, True)
                Else
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("contactTime") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    SetVariableStatus(_DYN_DATA_CONTACT_TIME, True)
                Else
                    SetVariableStatus(_DYN_DATA_CONTACT_TIME, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("flowRate") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    SetVariableStatus(_DYN_DATA_FLOW_RATE, True)
                Else
                    SetVariableStatus(_DYN_DATA_FLOW_RATE, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("extraWashSolution") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, True)
                Else
                    SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("stabilizationTime") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals(_USED_YES.ToUpper) Then
                    SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, True)
                Else
                    SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, False)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Internal methods for regeneration through friend access"
    ''' <summary>
    ''' Returns the allowed flow path texts for the adapter's current Detection value: one "-" for
    ''' Single, the FlowCellDual or FlowCellMulti value list for Dual or Multi, and an empty list
    ''' otherwise. Verification and SetFlowPath both use this list, so it defines what counts as a
    ''' valid stored path.
    ''' </summary>
    Friend Function GetCurrentFlowPathValues() As ArrayList
        Dim values As New ArrayList
        ' The Detection value is compared as exact text. A mode with different spelling or case
        ' falls through to the empty list.
        Dim detection As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
        If detection.Value.ToString.Equals("Single") Then
            values.Add("-")
        ElseIf detection.Value.ToString.Equals("Dual") Then
            ' Each of the flow cell's available values is added as text, in list order.
            Dim flowCell As StaticSetValue = CType(_detectionAdapter.GetDetectionValue("FlowCellDual").Value, StaticSetValue)
            For i As Integer = 0 To flowCell.AvailableValues.Count - 1
                values.Add(CType(flowCell.AvailableValues.Item(i).Value, String))
            Next
        ElseIf detection.Value.ToString.Equals("Multi") Then
            Dim flowCell As StaticSetValue = CType(_detectionAdapter.GetDetectionValue("FlowCellMulti").Value, StaticSetValue)
            For i As Integer = 0 To flowCell.AvailableValues.Count - 1
                values.Add(CType(flowCell.AvailableValues.Item(i).Value, String))
            Next
        End If
        Return values
    End Function
#End Region

#Region "Public methods from base command"
    ''' <summary>
    ''' Passes straight to AddReportPoints, which needs CycleReference to be set.
    ''' </summary>
    Public Overrides Sub CreatePredefinedReportPoints()
        AddReportPoints()
    End Sub

#End Region

#Region "Public methods used when classifier kepp is not active."

    ''' <summary>
    ''' Returns the cycle's field data for this command, except data of the Position and
    ''' UserDefinedColumn types.
    ''' </summary>
    Public Function GetCommandOriginalVariables() As ArrayList


        Dim variables As ArrayList = New ArrayList
        ' Asks the cycle for this command's field list by Id. Entries that are not FieldData are
        ' dropped by TryCast before the type filter runs.
        Dim rpList As KeyValueList = CycleReference.GetFields.CreateFieldList(Id)

        For i As Integer = 0 To rpList.Count - 1
            Dim fd As Solrato.MethodRun.Model.FieldData = TryCast(CType(rpList.Item(i).Value, DataClassifierBase), FieldData)
            If Not fd Is Nothing Then
                If fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.Position _
                AndAlso fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.UserDefinedColumn Then

                    variables.Add(fd)
                End If
            End If
        Next

        Return variables
    End Function

#End Region

#End Region

#Region "private methods"
    ''' <summary>
    ''' The single referable part, INJECT, with an empty value. GenerateMDLCode and
    ''' GetRefereableParts both read it.
    ''' </summary>
    Private Function RefereableParts() As KeyValueList
        Dim list As New KeyValueList
        list.Add("INJECT", "")

        Return list
    End Function

    Private Sub CreateInternalDataPlaceholders()
        CreateDynamicData()
    End Sub

    ''' <summary>
    ''' Creates the objects that always exist in a fixed order, then the optional ones according to
    ''' settings. The solution field comes first because its Id is passed into the descriptors of
    ''' the position, regeneration volume and overfill objects. All three volume objects start with
    ''' the regeneration volume limits of the viscosity chosen by settings. Only the regeneration
    ''' volume's bounds are rewritten later by UpdateConstraintValues.
    ''' </summary>
    Private Sub CreateDynamicData()
        ' Definition of dynamic data
        Dim dynamicDataObject As DynamicDataDescriptor
        Dim valueObject As ValueBase
        Dim regenerationConstraints As KeyValueList
        Dim settings As KeyValueList = RegenerationConfiguration.Instance.Settings

        ' This choice ignores case, like the high viscosity flag set below.
        ' The final UpdateConstraintValues call reapplies the contact time, stabilization and
        ' volume limits for the flag that is actually set.
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_HIGH_VISCOSITY_SOLUTION)), _USED_YES, True) = 0 Then
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity
        Else
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        End If

        ' Solution (only Name)
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_SOLUTION_NAME, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Solution, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.Regeneration)
        valueObject = New StringValue
        CType(valueObject, StringValue).Value = CStr(settings.ItemValue(_SETTINGS_SOLUTION))
        ' regenspId is the Id that the position, regeneration volume and overfill descriptors
        ' carry to refer to this solution.
        Dim regenspId As String = CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_SOLUTION, FieldDataVisibility.MethodDefinition).Id

        ' Position
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_POS, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Position, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      regenspId, _
                                                      SolutionType.NotASolution)
        valueObject = New PositionValue
        ' Every CreateSystemData call in this class passes True, so system data always starts out
        ' variable.
        CreateSystemData(dynamicDataObject, valueObject, True)

        ' Sample volume
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_SAMPLE_VOL, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Volume, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.NotASolution)
        valueObject = New IntegerRangeValue
        CType(valueObject, IntegerRangeValue).Min = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME))
        CType(valueObject, IntegerRangeValue).Max = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME))
        ' This "_volume" object is the sample volume that GenerateMDLCode, GetParamCode,
        ' GetTemplateCode and GetCalculatedSystemDataValues use.
        CreateSystemData(dynamicDataObject, valueObject, True)

        ' Regeneration volume
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_REGVOL, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Volume, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      regenspId, _
                                                      SolutionType.NotASolution)
        valueObject = New IntegerRangeValue
        CType(valueObject, IntegerRangeValue).Min = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME))
        CType(valueObject, IntegerRangeValue).Max = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME))
        ' VerifyVolume tests the derived volume against these bounds, and UpdateConstraintValues
        ' keeps them in line with the viscosity flag.
        CreateSystemData(dynamicDataObject, valueObject, True)

        ' Sample volume
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_SAMPLEVOL, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Volume, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.NotASolution)
        valueObject = New IntegerRangeValue
        CType(valueObject, IntegerRangeValue).Min = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME))
        CType(valueObject, IntegerRangeValue).Max = CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME))
        CreateSystemData(dynamicDataObject, valueObject, True)

        ' OverFill
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_OVERFILL, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Overfill, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      regenspId, _
                                                      SolutionType.NotASolution)
        ' Starts at 10. GetCalculatedSystemDataValues returns the per-cycle overfill built from
        ' the parts that CmdIfcReader reports.
        Const overfill As Integer = 10
        valueObject = New IntegerRangeValue(overfill)
        CreateSystemData(dynamicDataObject, valueObject, True)

        ' Contact time
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_CONTACT_TIME, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Generic, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.NotASolution)
        ' The value, minimum and maximum come from the default contact time setting and the
        ' constraint list picked above.
        valueObject = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_CONTACT_TIME)), _
                                            CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME)), _
                                            CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)))
        CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_CONTACT_TIME, FieldDataVisibility.MethodDefinition)

        ' Flow rate
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_FLOW_RATE, _
                                                      DynamicDataVaries.CanVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Generic, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.NotASolution)
        valueObject = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_FLOW_RATE)), _
                                            CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE)), _
                                            CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_FLOW_RATE)))
        CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)

        ' Flow path
        dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      _DYN_DATA_FLOW_PATH, _
                                                      DynamicDataVaries.MayNotVary, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.Generic, _
                                                      False, _
                                                      Nothing, _
                                                      1, _
                                                      String.Empty, _
                                                      True, _
                                                      Nothing, _
                                                      SolutionType.NotASolution)
        ' MayNotVary keeps the flow path out of GetFields, and SetVariableValues has no entry for
        ' it, so it stays fixed for the command. Its value is set afterwards by SetFlowPath.
        valueObject = New StringValue
        CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.MethodDefinition)

        ' Check if high viscosity solution should be used
        If String.Compare(CType(settings.ItemValue(_SETTINGS_HIGH_VISCOSITY_SOLUTION), String), _USED_YES, True) = 0 Then
            ' The flag is set through the property only after contact time and regeneration volume
            ' exist, because its setter rewrites their bounds. The stabilization flag is still
            ' False at this point, so that field is not touched yet.
            Me.HighViscositySolution = True
        End If

        ' Check if predip is used. If used, create predip solution, position and volume
        If String.Compare(CType(settings.ItemValue(_SETTINGS_USE_PREDIP), String), _USED_YES, True) = 0 Then
            ' The flags are assigned directly, so no PredipChanged, UseExtraWashChanged or
            ' VariableStatusChanged event fires while the command is being built.
            _usePredip = True
            UpdatePredipFields(True)
        Else
            _usePredip = False
            UpdatePredipFields(False)
        End If

        ' Check if extra wash is used. If used, create extra wash solution, position and volume
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_EXTRA_WASH)), _USED_YES, True) = 0 Then
            _useExtraWash = True
            UpdateExtraWashField(True)
        Else
            _useExtraWash = False
            UpdateExtraWashField(False)
        End If

        ' Check if stabilization period should be used
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_STABILIZATION_PERIOD)), _USED_YES, True) = 0 Then
            _useStabilizationPeriod = True
            UpdateStabilizationPeriodField(True)
        Else
            _useStabilizationPeriod = False
            UpdateStabilizationPeriodField(False)
        End If
        UpdateConstraintValues(HighViscositySolution)

    End Sub

    ''' <summary>
    ''' Removes the period field when it is excluded. When included, the field is created only if
    ''' missing, from the default setting and the limits of the current viscosity, so an existing
    ''' period keeps its value.
    ''' </summary>
    Private Sub UpdateStabilizationPeriodField(ByVal includeStabilizationPeriod As Boolean)
        Dim regenerationConstraints As KeyValueList
        If HighViscositySolution Then
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity
        Else
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        End If
        Dim settings As KeyValueList = RegenerationConfiguration.Instance.Settings
        If Not includeStabilizationPeriod Then
            RemoveDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
        ElseIf Not DataClassifierObjectExists(_DYN_DATA_STABILIZATION_PERIOD) Then
            Dim dynamicDataObject As DynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                                                       DynamicDataOwnerType.Command, _
                                                                                       _DYN_DATA_STABILIZATION_PERIOD, _
                                                                                       DynamicDataVaries.CanVary, _
                                                                                       DynamicDataScope.internal, _
                                                                                       DynamicDataType.Generic, _
                                                                                       False, _
                                                                                       Nothing, _
                                                                                       3, _
                                                                                       String.Empty, _
                                                                                       True, _
                                                                                       Nothing, _
                                                                                       SolutionType.NotASolution)
            ' The value, minimum and maximum come from the default period setting and the limits
            ' of the viscosity currently in use.
            Dim valueObject As ValueBase = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_STABILIZATION_PERIOD)), _
                                                                 CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)), _
                                                                 CInt(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)))
            CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_STABILIZATION_PERIOD, FieldDataVisibility.MethodDefinition)
        End If
    End Sub


    ''' <summary>
    ''' The wash solution field acts as the marker: if it exists, all four objects are taken as
    ''' present and nothing is created. The wash position and overfill carry the wash solution's Id
    ''' in their descriptors. The overfill starts at part 1 of the Washpos overfill, the same figure
    ''' GetCalculatedSystemDataValues returns for it.
    ''' </summary>
    Private Sub UpdateExtraWashField(ByVal includeExtraWash As Boolean)
        Dim regenerationConstraints As KeyValueList
        If HighViscositySolution Then
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity
        Else
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        End If
        Dim settings As KeyValueList = RegenerationConfiguration.Instance.Settings
        If Not includeExtraWash Then
            RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS)
            RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME)
            RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL)
        Else
            If Not DataClassifierObjectExists(_DYN_DATA_EXTRA_WASH_W_SOLUTION) Then
                ' Solution (only Name)
                Dim dynamicDataObject As DynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                                                           DynamicDataOwnerType.Command, _
                                                                                           _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
                                                                                           DynamicDataVaries.CanVary, _
                                                                                           DynamicDataScope.internal, _
                                                                                           DynamicDataType.Solution, _
                                                                                           False, _
                                                                                           Nothing, _
                                                                                           3, _
                                                                                           String.Empty, _
                                                                                           True, _
                                                                                           Nothing, _
                                                                                           SolutionType.Wash)
                Dim valueObject As ValueBase = New StringValue
                CType(valueObject, StringValue).Value = CStr(settings.ItemValue(_SETTINGS_EXTRA_WASH_SOLUTION))
                Dim extraWashSolutionId As String = CreateFieldData(dynamicDataObject, valueObject, Name, False, _TEXT_EXTRA_WASH_SOLUTION, FieldDataVisibility.MethodDefinition).Id

                ' Wash pos
                dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_EXTRA_WASH_POS, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Position, _
                                                              False, _
                                                              Nothing, _
                                                              3, _
                                                              String.Empty, _
                                                              True, _
                                                              extraWashSolutionId, _
                                                              SolutionType.NotASolution)
                valueObject = New PositionValue
                CreateSystemData(dynamicDataObject, valueObject, True)

                ' Wash volume
                dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_EXTRA_WASH_VOLUME, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Volume, _
                                                              False, _
                                                              Nothing, _
                                                              3, _
                                                              String.Empty, _
                                                              True, _
                                                              Nothing, _
                                                              SolutionType.NotASolution)
                valueObject = New IntegerRangeValue
                CreateSystemData(dynamicDataObject, valueObject, True)

                ' Wash overfill
                dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_EXTRA_WASH_OVERFILL, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Overfill, _
                                                              False, _
                                                              Nothing, _
                                                              3, _
                                                              String.Empty, _
                                                              True, _
                                                              extraWashSolutionId, _
                                                              SolutionType.NotASolution)
                valueObject = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill(_MDL_WASHPOS, 1))
                CreateSystemData(dynamicDataObject, valueObject, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other optional-field methods, this one creates the three predip objects on every
    ''' call with True and does not check whether they already exist. The predip solution is system
    ''' data holding a new StringValue. Its per-cycle text comes from GetCalculatedSystemDataValues.
    ''' </summary>
    Private Sub UpdatePredipFields(ByVal includePredip As Boolean)
        ' To make sure the fields are updated to the values in the configuration file (change of settings in configuration editor)
        ' read the current configuration and settings values for every call

        Dim regenerationConstraints As KeyValueList
        Dim settings As KeyValueList
        If HighViscositySolution Then
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity
        Else
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        End If
        settings = RegenerationConfiguration.Instance.Settings

        If Not includePredip Then
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION)
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION)
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME)
        Else
            ' Create predip solution
            Dim dynamicDataObject As DynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                                      DynamicDataOwnerType.Command, _
                                                                      _DYN_DATA_PREDIP_SOLUTION, _
                                                                      DynamicDataVaries.CanVary, _
                                                                      DynamicDataScope.internal, _
                                                                      DynamicDataType.Solution, _
                                                                      False, _
                                                                      Nothing, _
                                                                      2, _
                                                                      String.Empty, _
                                                                      True, _
                                                                      Nothing, _
                                                                      SolutionType.Predip)
            Dim valueObject As ValueBase = New StringValue()
            ' The predip solution's Id is passed into the position and volume descriptors.
            Dim predipId As String = CreateSystemData(dynamicDataObject, valueObject, True).Id

            ' Create predip position
            dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_PREDIP_POSITION, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Position, _
                                                          False, _
                                                          Nothing, _
                                                          2, _
                                                          String.Empty, _
                                                          True, _
                                                          predipId, _
                                                          SolutionType.NotASolution)
            valueObject = New PositionValue
            CreateSystemData(dynamicDataObject, valueObject, True)

            ' Create predip volume
            dynamicDataObject = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_PREDIP_VOLUME, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Volume, _
                                                          False, _
                                                          Nothing, _
                                                          2, _
                                                          String.Empty, _
                                                          True, _
                                                          predipId, _
                                                          SolutionType.NotASolution)
            valueObject = New IntegerRangeValue
            ' Sets the bounds to the full Integer range, so this command places no limit on the
            ' predip volume.
            CType(valueObject, IntegerRangeValue).Min = Integer.MinValue
            CType(valueObject, IntegerRangeValue).Max = Integer.MaxValue
            CreateSystemData(dynamicDataObject, valueObject, True)
        End If
    End Sub

    ''' <summary>
    ''' Copies the limits for the chosen viscosity from configuration onto the existing value
    ''' objects. Contact time and regeneration volume are always updated. Stabilization period is
    ''' updated only while enabled, because its field is absent otherwise. Nothing is created or
    ''' removed here.
    ''' </summary>
    Private Sub UpdateConstraintValues(ByVal useHighViscositySolution As Boolean)
        Dim regenerationConstraints As KeyValueList
        ' Set the current constraint values for regeneration from the configuration file
        ' in case the file has been changed. Should not be necessary during run
        If useHighViscositySolution Then
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity
        Else
            regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        End If

        ' Validation of contract time
        Dim field As FieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        CType(field.Value, IntegerRangeValue).Min = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME), Integer)
        CType(field.Value, IntegerRangeValue).Max = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer)

        ' Validation of stabilization period
        If UseStabilizationPeriod Then
            field = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            CType(field.Value, IntegerRangeValue).Min = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer)
            CType(field.Value, IntegerRangeValue).Max = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer)
        End If

        ' Validation of regeneration volume
        Dim regenerationVolume As SystemData = CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData)
        CType(regenerationVolume.Value, IntegerRangeValue).Min = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME), Integer)
        CType(regenerationVolume.Value, IntegerRangeValue).Max = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME), Integer)
    End Sub

    ''' <summary>
    ''' Name and NameIdentifier joined by an underscore, used in the INJECTID and KEYWORD lines. For
    ''' example, R and 2 give R_2.
    ''' </summary>
    Private Function GetIdentifierForMethod() As String
        Return Name & "_" & NameIdentifier
    End Function

    ''' <summary>
    ''' Builds a field, applies the variable flag, label and visibility, and registers it under its
    ''' descriptor name, which is the _DYN_DATA key used in later lookups. Callers use the returned
    ''' object's Id to link dependent objects.
    ''' </summary>
    Private Function CreateFieldData(ByVal dynamicDataObject As DynamicDataDescriptor, _
                                          ByVal value As ValueBase, _
                                          ByVal ownerUiText As String, _
                                          ByVal isVariable As Boolean, _
                                          ByVal fieldUiText As String, _
                                          ByVal visibility As FieldDataVisibility) As FieldData
        Dim data As New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)
        data.IsVariable = isVariable
        data.UiText = fieldUiText
        data.Visibility = visibility
        AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)
        Return data
    End Function

    ''' <summary>
    ''' Registers system data the same way as CreateFieldData, without a label or visibility.
    ''' </summary>
    Private Function CreateSystemData(ByVal dynamicDataObject As DynamicDataDescriptor, _
                                             ByVal value As ValueBase, _
                                             ByVal isVariable As Boolean) As SystemData
        Dim data As New SystemData(dynamicDataObject, value)
        data.IsVariable = isVariable
        AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)
        Return data
    End Function

    ''' <summary>
    ''' Each element must be present and must hold exactly True or False, case included. Any other
    ''' text throws ModelException. A missing element makes SelectSingleNode return Nothing, which
    ''' then fails on InnerText. High viscosity is applied first, so a stabilization field created
    ''' afterwards gets the matching limits.
    ''' </summary>
    Private Sub LoadCommandSpecificData(ByVal node As XmlNode)
        ' Attributes
        Dim attributeNode As XmlNode

        ' Load high viscosity solution attribute
        attributeNode = node.SelectSingleNode(_COMMAND_HIGH_VISCOSITY_ATTRIBUTE_NAME)
        If attributeNode.InnerText.Equals("True") Then
            HighViscositySolution = True
        ElseIf attributeNode.InnerText.Equals("False") Then
            HighViscositySolution = False
        Else
            Throw New ModelException("Unknown high viscosity setting: " + attributeNode.InnerText)
        End If

        ' Load predip attribute
        attributeNode = node.SelectSingleNode(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If attributeNode.InnerText.Equals("True") Then
            ' Set through the property, which creates or removes the predip objects before the
            ' data objects are loaded.
            Predip = True
        ElseIf attributeNode.InnerText.Equals("False") Then
            Predip = False
        Else
            Throw New ModelException("Unknown predip setting: " + attributeNode.InnerText)
        End If

        ' Load extra wash attribute
        attributeNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If attributeNode.InnerText.Equals("True") Then
            UseExtraWash = True
        ElseIf attributeNode.InnerText.Equals("False") Then
            UseExtraWash = False
        Else
            Throw New ModelException("Unknown useExtraWash setting: " + attributeNode.InnerText)
        End If

        ' Load stabilization period attribute.
        attributeNode = node.SelectSingleNode(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If attributeNode.InnerText.Equals("True") Then
            UseStabilizationPeriod = True
        ElseIf attributeNode.InnerText.Equals("False") Then
            UseStabilizationPeriod = False
        Else
            Throw New ModelException("Unknown useStabilizationPeriod setting: " + attributeNode.InnerText)
        End If
    End Sub

    ''' <summary>
    ''' Writes four child elements holding True or False from the private flags, in the same order
    ''' LoadCommandSpecificData reads them.
    ''' </summary>
    Private Sub SaveCommandSpecificData(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim attributeNode As XmlElement

        attributeNode = method.CreateElement(_COMMAND_HIGH_VISCOSITY_ATTRIBUTE_NAME)
        If _highViscositySolution Then
            attributeNode.InnerText = "True"
        Else
            attributeNode.InnerText = "False"
        End If
        node.AppendChild(attributeNode)

        attributeNode = method.CreateElement(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If _usePredip Then
            attributeNode.InnerText = "True"
        Else
            attributeNode.InnerText = "False"
        End If
        node.AppendChild(attributeNode)

        attributeNode = method.CreateElement(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If _useExtraWash Then
            attributeNode.InnerText = "True"
        Else
            attributeNode.InnerText = "False"
        End If
        node.AppendChild(attributeNode)

        attributeNode = method.CreateElement(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If _useStabilizationPeriod Then
            attributeNode.InnerText = "True"
        Else
            attributeNode.InnerText = "False"
        End If
        node.AppendChild(attributeNode)
    End Sub

#Region "DataClassifier event handling"
    Protected Sub DataClassifierObjectAdded(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectAddedEvent
        ' When this method is called a new parameter is added. However, variable status not updated.
    End Sub
    Protected Sub DataClassifierObjectRemoved(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectRemovedEvent
        ' When this method is called a parameter for this command is removed.
    End Sub
    Protected Sub DataClassifierObjectChanged(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectChangedEvent
        ' A parameter for this command is changed in the classifier page.
        ' Regeneration needs to update variable status.
        RaiseEvent VariableStatusChanged()

    End Sub
#End Region

#Region "Methods for verification of properties"
    ''' <summary>
    ''' Counts failures across the checks, each of which returns 0 or 1, and returns True only when
    ''' none failed. The volume check runs only if neither contact time nor flow rate failed, so a
    ''' bad value is not reported twice and its text is never converted to a number. Stabilization
    ''' period and extra wash solution are checked only while enabled, because their fields exist
    ''' only then.
    ''' </summary>
    Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder) As Boolean
        Dim invalidProperties As Integer = 0
        Dim invalidBefore As Integer
        Dim contactTimeInvalid As Boolean
        Dim flowRateInvalid As Boolean
        invalidProperties += VerifyFieldData(runMode, _DYN_DATA_SOLUTION_NAME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
        ' The count is saved before each check so that the check's own result can be told apart
        ' from earlier failures.
        invalidBefore = invalidProperties
        invalidProperties += VerifyFieldData(runMode, _DYN_DATA_CONTACT_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)
        If invalidBefore <> invalidProperties Then
            contactTimeInvalid = True
        End If
        invalidBefore = invalidProperties
        invalidProperties += VerifyFieldData(runMode, _DYN_DATA_FLOW_RATE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, fieldList, methodValues, userDefinedVariables, message)
        If invalidBefore <> invalidProperties Then
            flowRateInvalid = True
        End If
        invalidProperties += VerifyFlowPath(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, fieldList, methodValues, userDefinedVariables, message)
        If Not contactTimeInvalid And Not flowRateInvalid Then
            invalidProperties += VerifyVolume(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, fieldList, methodValues, userDefinedVariables, message)
        End If
        If UseStabilizationPeriod Then
            invalidProperties += VerifyFieldData(runMode, _DYN_DATA_STABILIZATION_PERIOD, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, fieldList, methodValues, userDefinedVariables, message)
        End If
        If UseExtraWash Then
            invalidProperties += VerifyFieldData(runMode, _DYN_DATA_EXTRA_WASH_W_SOLUTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
        End If
        If invalidProperties > 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks one field when it is not in the user-defined list or when unconditionalVerification
    ''' is set. A variable field is checked against its per-cycle text from fieldList, looked up by
    ''' Id, or against Nothing when there is no list. A fixed field is checked against its own
    ''' stored value. Returns 1 on failure and 0 otherwise, so callers can add the results.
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
        Dim ok As Boolean = True

        If Not IsFieldUserDefined(userDefinedVariables, dynamicData) Or unconditionalVerification Then
            ' Value is variable or unconditionalVerification is set
            Dim fd As FieldData = CType(GetDataClassifierObject(dynamicData), FieldData)
            If fd.IsVariable Then
                ' Value in keyvaluelist from classifier kepp
                If Not fieldList Is Nothing Then
                    If Not VerifyValue(fd, optionalMessageArgument, CType(fieldList.ItemValue(fd.Id), String), messageSection, messageKey, message) Then
                        ok = False
                    End If
                Else
                    If Not VerifyValue(fd, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then
                        ok = False
                    End If
                End If
            Else
                ' Value from classifier kepp already in the field list
                If Not VerifyValue(fd, optionalMessageArgument, messageSection, messageKey, message) Then
                    ok = False
                End If
            End If
        End If

        If ok Then
            Return 0
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' Verifies a given text. The message gets the field's message text, a space and the details.
    ''' For a fixed field it then gets a ValueDefinedInCommand note naming the cycle, and finally a
    ''' line break. The third message argument is passed through for message texts that use it.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal value As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder
        Dim messageArguments() As String = {GuiName, value, optionalMessageArgument}
        If Not field.Value.Verify(value, details) Then
            Dim s As String = MessageManager.Instance.GetMessageText(messageSection, _
                                                                     messageKey, _
                                                                     messageArguments)
            message.Append(s)

            message.Append(" " & details.ToString)
            If field.IsVariable = False And TypeOf (field) Is FieldData Then

                ' The note names the cycle, so the user can see that the rejected value is the one
                ' fixed in the command and not a per-cycle entry.
                messageArguments = {GuiName, CycleReference.name}
                s = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArguments)
                message.Append(s)

            End If
            message.Append(Environment.NewLine)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works like the overload above, but verifies the field's stored value and shows that value's
    ''' ToString text in the message.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
        Dim details As New StringBuilder
        Dim messageArguments() As String = {GuiName, field.Value.ToString, optionalMessageArgument}
        If Not field.Value.Verify(details) Then
            Dim s As String = MessageManager.Instance.GetMessageText(messageSection, _
                                                                 messageKey, _
                                                                 messageArguments)
            message.Append(s)

            message.Append(" " & details.ToString)
            If field.IsVariable = False And TypeOf (field) Is FieldData Then

                messageArguments = {GuiName, CycleReference.name}
                s = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArguments)
                message.Append(s)
            End If
            message.Append(Environment.NewLine)
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' In VB, And binds tighter than Or, so the check runs when neither contact time nor flow rate
    ''' is user defined, or when unconditional. Varying values are read from fieldList and converted
    ''' with CInt, so fieldList must be present and hold numeric text for them. Fixed values come
    ''' from the stored properties. A failure line ends with the cycle note and a line break.
    ''' </summary>
    Private Function VerifyVolume(ByVal unconditionalVerification As Boolean, _
                               ByVal messageSection As String, _
                               ByVal messageKey As String, _
                               ByVal fieldList As KeyValueList, _
                               ByVal methodValues As KeyValueList, _
                               ByVal userDefinedVariables As StringCollection, _
                               ByRef message As StringBuilder) As Integer
        Dim ok As Boolean
        Dim details As New StringBuilder
        ok = True
        details.Length = 0

        If Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME) And Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_RATE) Or unconditionalVerification Then
            ' Verifying the changed volumes. Done on contact time and flow rate
            ' The value from the key value list (user edited values) can be used for the verification
            ' in case neither contact time nor flow rate are user defined.

            ' Determine flowrate and contact time values.
            Dim flowRateField As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
            Dim flowRateUsed As Integer
            If flowRateField.IsVariable Then
                flowRateUsed = CInt(CStr(fieldList.ItemValue(flowRateField.Id)))
            Else
                flowRateUsed = FlowRate
            End If
            Dim contactTimeField As FieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
            Dim contactTimeUsed As Integer
            If contactTimeField.IsVariable Then
                contactTimeUsed = CInt(CStr(fieldList.ItemValue(contactTimeField.Id)))
            Else
                contactTimeUsed = ContactTime
            End If
            ' Uses the same formula and rounding as GetCalculatedSystemDataValues and the public
            ' VerifyVolume.
            Dim regenerationVolume As Integer = CType((contactTimeUsed * flowRateUsed / 60), Integer)

            If Not CType(GetDataClassifierObject(_DYN_DATA_REGVOL), SystemData).Value.Verify(regenerationVolume, details) Then
                ok = False
                Dim messageArgs() As String = {GuiName, regenerationVolume}
                Dim s As String = MessageManager.Instance.GetMessageText(messageSection, _
                                                        messageKey, _
                                                        messageArgs)
                Dim s2 As String
                Dim messageArgs2() As String = {GuiName, CycleReference.name}
                s2 = MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArgs2)
                message.Append(s & " " & details.ToString & " " & s2 & Environment.NewLine)
            End If
        End If

        If ok Then
            Return 0
        Else
            Return 1
        End If
    End Function

#End Region

    ''' <summary>
    ''' Does nothing when the named object is absent, so disabled optional fields can be named
    ''' safely. Otherwise it sets the variable flag on the field.
    ''' </summary>
    Private Sub SetVariableStatus(ByVal fieldIdentifier As String, ByVal variable As Boolean)
        Dim field As DataClassifierBase = GetDataClassifierObject(fieldIdentifier)
        If Not field Is Nothing Then
            CType(field, FieldData).IsVariable = variable
        End If
    End Sub

    ''' <summary>
    ''' For Single detection, the DetectionSingle value is used as it stands and the selection is
    ''' ignored. For Multi, the selection is passed through. For Dual, the cell pair in
    ''' DetectionDual decides the numbers: with pair 3,4 or 4-3 and selection Second, the result is
    ''' 4. Any combination not covered yields an empty string.
    ''' </summary>
    Private Function GetFlowPathMDLCode() As String
        ' Also selected flow path may change, but translation to flow cell will be done by MDL call
        ' at run time. The flow path selected is translated to flow cell with the method below
        ' in the CommandRegeneration level.
        '   Single detection
        '           Flow cell = -
        '   Dual detection
        '           1st Cell = 1
        '           2nd cell = 2
        '           Both cells = 1,2
        '   Multi detection (S200 will never be configured like this, but the S100 could do this)
        '           Flow path selected 1,2,3, and/or 4

        Dim flowpath As String = ""
        Dim selectedFlowpath As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

        With _detectionAdapter
            Dim detection As DataClassifierBase = .GetDetectionValue("Detection")
            Dim value As DataClassifierBase
            If detection.Value.ToString.Equals("Single") Then
                value = .GetDetectionValue("DetectionSingle")
                flowpath = CType(value.Value, StaticSetValue).Value
            ElseIf detection.Value.ToString.Equals("Dual") Then
                value = .GetDetectionValue("DetectionDual")
                If selectedFlowpath.Equals("First") Then
                    If CType(value.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("2-1") Then
                        flowpath = "1"
                    ElseIf CType(value.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("4-3") Then
                        flowpath = "3"
                    End If
                ElseIf selectedFlowpath.Equals("Second") Then
                    If CType(value.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("2-1") Then
                        flowpath = "2"
                    ElseIf CType(value.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("4-3") Then
                        flowpath = "4"
                    End If
                ElseIf selectedFlowpath.Equals("Both") Then
                    If CType(value.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("2-1") Then
                        flowpath = "1,2"
                    ElseIf CType(value.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(value.Value, StaticSetValue).Value.Equals("4-3") Then
                        flowpath = "3,4"
                    End If
                End If
            ElseIf detection.Value.ToString.Equals("Multi") Then
                flowpath = selectedFlowpath
            End If
        End With
        Return flowpath
    End Function

    ''' <summary>
    ''' Checks the stored flow path, not a per-cycle value, against GetCurrentFlowPathValues. It is
    ''' skipped when the flow path's Id is in the user-defined list, unless the check is
    ''' unconditional. Returns 0 or 1 for VerifyMethodVariables to add.
    ''' </summary>
    Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, _
                       ByVal messageSection As String, _
                       ByVal messageKey As String, _
                       ByVal fieldList As KeyValueList, _
                       ByVal methodValues As KeyValueList, _
                       ByVal userDefinedVariables As StringCollection, _
                       ByRef message As StringBuilder) As Integer
        Dim ok As Boolean
        Dim details As New StringBuilder
        ok = True
        details.Length = 0

        If Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH) Or unconditionalVerification Then
            Dim verificationValue As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
            If Not GetCurrentFlowPathValues.Contains(verificationValue) Then
                ok = False
                Dim messageArgs() As String = {GuiName, verificationValue}
                Dim s As String = MessageManager.Instance.GetMessageText(messageSection, _
                                                        messageKey, _
                                                        messageArgs)
                message.Append(s + " " + details.ToString + Environment.NewLine)
            End If
        End If

        If ok Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Compares the object's Id, not its _DYN_DATA name, with the list. Without a list, nothing
    ''' counts as user defined. Every caller passes the name of an object that exists at that point.
    ''' </summary>
    Private Function IsFieldUserDefined(ByVal userDefinedVariables As StringCollection, ByVal dynamicData As String) As Boolean
        If userDefinedVariables Is Nothing Then Return False
        Return userDefinedVariables.Contains(GetDataClassifierObject(dynamicData).Id)
    End Function

    ''' <summary>
    ''' Leaves a valid stored path unchanged. Otherwise it sets the default for the detection mode
    ''' through the property, which raises FlowPathChanged. With an unrecognised mode nothing is
    ''' set. For example, a "-" kept from Single detection is replaced by Both once the mode is
    ''' Dual, unless the Dual list contains "-".
    ''' </summary>
    Private Sub SetFlowPath()
        Dim verificationValue As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        If Not GetCurrentFlowPathValues.Contains(verificationValue) Then
            Dim detection As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If detection.Value.ToString.Equals("Single") Then
                FlowPath = "-"
            ElseIf detection.Value.ToString.Equals("Dual") Then
                FlowPath = "Both"
            ElseIf detection.Value.ToString.Equals("Multi") Then
                FlowPath = "1,2,3,4"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds one report point to the command's cycle for each point in the configuration. Each entry
    ''' needs name, time, beforeAfter, startEnd, commandPart, window and baseline attributes, and
    ''' time and window must be integer text. The words are compared ignoring case, and an unknown
    ''' word becomes -1 of the matching enum type.
    ''' </summary>
    Private Sub AddReportPoints()
        Dim reportPointsXML As XmlNode
        Dim pointName As String
        Dim time As Integer
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter
        Dim startEnd As CycleAdapter.TypeStartEnd
        Dim commandRefereablePart As String
        Dim window As Integer
        Dim baseline As CycleAdapter.TypeBaseLine
        Dim reportPointName As String = ""

        ' Fetches the adapter of this command's cycle, so CycleReference must be set before report
        ' points are created.
        Dim adapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)
        For j As Integer = 0 To RegenerationConfiguration.Instance.ReportPoints.Count - 1
            reportPointsXML = CType(RegenerationConfiguration.Instance.ReportPoints.Item(j), XmlNode)
            pointName = reportPointsXML.Attributes("name").Value
            time = CType(reportPointsXML.Attributes("time").Value, Integer)
            If CType(reportPointsXML.Attributes("beforeAfter").Value.ToUpper, String).Equals("BEFORE") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
            ElseIf CType(reportPointsXML.Attributes("beforeAfter").Value.ToUpper, String).Equals("AFTER") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
            Else
                'Exception
                beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
            End If

            If CType(reportPointsXML.Attributes("startEnd").Value.ToUpper, String).Equals("START") Then
                startEnd = CycleAdapter.TypeStartEnd.injectStart
            ElseIf CType(reportPointsXML.Attributes("startEnd").Value.ToUpper, String).Equals("END") Then
                startEnd = CycleAdapter.TypeStartEnd.injectEnd
            Else
                ' Exception
                startEnd = CType(-1, CycleAdapter.TypeStartEnd)
            End If

            commandRefereablePart = CType(reportPointsXML.Attributes("commandPart").Value, String)
            window = CType(reportPointsXML.Attributes("window").Value, Integer)
            If CType(reportPointsXML.Attributes("baseline").Value.ToUpper, String).Equals("YES") Then
                baseline = CycleAdapter.TypeBaseLine.yes
            ElseIf CType(reportPointsXML.Attributes("baseline").Value.ToUpper, String).Equals("NO") Then
                baseline = CycleAdapter.TypeBaseLine.no
            Else
                'Exception
                baseline = CType(-1, CycleAdapter.TypeBaseLine)
            End If

            ' Finds a name not yet used in the cycle: the plain name first, then name_2, name_3
            ' and so on. If P and P_2 both exist, the point becomes P_3. The suffix _1 is never
            ' used.
            Dim foundName As Boolean = False
            Dim i As Integer = 1
            While Not foundName
                If i = 1 Then
                    If Not adapter.ReportPointNameExist(pointName) Then
                        foundName = True
                        reportPointName = pointName
                    Else
                        i = i + 1
                    End If
                Else
                    If Not adapter.ReportPointNameExist(pointName + "_" + CStr(i)) Then
                        foundName = True
                        reportPointName = pointName + "_" + CStr(i)
                    Else
                        i = i + 1
                    End If
                End If
            End While


            ' Each point is tied to this command by Id and GuiName and to the configured command
            ' part.
            adapter.AddReportPoint(reportPointName, time, beforeAfter, startEnd, Id, GuiName, commandRefereablePart, window, baseline, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Narrows both constraint lists of the shared RegenerationConfiguration in place to what
    ''' CmdIfcReader reports. Bounds only move inward, never outward, so running it again with the
    ''' same reader changes nothing. The same steps run for the high-viscosity list using v_Regen
    ''' and for the other list using Regen.
    ''' </summary>
    Private Sub AdjustConfigurationLimits()
        Dim startTime As Integer
        Dim stabilizationTime As Integer
        Dim maxContactTime As Integer
        Dim minFlow As Integer
        Dim maxFlow As Integer
        Dim minVolWash As Integer
        Dim maxVolWash As Integer
        Dim volrangemin_noHigh As Integer
        Dim volrangemax_noHigh As Integer

        Dim regenerationConstraints As KeyValueList = RegenerationConfiguration.Instance.ConstraintsUseHighViscosity

        ' Get allowed time and volume from method reader, for high viscosity commands
        '
        ' The validation numbers include overfill, since the overfill take the same time as
        ' "normal" volume.
        MethodManager.Instance.CmdIfcReader.GetFlowRange(minFlow, maxFlow)
        ' Example: configured flow 1..100 with reader flow 5..80 becomes 5..80, while configured
        ' 10..50 stays as it is.
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE), Integer) < minFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE) = minFlow
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_FLOW_RATE), Integer) > maxFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_FLOW_RATE) = maxFlow
        End If
        ' Check which wash has the larges limiting volume range
        '
        MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_WASHPOS, minVolWash, maxVolWash, 1)
        ' minFlow and maxFlow are reused here to hold the v_Regen volume range. The volume limit
        ' becomes the overlap with the Washpos range, so wash 5..200 and v_Regen 10..150 give
        ' 10..150.
        MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_V_REGEN, minFlow, maxFlow, 2)

        If minVolWash > minFlow Then
            minFlow = minVolWash
        End If
        If maxVolWash < maxFlow Then
            maxFlow = maxVolWash
        End If

        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME), Integer) < minFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME) = minFlow
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME), Integer) > maxFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME) = maxFlow
        End If

        ' minFlow is reloaded from the clamped flow constraint because it still holds a volume.
        ' The longest contact time keeps the volume within its maximum at the lowest flow: a
        ' maximum volume of 150 with a minimum flow of 7 gives floor(9000/7) = 1285 s.
        minFlow = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE), Integer)
        maxContactTime = CType(Math.Floor((CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME), Integer) * 60) / minFlow), Integer)

        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer) > maxContactTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = maxContactTime
        End If

        ' The stabilization limits are narrowed to the time range of the Wait command.
        MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", startTime, stabilizationTime)

        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer) < startTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = startTime
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer) > stabilizationTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = stabilizationTime
        End If

        ' Get allowed time and volume from method reader, for non high viscosity commands
        regenerationConstraints = RegenerationConfiguration.Instance.ConstraintsNoHighViscosity
        MethodManager.Instance.CmdIfcReader.GetFlowRange(minFlow, maxFlow)
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE), Integer) < minFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE) = minFlow
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_FLOW_RATE), Integer) > maxFlow Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_FLOW_RATE) = maxFlow
        End If

        ' Check which wash has the larges limiting volume range
        MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_WASHPOS, minVolWash, maxVolWash, 1)
        ' Separate variables hold the Regen volume range. They are then narrowed to the overlap
        ' with the Washpos range, just as in the high-viscosity part above.
        MethodManager.Instance.CmdIfcReader.GetVolRange(_MDL_REGEN, volrangemin_noHigh, volrangemax_noHigh, 2)
        ' Find out which limiting range
        If minVolWash > volrangemin_noHigh Then
            volrangemin_noHigh = minVolWash
        End If
        If maxVolWash < volrangemax_noHigh Then
            volrangemax_noHigh = maxVolWash
        End If

        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME), Integer) < volrangemin_noHigh Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_REGVOLUME) = volrangemin_noHigh
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME), Integer) > volrangemax_noHigh Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME) = volrangemax_noHigh
        End If

        ' Calculate maximum (rest of) contact time from the two minimum values (regeneration volume and flow rate)
        minFlow = CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_FLOW_RATE), Integer)
        maxContactTime = CType(Math.Floor((CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_REGVOLUME), Integer) * 60) / minFlow), Integer)
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer) > maxContactTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = maxContactTime
        End If

        MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", startTime, stabilizationTime)
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer) < startTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = startTime
        End If
        If CType(regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer) > stabilizationTime Then
            regenerationConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = stabilizationTime
        End If

    End Sub

    ''' <summary>
    ''' Rechecks the flow path whenever the detection setup changes, so a path the new mode does not
    ''' offer is replaced.
    ''' </summary>
    Private Sub _detectionadapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
        SetFlowPath()
    End Sub
#End Region

End Class
