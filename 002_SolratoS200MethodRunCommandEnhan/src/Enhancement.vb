' Describes one injection step of a run method that uses an enhancement solution. It keeps the
' step's settings as named data classifier objects in the base command, checks them against
' configured and hardware limits, saves and loads three on/off flags as XML, and emits the
' method-language text for the step. Initialize narrows the configuration limits, then builds the
' fields that always exist: solution, position, volume, overfill, contact time, flow rate, flow
' path and dissociation time. It then adds the optional predip, extra wash and stabilization sets
' that the settings switch on. Toggling Predip, useExtraWash or useStabilizationPeriod later adds
' or removes the matching set, so code that reads an optional field must first check its flag.
' Derived values such as the injected volume are computed per cycle from flow and contact time,
' and the detection adapter's mode decides which flow paths are valid.
Imports System.Xml
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.ConfigurationManagement
Imports Solrato.MessageManagement
Imports System.Windows

''' <summary>
''' Derives from BaseCommand, which holds the data classifier objects by key and raises the Added,
''' Removed and Changed events handled further down; the lookups in this class go through that
''' store.
''' </summary>
Public Class Enhancement
    Inherits BaseCommand

#Region "Member variables"

    ''' <summary>
    ''' Backing flag for useStabilizationPeriod; while True the stabilization period field exists in
    ''' the base store and while False it has been removed, so members guard reads of that field
    ''' with this flag.
    ''' </summary>
    Private _useStabilizationPeriod As Boolean
    ''' <summary>
    ''' Backing flag for useExtraWash; it mirrors whether the four extra wash objects (solution,
    ''' position, volume, overfill) are present in the base store.
    ''' </summary>
    Private _useExtraWash As Boolean
    ''' <summary>
    ''' Backing flag for Predip; it mirrors whether the three predip objects (solution, position,
    ''' volume) are present in the base store.
    ''' </summary>
    Private _usePredip As Boolean


    ''' <summary>
    ''' Declared WithEvents so the DetectionChanged handler at the end of the class fires. It is
    ''' assigned in Initialize and must be set before SetFlowPath, GetCurrentFlowPathValues or
    ''' GetFlowPathMDLCode run, as each reads it without a Nothing check.
    ''' </summary>
    Private WithEvents _detectionAdapter As DetectionAdapter


#End Region

#Region "Constants"

#Region "Constants Dynamic Data Names"
    Private Const _COMMAND_NAME As String = "enh"

    ''' <summary>
    ''' Keys under which each value is stored in the base command's data classifier store. The same
    ''' string goes into the descriptor and into Get, Add and RemoveDataClassifierObject, so a key
    ''' must not be renamed in one place only.
    ''' </summary>
    Private Const _DYN_DATA_SOLUTION_NAME As String = "enh_solution"
    Private Const _DYN_DATA_POS As String = "enh_pos"
    Private Const _DYN_DATA_VOL As String = "enh_volume"
    Private Const _DYN_DATA_OVERFILL As String = "enh_overfill"
    Private Const _DYN_DATA_FLOW_RATE As String = "enh_flow_rate"
    Private Const _DYN_DATA_FLOW_PATH As String = "enhflow_path"
    Private Const _DYN_DATA_CONTACT_TIME As String = "enh_cont_time"
    Private Const _DYN_DATA_STABILIZATION_PERIOD As String = "enh_stab"
    Private Const _DYN_DATA_EXTRA_WASH_W_SOLUTION As String = "enh_wash_sol"
    Private Const _DYN_DATA_EXTRA_WASH_POS As String = "enh_wash_pos"
    Private Const _DYN_DATA_EXTRA_WASH_VOLUME As String = "enh_extra_wash_vol"
    Private Const _DYN_DATA_PREDIP_SOLUTION As String = "enh_predip_solution"
    Private Const _DYN_DATA_EXTRA_WASH_OVERFILL As String = "enh_extra_Wash_Ove"
    Private Const _DYN_DATA_PREDIP_POSITION As String = "enh_predip_pos"
    Private Const _DYN_DATA_PREDIP_VOLUME As String = "enh_predip_vol"
    ''' <summary>
    ''' The dissociation time is kept as a fixed field, while the end-time key holds system data
    ''' that GetCalculatedSystemDataValues fills with contact time plus dissociation time.
    ''' </summary>
    Private Const _DYN_DATA_DISSOCIATION_TIME As String = "enh_diss"
    Private Const _DYN_DATA_RPT_DISSOCIATION_END_TIME As String = "enh_end_diss"

#End Region

#Region "Parameter constraint constants"

    ''' <summary>
    ''' Keys into EnhancementConfiguration.Instance.Constraints; AdjustConfigurationLimits narrows
    ''' these entries before CreateDynamicData reads them into range values.
    ''' </summary>
    Private Const _CONSTRAINT_MIN_CONTACT_TIME As String = "minContactTime"
    Private Const _CONSTRAINT_MAX_CONTACT_TIME As String = "maxContactTime"
    Private Const _CONSTRAINT_MIN_STABILIZATION_PERIOD As String = "minStabilizationPeriod"
    Private Const _CONSTRAINT_MAX_STABILIZATION_PERIOD As String = "maxStabilizationPeriod"
    Private Const _CONSTRAINT_MIN_VOLUME As String = "minVolume"
    Private Const _CONSTRAINT_MAX_VOLUME As String = "maxVolume"
    Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
    Private Const _CONSTRAINT_MAX_FLOw As String = "maxFlow"
#End Region


#Region "Default value constants"

    ''' <summary>
    ''' Keys into EnhancementConfiguration.Instance.Settings that hold the initial values; the three
    ''' use flags among them are compared with Yes, ignoring case, in CreateDynamicData.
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
#End Region

#Region "Field Text Constants"

    ''' <summary>
    ''' Field labels passed to CreateFieldData; GetCommandDetails prints them back through each
    ''' field's UiText.
    ''' </summary>
    Private Const _TEXT_SOLUTION As String = "Enhancement solution"
    Private Const _TEXT_CONTACT_TIME As String = "Contact time (s)"
    Private Const _TEXT_STABILIZATION_PERIOD As String = "Stabilization period (s)"
    Private Const _TEXT_EXTRA_WASH_SOLUTION As String = "Extra wash solution"
    Private Const _TEXT_PREDIP_IN_ENHANCEMENT_SOLUTION As String = "Predip"
    Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
    Private Const _TEXT_FLOW_PATH As String = "Flow path"
    Private Const _TEXT_DISSOCIATION_TIME As String = "Dissociation time (s)"
    ''' <summary>
    ''' The settings flags are compared case-insensitively with Yes, and any other value, an empty
    ''' one included, leaves the option off.
    ''' </summary>
    Private Const _USED_YES As String = "Yes"
    Private Const _USED_NO As String = "No"

#End Region

#Region "Command and config section constants"

    ''' <summary>
    ''' Section path passed to ConfigurationManager in Initialize.
    ''' </summary>
    Private Const ENHANCEMENT_CONFIGURATION_SECTION_NAME As String = "commandEnhancement/enhancementConfiguration"
    ''' <summary>
    ''' Element names written by SaveCommandSpecificData and read back by LoadCommandSpecificData.
    ''' Both sides use these constants, so the spelling must be kept as it stands or elements
    ''' already stored under it will not be found on load.
    ''' </summary>
    Private Const _COMMAND_PREDIP_ATTRIBUTE_NAME As String = "predip"
    Private Const _COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME As String = "useStablizationPeriod"
    Private Const _COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME As String = "useExtraWash"


#End Region

#Region "Verify Constants"

    ''' <summary>
    ''' Message keys looked up in the verifyMessages section through MessageManager; each verify
    ''' path formats them with GuiName and the offending value as arguments.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_SOLUTION As String = "InvalidSolution"
    Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
    Private Const _VERIFY_MESSAGE_CONTACT_TIME As String = "InvalidContactTime"
    Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
    Private Const _VERIFY_MESSAGE_STABILZATION_PERIOD As String = "InvalidStabilizationPeriod"
    Private Const _VERIFY_MESSAGE_EXTRAWASH_SOLUTION As String = "InvalidExtraWashSolution"
    Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"
    Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"

    ''' <summary>
    ''' ValueDefinedInCommand is appended after a failure on a fixed, non-variable value and is
    ''' formatted with GuiName and the cycle name. InvalidVolumeWithFixedFlowRate heads the error
    ''' from the fixed-flow branch of the public VerifyVolume.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
    Private Const _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW As String = "InvalidVolumeWithFixedFlowRate"
    Private Const _VERIFY_MESSAGE_CONTACT_TIME_RANGE As String = "ContactTimeRange"

#End Region


    ''' <summary>
    ''' Shown in the details and summary text in place of a value whose field varies by cycle.
    ''' </summary>
    Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"
    Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "

#End Region

#Region "Enums"

    ''' <summary>
    ''' Integer codes accepted by GetFieldByEnum; each maps to one field key, and a code outside 0
    ''' to 4 yields Nothing.
    ''' </summary>
    Public Enum FieldDataType
        solution = 0
        flowRate = 1
        contactTime = 2
        extraWashWith = 3
        stabilizationPeriod = 4
    End Enum

#End Region


#Region "Delegates"
    ''' <summary>
    ''' The change notifications carry no arguments, so listeners re-read the properties. The flag
    ''' setters raise theirs only after the field set has been updated.
    ''' </summary>
    Public Delegate Sub SolutionNameChangedEventHandler()
    Public Event SolutionNameChanged As SolutionNameChangedEventHandler
    Public Delegate Sub ContactTimeChangedEventHandler()
    Public Event ContactTimeChanged As ContactTimeChangedEventHandler
    Public Delegate Sub UseStabilizationPeriodChangedEventHandler()
    Public Event UseStabilizationPeriodChanged As UseStabilizationPeriodChangedEventHandler
    Public Delegate Sub StabilizationPeriodChangedEventHandler()
    Public Event StabilizationPeriodChanged As StabilizationPeriodChangedEventHandler
    Public Delegate Sub PredipChangedEventHandler()
    Public Event PredipChanged As PredipChangedEventHandler
    Public Delegate Sub FlowRateChangedEventHandler()
    Public Event FlowRateChanged As FlowRateChangedEventHandler
    Public Delegate Sub VariableStatusChangedEventHandler()
    Public Event VariableStatusChanged As VariableStatusChangedEventHandler
    Public Delegate Sub UseExtraWashChangedEventHandler()
    Public Event UseExtraWashChanged As UseExtraWashChangedEventHandler
    Public Delegate Sub ExtraWashAfterInjectionChangedEventHandler()
    Public Event ExtraWashAfterInjectionChanged As ExtraWashAfterInjectionChangedEventHandler
    Public Delegate Sub FlowPathChangedEventHandler()
    Public Event FlowPathChanged As FlowPathChangedEventHandler

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Builds no fields; they are created in Initialize, so the data-backed properties can only be
    ''' used after Initialize has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Setting the flag updates the field set first and then raises UseStabilizationPeriodChanged
    ''' and VariableStatusChanged, so handlers already see the field added or removed. Turning it
    ''' off discards the stored period, and turning it back on recreates the field from the default
    ''' setting.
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
    ''' Works like useStabilizationPeriod but for the four extra wash objects. Off removes all four;
    ''' on creates them only if the solution field is missing, so a second True keeps the chosen
    ''' wash solution.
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
    ''' Raises only PredipChanged, not VariableStatusChanged. Unlike the other two flags, every True
    ''' assignment runs UpdatePredipFields, which creates the three predip objects without first
    ''' checking whether they exist.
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
    ''' Reads and writes the StringValue inside the solution field. The field is created in
    ''' CreateDynamicData and never removed, so it is present after Initialize; the setter raises no
    ''' change event.
    ''' </summary>
    Public Property EnhancementSolution() As String
        Get
            Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal Value As String)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Contact time in seconds, kept in an IntegerRangeValue whose limits come from the narrowed
    ''' constraints. The setter does no checking of its own; any range handling lies in
    ''' IntegerRangeValue.
    ''' </summary>
    Public Property contactTime() As Integer
        Get
            Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent ContactTimeChanged()
        End Set
    End Property

    ''' <summary>
    ''' When the stabilization period is off, the getter skips the Return and yields the Integer
    ''' default 0. The setter has no such guard and needs the field to exist, so
    ''' useStabilizationPeriod must be True before assigning.
    ''' </summary>
    Public Property stabilizationPeriod() As Integer
        Get
            If _useStabilizationPeriod Then
                Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
            End If
        End Get
        Set(ByVal Value As Integer)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent StabilizationPeriodChanged()
        End Set
    End Property

    ''' <summary>
    ''' Flow rate in µl/min. Together with contact time it sets the injected volume as contactTime *
    ''' flowRate / 60.
    ''' </summary>
    Public Property flowRate() As Integer
        Get
            Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent FlowRateChanged()
        End Set
    End Property

    ''' <summary>
    ''' Holds the chosen flow path name, such as -, First, Both or 1,2,3,4, depending on the
    ''' detection mode; GetFlowPathMDLCode turns it into channel numbers.
    ''' </summary>
    Public Property FlowPath() As String
        Get
            Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal Value As String)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value = Value
            RaiseEvent FlowPathChanged()
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when extra wash is off instead of touching the removed field. The
    ''' setter has no guard, so useExtraWash must be True first.
    ''' </summary>
    Public Property ExtraWash() As String
        Get
            If useExtraWash Then
                Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value = Value
        End Set
    End Property

    ''' <summary>
    ''' These Is...Variable properties treat a Nothing lookup as not variable. Callers can therefore
    ''' query them before the field exists or while an optional field is switched off.
    ''' </summary>
    Public ReadOnly Property IsSolutionVariable() As Boolean
        Get
            Dim data As DataClassifierBase = MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Public ReadOnly Property IsContactTimeVariable() As Boolean
        Get
            Dim data As DataClassifierBase = MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Public ReadOnly Property IsStabilizationPeriodVariable() As Boolean
        Get
            Dim data As DataClassifierBase = MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Public ReadOnly Property IsFlowRateVariable() As Boolean
        Get
            Dim data As DataClassifierBase = MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsExtraWashVariable() As Boolean
        Get
            Dim data As DataClassifierBase = MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            If data Is Nothing Then
                Return False
            Else
                Return CType(data, FieldData).IsVariable
            End If
        End Get
    End Property

#End Region

#Region "Private Methods"

    '-----------------------------------------------------------------------------------------------------------
    'CreateInternalDataPlaceholders - Create placeholders for all internal data
    '-----------------------------------------------------------------------------------------------------------
    Private Sub CreateInternalDataPlaceholders()
        ' Delegates to CreateDynamicData. Initialize calls it after Id and the configuration
        ' limits are set, because every descriptor takes Id and the range values read the
        ' constraints.
        CreateDynamicData()
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    'CreateDynamicData - Public dynamic data
    '-----------------------------------------------------------------------------------------------------------
    Private Sub CreateDynamicData()
        ' The solution field is created first because its Id is passed into the position, volume
        ' and overfill descriptors, which ties those three objects to the solution.
        Dim dynamicDataDescriptor As DynamicDataDescriptor

        Dim constraints As KeyValueList = EnhancementConfiguration.Instance.Constraints
        Dim settings As KeyValueList = EnhancementConfiguration.Instance.Settings

        ' Enhancement solution
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_SOLUTION_NAME, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Solution, _
                                                          False, _
                                                          Nothing, 1, "", True, Nothing, SolutionType.Enhancement)

        Dim dataValue As ValueBase = New StringValue

        CType(dataValue, StringValue).Value = CType(settings.ItemValue(_SETTINGS_SOLUTION), String)
        Dim solutionId As String = CreateFieldData(dynamicDataDescriptor, _
                                                   dataValue, _
                                                   MyBase.Name, _
                                                   False, _
                                                   _TEXT_SOLUTION, _
                                                   FieldDataVisibility.RunSetup).Id


        ' Enhancement position
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_POS, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Position, _
                                                          False, _
                                                          Nothing, 1, "", True, solutionId, SolutionType.NotASolution)

        ' Position starts without a value and is created as variable system data, so GetParamCode
        ' and GetTemplateCode emit its identifier.
        dataValue = New PositionValue()
        CreateSystemData(dynamicDataDescriptor, dataValue, True)

        ' Enhancement volume
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_VOL, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Volume, _
                                                          False, _
                                                          Nothing, 1, "", True, solutionId, SolutionType.NotASolution)

        ' Volume is never entered directly; it is computed from flow and contact time and checked
        ' against this range, so only the limits are set here.
        dataValue = New IntegerRangeValue()
        CType(dataValue, IntegerRangeValue).Min = CType(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
        CType(dataValue, IntegerRangeValue).Max = CType(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
        CreateSystemData(dynamicDataDescriptor, dataValue, True)

        ' Enhancement overfill volume
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_OVERFILL, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Overfill, _
                                                          False, _
                                                          Nothing, 1, "", True, solutionId, SolutionType.NotASolution)

        ' Overfill starts from the Inject command's overfill with argument 2.
        ' GetCalculatedSystemDataValues recomputes it per cycle and adds the argument-1 overfill
        ' when predip is off.
        dataValue = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2))
        CreateSystemData(dynamicDataDescriptor, dataValue, True)

        ' Contact time
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_CONTACT_TIME, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Generic, _
                                                          False, _
                                                          Nothing, 1, "", True, Nothing, SolutionType.NotASolution)

        ' Contact time starts at the default setting and carries the narrowed limits; the
        ' constructor takes the value first, then the minimum, then the maximum.
        dataValue = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_CONTACT_TIME)), _
                                          CInt(constraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME)), _
                                          CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)))
        CreateFieldData(dynamicDataDescriptor, dataValue, MyBase.Name, False, _TEXT_CONTACT_TIME, _
                        FieldDataVisibility.RunSetup)

        ' Contact flow
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_FLOW_RATE, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Generic, _
                                                         False, _
                                                         Nothing, 1, "", True, Nothing, SolutionType.NotASolution)

        ' Flow rate follows the same default, minimum, maximum pattern, and its limits were
        ' already clipped to the hardware flow range by AdjustConfigurationLimits.
        dataValue = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_FLOW)), _
                                          CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)), _
                                          CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOw)))
        CreateFieldData(dynamicDataDescriptor, dataValue, MyBase.Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.RunSetup)

        ' Flow path
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_FLOW_PATH, _
                                                          DynamicDataVaries.MayNotVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Generic, _
                                                        False, _
                                                        Nothing, 1, "", True, Nothing, SolutionType.NotASolution)
        ' Flow path starts empty and is MayNotVary, so GetFields leaves it out. Initialize calls
        ' SetFlowPath right after this method, which replaces the empty value unless the detection
        ' mode's valid paths include it.
        dataValue = New StringValue()
        CreateFieldData(dynamicDataDescriptor, dataValue, MyBase.Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.RunSetup)

        'Predip
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_PREDIP)), _USED_YES, True) = 0 Then
            ' The three optional sets are switched by setting the backing flag and calling the
            ' update method directly rather than through the properties, so no change events fire
            ' while the command is being built. The comparison with Yes ignores case.
            _usePredip = True
            UpdatePredipFields(True)
        Else
            _usePredip = False
            UpdatePredipFields(False)
        End If

        'Extra wash
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_EXTRA_WASH)), _USED_YES, True) = 0 Then
            _useExtraWash = True
            UpdateExtraWashField(True)
        Else
            _useExtraWash = False
            UpdateExtraWashField(False)
        End If

        'Stabilization period
        If String.Compare(CStr(settings.ItemValue(_SETTINGS_USE_STABILIZATION_PERIOD)), _USED_YES, True) = 0 Then
            _useStabilizationPeriod = True
            UpdateStabilizationPeriodField(True)
        Else
            _useStabilizationPeriod = False
            UpdateStabilizationPeriodField(False)
        End If

        'Dissociation time
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_DISSOCIATION_TIME, _
                                                          DynamicDataVaries.MayNotVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Generic, _
                                                        False, _
                                                        Nothing, 1, "", True, Nothing, SolutionType.NotASolution)
        ' Dissociation time is a MayNotVary field built from the default setting alone, with no
        ' limits. It is later added to the contact time to give the dissociation end time.
        dataValue = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_DISSOCIATION_TIME)))
        CreateFieldData(dynamicDataDescriptor, dataValue, MyBase.Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.RunSetup)

        dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                          DynamicDataOwnerType.Command, _
                                                          _DYN_DATA_RPT_DISSOCIATION_END_TIME, _
                                                          DynamicDataVaries.CanVary, _
                                                          DynamicDataScope.internal, _
                                                          DynamicDataType.Generic, _
                                                        False, _
                                                        Nothing, 1, "", True, Nothing, SolutionType.NotASolution)
        ' The end-time holder is variable system data with no value; GetCalculatedSystemDataValues
        ' supplies its content per cycle.
        dataValue = New IntegerRangeValue()
        CreateSystemData(dynamicDataDescriptor, dataValue, True)

    End Sub
    ''' <summary>
    ''' Wraps a value in FieldData, sets its variable status, label and visibility, and registers it
    ''' under the descriptor's Name, which is one of the key constants. The returned object gives
    ''' callers its Id for linking dependent descriptors.
    ''' </summary>
    Private Function CreateFieldData(ByVal dynamicDataObject As DynamicDataDescriptor, _
                                     ByVal value As ValueBase, _
                                     ByVal ownerUiText As String, _
                                     ByVal isVariable As Boolean, _
                                     ByVal fieldUiText As String, _
                                     ByVal visibility As FieldDataVisibility) As FieldData
        Dim fieldData As FieldData

        fieldData = New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)
        fieldData.IsVariable = isVariable
        fieldData.UiText = fieldUiText
        fieldData.Visibility = visibility
        MyBase.AddDataClassifierObject(fieldData.DynamicDataDescriptor.Name, fieldData)
        Return fieldData
    End Function

    ''' <summary>
    ''' Registers system data the same way, without a label or visibility; every call in this class
    ''' passes True for isVariable.
    ''' </summary>
    Private Function CreateSystemData(ByVal dynamicDataObject As DynamicDataDescriptor, _
                                           ByVal value As ValueBase, _
                                           ByVal isVariable As Boolean) As SystemData
        Dim d As SystemData

        d = New SystemData(dynamicDataObject, value)
        d.IsVariable = isVariable
        MyBase.AddDataClassifierObject(d.DynamicDataDescriptor.Name, d)
        Return d
    End Function

    ''' <summary>
    ''' Removal is unconditional, but the field is added only when it is missing. Repeated True
    ''' calls therefore keep the current period, while a False in between throws it away, and the
    ''' next True restores the settings default within the stabilization constraints.
    ''' </summary>
    Private Sub UpdateStabilizationPeriodField(ByVal includeStabilizationPeriod As Boolean)
        Dim cycleData As FieldData
        Dim valueData As ValueBase
        Dim dynamicDataDescriptor As DynamicDataDescriptor
        Dim constraints As KeyValueList = EnhancementConfiguration.Instance.Constraints
        Dim settings As KeyValueList = EnhancementConfiguration.Instance.Settings

        If Not includeStabilizationPeriod Then
            MyBase.RemoveDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
        Else
            If Not MyBase.DataClassifierObjectExists(_DYN_DATA_STABILIZATION_PERIOD) Then
                'Add stabilization period
                dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                                  DynamicDataOwnerType.Command, _
                                                                  _DYN_DATA_STABILIZATION_PERIOD, _
                                                                  DynamicDataVaries.CanVary, _
                                                                  DynamicDataScope.internal, _
                                                                  DynamicDataType.Generic, _
                                                                  False, _
                                                                  Nothing, 3, "", True, Nothing, SolutionType.NotASolution)
                valueData = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_STABILIZATION_PERIOD)), _
                                                  CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)), _
                                                  CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)))
                cycleData = CreateFieldData(dynamicDataDescriptor, _
                                            valueData, _
                                            MyBase.Name, _
                                            False, _
                                            _TEXT_STABILIZATION_PERIOD, _
                                             FieldDataVisibility.RunSetup)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Extra wash is a linked set of four objects: the solution field plus position, volume and
    ''' overfill system data that point to the solution's Id. All four are removed together, and the
    ''' set is built only when the solution field is missing.
    ''' </summary>
    Private Sub UpdateExtraWashField(ByVal includeExtraWash As Boolean)
        Dim dynamicDataDescriptor As DynamicDataDescriptor
        Dim valueData As ValueBase
        Dim constraints As KeyValueList = EnhancementConfiguration.Instance.Constraints
        Dim settings As KeyValueList = EnhancementConfiguration.Instance.Settings
        Dim extraWashWithSolutionDataClassifierId As String

        If Not includeExtraWash Then
            MyBase.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            MyBase.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS)
            MyBase.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME)
            MyBase.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL)
        Else
            If Not MyBase.DataClassifierObjectExists(_DYN_DATA_EXTRA_WASH_W_SOLUTION) Then

                dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                                  DynamicDataOwnerType.Command, _
                                                                  _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
                                                                  DynamicDataVaries.CanVary, _
                                                                  DynamicDataScope.internal, _
                                                                  DynamicDataType.Solution, _
                                                                  False, _
                                                                  Nothing, 3, "", True, Nothing, SolutionType.Wash)

                valueData = New StringValue()
                CType(valueData, StringValue).Value = CStr(settings.ItemValue(_SETTINGS_EXTRA_WASH_SOLUTION))
                extraWashWithSolutionDataClassifierId = CreateFieldData(dynamicDataDescriptor, _
                                                                              valueData, _
                                                                              MyBase.Name, _
                                                                              False, _
                                                                              _TEXT_EXTRA_WASH_SOLUTION, _
                                                                              FieldDataVisibility.RunSetup).Id


                dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                        DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_EXTRA_WASH_POS, _
                                                        DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, _
                                                        DynamicDataType.Position, _
                                                        False, _
                                                        Nothing, 3, "", True, extraWashWithSolutionDataClassifierId, SolutionType.NotASolution)
                valueData = New PositionValue()
                CreateSystemData(dynamicDataDescriptor, valueData, True)

                dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                        DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_EXTRA_WASH_VOLUME, _
                                                         DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, _
                                                        DynamicDataType.Volume, _
                                                        False, _
                                                         Nothing, 3, "", True, extraWashWithSolutionDataClassifierId, SolutionType.NotASolution)

                ' Extra wash volume gets a default range with no limits set.
                ' GetCalculatedSystemDataValues stores 0 for it, and the WashPos text in
                ' GenerateMDLCode uses the main volume identifier instead.
                valueData = New IntegerRangeValue()
                CreateSystemData(dynamicDataDescriptor, valueData, True)

                dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                       DynamicDataOwnerType.Command, _
                                                       _DYN_DATA_EXTRA_WASH_OVERFILL, _
                                                       DynamicDataVaries.CanVary, _
                                                       DynamicDataScope.internal, _
                                                       DynamicDataType.Overfill, _
                                                       False, _
                                                       Nothing, 3, "", True, extraWashWithSolutionDataClassifierId, SolutionType.NotASolution)

                ' Extra wash overfill comes from the Washpos command's overfill with argument 1,
                ' the same call GetCalculatedSystemDataValues makes per cycle.
                valueData = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1))
                CreateSystemData(dynamicDataDescriptor, valueData, True)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Predip builds a solution, a position and a volume, with position and volume linked to the
    ''' predip solution's Id. The solution is system data holding an empty string, not a user field;
    ''' its name is filled per cycle as the enhancement solution plus (predip).
    ''' </summary>
    Private Sub UpdatePredipFields(ByVal includePredip As Boolean)
        Dim dynamicDataDescriptor As DynamicDataDescriptor
        Dim valueData As ValueBase
        Dim constraints As KeyValueList = EnhancementConfiguration.Instance.Constraints
        Dim settings As KeyValueList = EnhancementConfiguration.Instance.Settings

        If Not includePredip Then
            MyBase.RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION)
            MyBase.RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION)
            MyBase.RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME)
        Else
            dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_PREDIP_SOLUTION, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Solution, _
                                                              False, _
                                                              Nothing, 2, "", True, Nothing, SolutionType.Regeneration)
            valueData = New StringValue()
            Dim predipID As String = CreateSystemData(dynamicDataDescriptor, valueData, True).Id

            dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_PREDIP_POSITION, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Position, _
                                                              False, _
                                                              Nothing, 2, "", True, predipID, SolutionType.NotASolution)
            valueData = New PositionValue()
            CreateSystemData(dynamicDataDescriptor, valueData, True)

            dynamicDataDescriptor = New DynamicDataDescriptor(Id, _
                                                              DynamicDataOwnerType.Command, _
                                                              _DYN_DATA_PREDIP_VOLUME, _
                                                              DynamicDataVaries.CanVary, _
                                                              DynamicDataScope.internal, _
                                                              DynamicDataType.Volume, _
                                                              False, _
                                                              Nothing, 2, "", True, predipID, SolutionType.NotASolution)
            ' The predip volume range spans all of Int32, so the range sets no practical limit on
            ' the calculated predip volume.
            valueData = New IntegerRangeValue()
            CType(valueData, IntegerRangeValue).Min = Int32.MinValue
            CType(valueData, IntegerRangeValue).Max = Int32.MaxValue
            CreateSystemData(dynamicDataDescriptor, valueData, True)
        End If
    End Sub

    Protected Sub DataClassifierObjectAdded(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectAddedEvent

    End Sub

    Protected Sub DataClassifierObjectRemoved(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectRemovedEvent

    End Sub

    Protected Sub DataClassifierObjectChanged(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectChangedEvent
        '-----------------------------------------------------------------------------------------------------------------
        'DataClassifierObjectChanged when a DataClassifierBase changes
        '
        'Variable status changed event will write back the value to the 'enhancement control' and change 
        'enable status for controls
        '-----------------------------------------------------------------------------------------------------------------
        RaiseEvent VariableStatusChanged()
    End Sub

    ''' <summary>
    ''' Lists the two parts a cycle can refer to: the injection itself, with an empty suffix, and
    ''' the dissociation time. GenerateMDLCode looks up each suffix by key, and GetRefereableParts
    ''' builds public keys from the values.
    ''' </summary>
    Private Function RefereableParts() As KeyValueList
        Dim parts As KeyValueList

        parts = New KeyValueList()
        parts.Add("INJECT", "")
        parts.Add("DISSTIME", " - Dissociation Time")
        Return parts
    End Function

    ''' <summary>
    ''' Gives Name_NameIdentifier, the label placed in the INJECTID text; GetKeyWords builds its
    ''' keyword from the same two parts.
    ''' </summary>
    Private Function GetIdentifierForMethod() As String
        Return MyBase.Name & "_" & CType(MyBase.NameIdentifier, String)
    End Function

#End Region


#Region "Private Methods - IbmInterface implementation"
    ''' <summary>
    ''' Each flag element must hold exactly True or False as Boolean.TrueString and FalseString
    ''' write them, matched with case, and any other text throws ModelException. A missing element
    ''' makes SelectSingleNode return Nothing, so reading InnerText throws. The flags are set
    ''' through the properties, so the optional field sets are rebuilt and change events fire.
    ''' </summary>
    Private Sub LoadCommandSpecificData(ByVal node As XmlNode)
        Dim specNode As XmlNode

        specNode = node.SelectSingleNode(_COMMAND_PREDIP_ATTRIBUTE_NAME)
        If specNode.InnerText.Equals(Boolean.TrueString) Then
            Predip = True
        ElseIf specNode.InnerText.Equals(Boolean.FalseString) Then
            Predip = False
        Else
            Throw New ModelException("Unknown usePredip setting: " & specNode.InnerText)
        End If

        specNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If specNode.InnerText.Equals(Boolean.TrueString) Then
            useExtraWash = True
        ElseIf specNode.InnerText.Equals(Boolean.FalseString) Then
            useExtraWash = False
        Else
            Throw New ModelException("Unknown useExtraWash setting: " & specNode.InnerText)
        End If

        specNode = node.SelectSingleNode(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If specNode.InnerText.Equals(Boolean.TrueString) Then
            useStabilizationPeriod = True
        ElseIf specNode.InnerText.Equals(Boolean.FalseString) Then
            useStabilizationPeriod = False
        Else
            Throw New ModelException("Unknown useStabilizationPeriod setting: " & specNode.InnerText)
        End If
    End Sub

    ''' <summary>
    ''' Writes the three flags as child elements in the order predip, extra wash, stabilization,
    ''' using the exact strings LoadCommandSpecificData accepts. It reads the backing fields, so no
    ''' events fire.
    ''' </summary>
    Private Sub SaveCommandSpecificData(ByVal method As XmlDocument, ByVal node As XmlNode)
        'Predip
        Dim nodeElement As XmlElement

        nodeElement = method.CreateElement(_COMMAND_PREDIP_ATTRIBUTE_NAME)
        If _usePredip Then
            nodeElement.InnerText = Boolean.TrueString
        Else
            nodeElement.InnerText = Boolean.FalseString
        End If
        node.AppendChild(nodeElement)

        'Extra wash
        nodeElement = method.CreateElement(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If _useExtraWash Then
            nodeElement.InnerText = Boolean.TrueString
        Else
            nodeElement.InnerText = Boolean.FalseString
        End If
        node.AppendChild(nodeElement)

        'Stabilization period
        nodeElement = method.CreateElement(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If _useStabilizationPeriod Then
            nodeElement.InnerText = Boolean.TrueString
        Else
            nodeElement.InnerText = Boolean.FalseString
        End If
        node.AppendChild(nodeElement)

    End Sub

    ''' <summary>
    ''' Adds up the 0 or 1 returned by each check and returns True only when the sum is zero. Every
    ''' failing check appends its own text to message, so all problems are reported in one pass
    ''' instead of stopping at the first.
    ''' </summary>
    Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Boolean
        Dim result As Integer = 0

        result += VerifyFieldData(runMode, _DYN_DATA_SOLUTION_NAME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, fieldList, methodValues, userDefinedVariables, message)

        Dim resultBeforeContactTime As Integer = result
        result += VerifyFieldData(runMode, _DYN_DATA_CONTACT_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)

        Dim contactTimeFailed, flowRateFailed As Boolean
        ' resultBeforeContactTime holds the count from before the contact-time check, so a change means
        ' contact time failed. resultBeforeFlowRate does the same for the flow rate.
        If resultBeforeContactTime <> result Then
            contactTimeFailed = True
        End If
        Dim resultBeforeFlowRate As Integer = result

        result += VerifyFieldData(runMode, _DYN_DATA_FLOW_RATE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, fieldList, methodValues, userDefinedVariables, message)
        If resultBeforeFlowRate <> result Then
            flowRateFailed = True
        End If

        result += VerifyFlowPath(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, fieldList, methodValues, userDefinedVariables, message)


        ' Volume is derived from contact time and flow rate, so it is checked only when both of
        ' them passed; a bad input then shows up once, not again as a volume error. For example,
        ' 120 s at 30 µl/min gives 60 µl, which is then checked against the volume range.
        If Not contactTimeFailed And Not flowRateFailed Then
            result += VerifyVolume(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, fieldList, methodValues, userDefinedVariables, message)
        End If

        ' Optional fields are checked only while their flag is on, because VerifyFieldData reads
        ' the field without checking that it exists.
        If useStabilizationPeriod Then
            result += VerifyFieldData(runMode, _DYN_DATA_STABILIZATION_PERIOD, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, fieldList, methodValues, userDefinedVariables, message)
        End If

        If useExtraWash Then
            result += VerifyFieldData(runMode, _DYN_DATA_EXTRA_WASH_W_SOLUTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
        End If

        If result > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' A field is checked when it is not in userDefinedVariables or when unconditionalVerification
    ''' is set. A variable field is checked against its per-cycle value in fieldList, found by the
    ''' field's Id, or against Nothing when no list is given; a fixed field is checked with its
    ''' stored value. Returns 1 on failure and 0 otherwise, so the results can be summed.
    ''' </summary>
    Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, ByVal dynamicData As String, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Integer
        Dim result As Boolean = True

        If (Not IsFieldUserDefined(userDefinedVariables, dynamicData)) Or unconditionalVerification Then
            Dim field As FieldData = CType(GetDataClassifierObject(dynamicData), FieldData)
            If field.IsVariable Then
                If fieldList Is Nothing Then
                    If Not VerifyValue(field, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then
                        result = False
                    End If
                Else
                    'We have some values to use instead of the ones set in the method
                    If Not VerifyValue(field, optionalMessageArgument, CStr(fieldList.ItemValue(field.Id)), messageSection, messageKey, message) Then
                        result = False
                    End If
                End If
            Else
                If Not VerifyValue(field, optionalMessageArgument, messageSection, messageKey, message) Then
                    result = False
                End If
            End If
        End If

        If result Then
            Return 0
        End If

        Return 1

    End Function


    ''' <summary>
    ''' Checks the field's own stored value. On failure it appends the formatted error, then the
    ''' value type's reason after a space, then the fixed-value note when the field is not variable,
    ''' and finally a newline, so several failures stay on separate lines.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempValue As New System.Text.StringBuilder
        Dim errorMsg As String
        Dim args() As String = {GuiName, field.Value.ToString, optionalMessageArgument}

        If Not field.Value.Verify(tempValue) Then
            VerifyValue = False

            errorMsg = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            message.Append(errorMsg)
            message.Append(" " & tempValue.ToString)

            If Not field.IsVariable And TypeOf field Is FieldData Then
                ' Add a warning that the value was defined in the method
                args = {GuiName, CycleReference.name}
                errorMsg = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(errorMsg)
            End If

            message.Append(System.Environment.NewLine)
        Else
            VerifyValue = True
        End If

    End Function


    ''' <summary>
    ''' Works like the overload above, but checks the given string from the cycle's field list
    ''' instead of the stored value, and quotes that string in the message.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal value As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempValue As New System.Text.StringBuilder
        Dim errorMsg As String
        Dim args() As String = {GuiName, value, optionalMessageArgument}

        If Not field.Value.Verify(value, tempValue) Then
            VerifyValue = False

            errorMsg = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            message.Append(errorMsg)
            message.Append(" " & tempValue.ToString)

            If Not field.IsVariable And TypeOf field Is FieldData Then
                ' Add a warning that the value was defined in the method
                args = {GuiName, CycleReference.name}
                errorMsg = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(errorMsg)
            End If
            message.Append(System.Environment.NewLine)
        Else
            VerifyValue = True
        End If

    End Function


    ''' <summary>
    ''' Recomputes the injected volume from flow and contact time and checks it against the range of
    ''' the volume system data. The check runs when neither contact time nor flow rate is
    ''' user-defined, or when unconditionalVerification is set. The failure text always ends with
    ''' the ValueDefinedInCommand note, whichever input was variable.
    ''' </summary>
    Private Function VerifyVolume(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Integer
        Dim tempValue As New System.Text.StringBuilder
        Dim errorMsg As String
        Dim args() As String
        Dim volume As Integer
        Dim contactTime As Integer
        Dim flow As Integer
        Dim field As FieldData
        Dim result As Boolean

        result = True
        tempValue.Length = 0

        If (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME) And Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_RATE)) Or unconditionalVerification Then
            field = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
            If field.IsVariable AndAlso fieldList IsNot Nothing Then
                ' For a variable field the value is taken from fieldList when one is given,
                ' otherwise the stored value is used. The string is converted to Integer implicitly.
                flow = CType(fieldList.ItemValue(field.Id), String)
            Else
                flow = Me.flowRate
            End If

            field = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
            If field.IsVariable AndAlso fieldList IsNot Nothing Then
                contactTime = CType(fieldList.ItemValue(field.Id), String)
            Else
                contactTime = Me.contactTime
            End If
            ' The product is divided with floating-point / and stored in an Integer, which rounds
            ' half to even: 25 s at 30 µl/min gives 12.5 and becomes 12, while 27 s gives 13.5 and
            ' becomes 14.
            volume = contactTime * flow / 60

            If Not CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value.Verify(volume, tempValue) Then

                ' Failure
                result = False
                args = {GuiName, CStr(volume)}

                errorMsg = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)

                errorMsg = errorMsg & " " & tempValue.ToString
                args = {GuiName, CycleReference.name}
                errorMsg = errorMsg & " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)

                message.Append(errorMsg)
                message.Append(System.Environment.NewLine)
            End If
        End If

        If result Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Sets whether a field varies by cycle. It returns quietly when the key is absent, for example
    ''' the stabilization period while that option is off.
    ''' </summary>
    Private Sub SetVariableStatus(ByVal fieldIdentifier As String, ByVal variable As Boolean)
        Dim dataClassifier As DataClassifierBase

        dataClassifier = GetDataClassifierObject(fieldIdentifier)

        If dataClassifier Is Nothing Then
            ' Called before data available
            Exit Sub
        End If
        CType(dataClassifier, FieldData).IsVariable = variable
    End Sub

    ''' <summary>
    ''' A Nothing collection means no field is user-defined. Otherwise the field's Id, not its key,
    ''' is looked up, so the field must exist when this is called.
    ''' </summary>
    Private Function IsFieldUserDefined(ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByVal dynamicData As String) As Boolean
        If userDefinedVariables Is Nothing Then
            Return False
        End If

        Return userDefinedVariables.Contains(MyBase.GetDataClassifierObject(dynamicData).Id)
    End Function

    ''' <summary>
    ''' Translates the chosen flow path into the channel string for the Flowpath text. Single mode
    ''' uses the DetectionSingle value as it is, Dual picks channels from the DetectionDual pair,
    ''' and Multi passes the selection through unchanged. Any other mode, selection or pair leaves
    ''' the result empty.
    ''' </summary>
    Private Function GetFlowPathMDLCode() As String
        Dim flowPathValue As String = ""

        Dim selectedFlowPath As String = CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

        Dim adapter As DetectionAdapter = Me._detectionAdapter
        Dim detectionMode As DataClassifierBase = adapter.GetDetectionValue("Detection")
        Dim availableFlowpaths As DataClassifierBase

        If detectionMode.Value.ToString.Equals("Single") Then
            availableFlowpaths = adapter.GetDetectionValue("DetectionSingle")
            flowPathValue = CType(availableFlowpaths.Value, StaticSetValue).Value
        ElseIf detectionMode.Value.ToString.Equals("Dual") Then
            availableFlowpaths = adapter.GetDetectionValue("DetectionDual")
            ' The pairs 1,2 and 2-1 are treated alike, as are 3,4 and 4-3. With the pair 3,4,
            ' First gives 3, Second gives 4 and Both gives 3,4.
            If selectedFlowPath.Equals("First") Then
                If CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("1,2") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowPathValue = "1"
                ElseIf CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("3,4") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowPathValue = "3"
                End If
            ElseIf selectedFlowPath.Equals("Second") Then
                If CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("1,2") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowPathValue = "2"
                ElseIf CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("3,4") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowPathValue = "4"
                End If
            ElseIf selectedFlowPath.Equals("Both") Then
                If CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("1,2") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowPathValue = "1,2"
                ElseIf CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("3,4") Or CType(availableFlowpaths.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowPathValue = "3,4"
                End If
            End If
        ElseIf detectionMode.Value.ToString.Equals("Multi") Then
            flowPathValue = selectedFlowPath
        End If
        Return flowPathValue
    End Function

    ''' <summary>
    ''' Leaves the flow path alone while it is valid for the current detection mode; otherwise it
    ''' resets it to the mode's default: - for Single, Both for Dual, 1,2,3,4 for Multi. The reset
    ''' goes through the FlowPath property and so raises FlowPathChanged, and an unknown mode leaves
    ''' the value untouched.
    ''' </summary>
    Private Sub SetFlowPath()
        Dim currentFlowPath As String = CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

        If Not GetCurrentFlowPathValues.Contains(currentFlowPath) Then
            Dim detectionMode As DataClassifierBase = Me._detectionAdapter.GetDetectionValue("Detection")
            If detectionMode.Value.ToString.Equals("Single") Then
                Me.FlowPath = "-"
            ElseIf detectionMode.Value.ToString.Equals("Dual") Then
                Me.FlowPath = "Both"
            ElseIf detectionMode.Value.ToString.Equals("Multi") Then
                Me.FlowPath = "1,2,3,4"
            End If
        End If
    End Sub
#End Region

#Region "Public Methods - IbmInterface implementation"

    ''' <summary>
    ''' Adds the configured report points to the cycle this command belongs to; AddReportPoints does
    ''' the work.
    ''' </summary>
    Public Overrides Sub CreatePredefinedReportPoints()
        AddReportPoints()
    End Sub

    ''' <summary>
    ''' Narrows the configuration constraints to what the instrument commands allow. Flow is clipped
    ''' to the hardware flow range, volume to the overlap of the Washpos and Inject ranges, maximum
    ''' contact time to what fits the maximum volume at minimum flow, and stabilization period to
    ''' the Wait time range. Each step only tightens a limit and never widens one.
    ''' </summary>
    Private Sub AdjustConfigurationLimits()
        Dim minFlow As Integer
        Dim maxFlow As Integer
        Dim minVol As Integer
        Dim maxVol As Integer
        Dim usedMinFlow As Integer
        Dim usedMaxContactTime As Integer

        Dim constraints As KeyValueList = EnhancementConfiguration.Instance.Constraints

        MethodManager.Instance.CmdIfcReader.GetFlowRange(minFlow, maxFlow)

        ' Hw less restrictive?
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < minFlow Then
            ' A configured minimum below the hardware minimum is raised to it; for example, a
            ' configured 1 µl/min with a hardware range of 5 to 100 becomes 5. The maximum is
            ' lowered the same way.
            constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = minFlow
        End If
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOw)) > maxFlow Then
            constraints.ItemValue(_CONSTRAINT_MAX_FLOw) = maxFlow
        End If

        ' Get min/max volume from washpos and inject commands. Narrow down config values if necessary.
        Dim washMinVol As Integer, washMaxVol As Integer
        MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", washMinVol, washMaxVol, 1)
        MethodManager.Instance.CmdIfcReader.GetVolRange("Inject", minVol, maxVol, 2)
        ' The usable volume range is the overlap of both commands' ranges: Washpos 10 to 500 and
        ' Inject 20 to 300 give 20 to 300.
        If washMinVol > minVol Then
            minVol = washMinVol
        End If
        If washMaxVol < maxVol Then
            maxVol = washMaxVol
        End If

        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)) < minVol Then
            constraints.ItemValue(_CONSTRAINT_MIN_VOLUME) = minVol
        End If
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) > maxVol Then
            constraints.ItemValue(_CONSTRAINT_MAX_VOLUME) = maxVol
        End If

        usedMinFlow = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
        ' usedMaxContactTime is the longest contact time whose volume still
        ' fits the maximum volume at the slowest flow. With a 200 µl maximum volume and a 10
        ' µl/min minimum flow it is Floor(200 * 60 / 10) = 1200 s, and the configured maximum
        ' contact time is cut down to that. The minimum flow must be above zero here, because a
        ' zero divisor gives an infinite Double that cannot be stored in an Integer.
        usedMaxContactTime = Math.Floor((CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / usedMinFlow)

        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > usedMaxContactTime Then
            constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = usedMaxContactTime
        End If

        ' minVol and maxVol are reused here to receive the Wait command's time range, which then
        ' bounds the stabilization period.
        MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", minVol, maxVol)

        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < minVol Then
            constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = minVol
        End If
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > maxVol Then
            constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = maxVol
        End If

    End Sub

    ''' <summary>
    ''' Maps a FieldDataType code to its stored object. A code outside the enum returns Nothing, and
    ''' an optional field that is switched off returns whatever the store gives for a missing key.
    ''' </summary>
    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
        Dim fieldType As FieldDataType
        Dim f As DataClassifierBase = Nothing

        fieldType = CType(enumType, FieldDataType)

        Select Case fieldType
            Case FieldDataType.solution
                f = MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
            Case FieldDataType.flowRate
                f = MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
            Case FieldDataType.contactTime
                f = MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            Case FieldDataType.extraWashWith
                f = MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            Case FieldDataType.stabilizationPeriod
                f = MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
        End Select

        Return f
    End Function

    ''' <summary>
    ''' Builds the step's method-language text as lines joined by NewLine, starting with a leading
    ''' newline. The order is Flow, INJECTID, Flowpath, the Inject text and the two report point
    ''' texts, then WashPos if extra wash is on and Wait -b if the stabilization period is on.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String
        Dim sMDLCode As String = ""
        Dim f As FieldData
        Dim _LF As String = System.Environment.NewLine
        Dim MDLCodeCycleEnd As String
        Dim MDLCodeEndInjection As String
        Dim volume As String, pos As String, flow As String, stab As String, postInstrPos As String, postInstrVol As String
        Dim contactTime As String
        Dim id_cmd As String
        Dim pdp As String
        Dim end_diss As String


        ' For a Name of X and a NameIdentifier of 2 this gives INJECTID "X_2".
        id_cmd = "INJECTID """ & GetIdentifierForMethod() & """"

        volume = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier
        pos = CType(MyBase.GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier

        ' A variable flow is written as its parameter identifier so each cycle substitutes its own
        ' value; a fixed flow is written as the number itself, for example Flow 30.
        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If f.IsVariable Then
            flow = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).ParameterIdentifier
        Else
            flow = CStr(flowRate)
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If f.IsVariable Then
            contactTime = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
        Else
            contactTime = CStr(Me.contactTime)
        End If

        ' Without predip the main position fills the predip slot, so the Inject text names the
        ' same position twice.
        If Me.Predip Then
            pdp = CType(MyBase.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
        Else
            pdp = CType(MyBase.GetDataClassifierObject(_DYN_DATA_POS), SystemData).ParameterIdentifier
        End If

        Dim dissociation As String
        Dim f1 As FieldData
        f1 = CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
        If f1.IsVariable Then
            dissociation = CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).ParameterIdentifier
        Else
            ' A fixed dissociation time is written through IntegerRangeValue.ToString, while the
            ' other fixed numbers use CStr of their property.
            dissociation = CType(f1.Value, IntegerRangeValue).ToString
        End If

        ' Flow and INJECTID come before Flowpath and Inject; the Inject text carries predip
        ' position, position, volume, flow and dissociation time in that order.
        sMDLCode = sMDLCode & _LF & "Flow " & flow
        sMDLCode = sMDLCode & _LF & id_cmd
        sMDLCode = sMDLCode & _LF & "Flowpath " & GetFlowPathMDLCode()
        sMDLCode = sMDLCode & _LF & "* Inject " & pdp & " " & pos & " " & volume & " " & flow & " " & dissociation


        ' The injection-end report point uses the contact time as its time. The dissociation point
        ' spans from the contact time to the end-time parameter that GetCalculatedSystemDataValues
        ' fills with contact time plus dissociation time.
        MDLCodeEndInjection = CycleReference.GenerateReportPointMDLCode(Me.Id, CType(Me.RefereableParts().ItemValue("INJECT"), String), Nothing, contactTime)

        end_diss = CType(MyBase.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
        MDLCodeCycleEnd = CycleReference.GenerateReportPointMDLCode(Me.Id, CType(Me.RefereableParts().ItemValue("DISSTIME"), String), contactTime, end_diss)

        sMDLCode = sMDLCode & _LF & MDLCodeEndInjection
        sMDLCode = sMDLCode & _LF & MDLCodeCycleEnd

        If Me.useExtraWash Then
            postInstrPos = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).ParameterIdentifier
            ' The wash reuses the main volume identifier rather than the extra wash volume object.
            postInstrVol = volume

            sMDLCode = sMDLCode & _LF
            sMDLCode = sMDLCode & "WashPos " & postInstrPos & " " & postInstrVol
        End If

        ' The stabilization period goes last as a Wait -b entry. Its field is read only inside
        ' this block, where the flag guarantees that it exists.
        If Me.useStabilizationPeriod Then
            f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If f.IsVariable Then
                stab = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).ParameterIdentifier
            Else
                stab = CStr(Me.stabilizationPeriod)
            End If

            sMDLCode = sMDLCode & _LF
            sMDLCode = sMDLCode & "Wait -b " & stab
        End If

        Return sMDLCode
    End Function

    ''' <summary>
    ''' Iterates the command itself as a dictionary of key and object, so the list holds every
    ''' stored object, system data included, under this command's Id.
    ''' </summary>
    Public Overrides Function GetAllFields() As FieldDataContainer
        Dim d As DictionaryEntry
        Dim A As New Collections.ArrayList

        For Each d In Me
            A.Add(d.Value)
        Next

        Dim r As New FieldDataContainer()
        r.Add(Me.Id, A)

        Return r
    End Function

    ''' <summary>
    ''' Computes the values that follow from the command's settings for one cycle: injected volume,
    ''' overfills, extra wash volume, predip solution name and volume, and dissociation end time,
    ''' each keyed by its object's Id. Variable inputs come from commandValues by field Id, and
    ''' fixed ones from the stored properties.
    ''' </summary>
    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList
        ' Used in rule engine to pass to Rule context.
        Dim calculatedValues As KeyValueList

        ' NOTE! Only defined system data may pass not free variables
        Dim volId, id, contactTimeId As String

        calculatedValues = New KeyValueList()

        Dim overfillAdd As Integer
        Dim flow As Integer
        Dim contactTime As Integer
        Dim volume As Integer

        overfillAdd = 0

        ' commandValues must hold a value for every variable input used below, found by field Id;
        ' each item is converted implicitly to Integer.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
            id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
            flow = commandValues.ItemValue(id)
        Else
            flow = flowRate
        End If

        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            contactTimeId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            contactTime = commandValues.ItemValue(contactTimeId)
        Else
            contactTime = Me.contactTime
        End If

        ' Rounds half to even as in VerifyVolume: 90 µl/min for 25 s gives 37.5 and stores 38.
        volume = flow * contactTime / 60
        volId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Id

        calculatedValues.Add(volId, volume)

        ' Extra wash
        If useExtraWash Then
            ' When extra wash is on, its volume is recorded as 0 and its overfill as the Washpos
            ' overfill with argument 1, the same call UpdateExtraWashField uses.
            Dim evId As String = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData).Id

            ' Save volume used when washing
            calculatedValues.Add(evId, 0)

            Dim efId As String = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL), SystemData).Id

            calculatedValues.Add(efId, MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1))
        End If

        ' The main overfill is the Inject overfill with argument 2, plus the argument-1 overfill
        ' when there is no predip; with predip, that second amount becomes the predip volume
        ' instead. With overfills of 20 and 5, the result is 25 without predip, or 20 with a
        ' predip volume of 5.
        If Not Me.Predip Then
            overfillAdd = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
        End If
        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id
        calculatedValues.Add(id, MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2) + overfillAdd)

        If Me.Predip = True Then
            Dim solutionId As String
            Dim volumeId As String
            Dim predipSolution As String
            ' The predip solution name follows the enhancement solution, taken from commandValues
            ' when the solution varies, with (predip) appended: Buffer A becomes Buffer A
            ' (predip).
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
                solutionId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
                predipSolution = CType(commandValues.ItemValue(solutionId), String) & " (predip)"
            Else
                predipSolution = Me.EnhancementSolution & " (predip)"
            End If

            'Update predip solution
            solutionId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION), SystemData).Id
            calculatedValues.Add(solutionId, predipSolution)


            'Update predip volume
            volumeId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME), SystemData).Id
            calculatedValues.Add(volumeId, MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1))
        End If

        Dim dissociationTime As Integer

        ' The dissociation time is always read from the stored field, not from commandValues. The
        ' end time is contact time plus dissociation time, for example 120 s + 300 s = 420 s.
        dissociationTime = CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value, IntegerRangeValue).Value
        Dim r As Integer = contactTime + dissociationTime
        Dim rId As String = CType(MyBase.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).Id
        calculatedValues.Add(rId, r)

        Return calculatedValues
    End Function

    ''' <summary>
    ''' Lists the per-cycle values of variable fields under readable keys of the form Name
    ''' NameIdentifier label, for example X 2 Contact time (s). Fixed fields and switched-off
    ''' options are left out.
    ''' </summary>
    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList
        Dim cycleData As New KeyValueList(True)
        Dim dataClassifierId As String
        Dim variableValue As String

        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable Then
            dataClassifierId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
            variableValue = CType(commandValues.ItemValue(dataClassifierId), String)
            cycleData.Add(MyBase.Name & " " & CType(MyBase.NameIdentifier, String) & " Solution", variableValue)
        End If

        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            dataClassifierId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            variableValue = CType(commandValues.ItemValue(dataClassifierId), String)
            cycleData.Add(MyBase.Name & " " & CType(MyBase.NameIdentifier, String) & " Contact time (s)", variableValue)
        End If

        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).IsVariable Then
            dataClassifierId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id
            variableValue = CType(commandValues.ItemValue(dataClassifierId), String)
            cycleData.Add(MyBase.Name & " " & CType(MyBase.NameIdentifier, String) & " Flow rate (µl/min)", variableValue)
        End If

        If Me.useExtraWash Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).IsVariable Then
                dataClassifierId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id
                variableValue = CType(commandValues.ItemValue(dataClassifierId), String)
                cycleData.Add(MyBase.Name & " " & CType(MyBase.NameIdentifier, String) & " Extra wash solution", variableValue)
            End If
        End If

        If Me.useStabilizationPeriod Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable Then
                dataClassifierId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
                variableValue = CType(commandValues.ItemValue(dataClassifierId), String)
                cycleData.Add(MyBase.Name & " " & CType(MyBase.NameIdentifier, String) & " Stabilization period (s)", variableValue)
            End If
        End If


        Return cycleData
    End Function

    ''' <summary>
    ''' Produces one line per setting: the field label with its value, or varies by cycle.
    ''' Switched-off extra wash and stabilization appear as fixed No lines, and predip always
    ''' appears as Yes or No.
    ''' </summary>
    Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
        Dim commandDetails As New Collections.Specialized.StringCollection
        Dim f As FieldData

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If f.IsVariable Then
            commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
        Else
            commandDetails.Add(f.UiText & ": " & EnhancementSolution)
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If f.IsVariable Then
            commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
        Else
            commandDetails.Add(f.UiText & ": " & Me.contactTime)
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If f.IsVariable Then
            commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
        Else
            commandDetails.Add(f.UiText & ": " & Me.flowRate)
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData)
        If f.IsVariable Then
            commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
        Else
            commandDetails.Add(f.UiText & ": " & Me.FlowPath)
        End If

        If Me.Predip Then
            commandDetails.Add("Predip: Yes")
        Else
            commandDetails.Add("Predip: No")
        End If

        If Me.useExtraWash Then
            f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData)
            If f.IsVariable Then
                commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
            Else
                commandDetails.Add(f.UiText & ": " & Me.ExtraWash)
            End If
        Else
            commandDetails.Add("Extra wash: No")
        End If

        If Me.useStabilizationPeriod Then
            f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If f.IsVariable Then
                commandDetails.Add(f.UiText & ": " & _TEXT_VARIES_BY_CYCLE)
            Else
                commandDetails.Add(f.UiText & ": " & Me.stabilizationPeriod)
            End If
        Else
            commandDetails.Add("Stabilization period: No")
        End If

        Return commandDetails
    End Function

    ''' <summary>
    ''' A short form with the solution first and the contact time second, for example Buffer A,
    ''' 120s; varies by cycle can take either place.
    ''' </summary>
    Public Overrides Function GetCommandSummary() As String
        Dim data As DataClassifierBase
        Dim summary As String

        data = MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
        If CType(data, FieldData).IsVariable Then
            summary = _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR
        Else
            summary = Me.EnhancementSolution & _TEXT_SUMMARY_SEPARATOR
        End If

        data = MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
        If CType(data, FieldData).IsVariable Then
            summary = summary & _TEXT_VARIES_BY_CYCLE
        Else
            summary = summary & Me.contactTime & "s"
        End If
        Return summary
    End Function

    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns only user fields that may vary by cycle. MayNotVary fields (flow path, dissociation
    ''' time) and all system data are left out, and the result holds one list under this command's
    ''' Id.
    ''' </summary>
    Public Overrides Function GetFields() As FieldDataContainer
        Dim d As DictionaryEntry
        Dim A As New Collections.ArrayList

        For Each d In Me
            If TypeOf d.Value Is FieldData AndAlso _
                CType(d.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.CanVary Then
                A.Add(d.Value)
            End If
        Next

        Dim r As New FieldDataContainer()
        r.Add(Me.Id, A)

        Return r
    End Function

    ''' <summary>
    ''' Builds one KEYWORD entry for the solution. A variable solution is named by its trimmed
    ''' parameter identifier and a fixed one is quoted, for example KEYWORD "X_2_Solution" "Buffer
    ''' A".
    ''' </summary>
    Public Overrides Function GetKeyWords() As String
        Dim keywords As String
        Dim f As FieldData
        Dim idField As DataClassifierBase

        keywords = "KEYWORD """ & MyBase.Name & "_" & CType(MyBase.NameIdentifier, String) & "_Solution"" "

        idField = MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
        f = CType(idField, FieldData)
        If f.IsVariable Then
            keywords = keywords & CType(idField, FieldData).ParameterIdentifier.Trim()
        Else
            keywords = keywords & """" & Me.EnhancementSolution & """"
        End If

        Return keywords
    End Function

    ''' <summary>
    ''' Lists the parameter identifiers of variable objects, each after a space, in a fixed order:
    ''' volume, position, solution, predip position, flow, contact time, extra wash position,
    ''' stabilization period. Volume and position are created as variable; the predip, extra wash
    ''' and stabilization parts are read only while their option is on.
    ''' </summary>
    Public Overrides Function GetParamCode() As String
        Dim cd As SystemData
        Dim f As FieldData
        Dim s As String = ""

        cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If cd.IsVariable Then
            s = s & " " & cd.ParameterIdentifier
        End If

        cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If cd.IsVariable Then
            s = s & " " & cd.ParameterIdentifier
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If f.IsVariable Then
            s = s & " " & f.ParameterIdentifier
        End If

        If Me.Predip Then
            cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
            If cd.IsVariable Then
                s = s & " " & cd.ParameterIdentifier
            End If
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If f.IsVariable Then
            s = s & " " & f.ParameterIdentifier
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If f.IsVariable Then
            s = s & " " & f.ParameterIdentifier
        End If

        If Me.useExtraWash Then
            cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If cd.IsVariable Then
                s = s & " " & cd.ParameterIdentifier
            End If
        End If

        If Me.useStabilizationPeriod Then
            f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If f.IsVariable Then
                s = s & " " & f.ParameterIdentifier
            End If
        End If


        Return s
    End Function

    ''' <summary>
    ''' Walks the same objects in the same order as GetParamCode, but emits each VariableIdentifier
    ''' instead of the ParameterIdentifier.
    ''' </summary>
    Public Overrides Function GetTemplateCode() As String
        Dim cd As SystemData
        Dim f As FieldData
        Dim s As String = ""

        cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If cd.IsVariable Then
            s = s & " " & cd.VariableIdentifier
        End If

        cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If cd.IsVariable Then
            s = s & " " & cd.VariableIdentifier
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If f.IsVariable Then
            s = s & " " & f.VariableIdentifier
        End If

        If Me.Predip Then
            cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
            If cd.IsVariable Then
                s = s & " " & cd.VariableIdentifier
            End If
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData)
        If f.IsVariable Then
            s = s & " " & f.VariableIdentifier
        End If

        f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If f.IsVariable Then
            s = s & " " & f.VariableIdentifier
        End If

        If Me.useExtraWash Then
            cd = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If cd.IsVariable Then
                s = s & " " & cd.VariableIdentifier
            End If
        End If

        If Me.useStabilizationPeriod Then
            f = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If f.IsVariable Then
                s = s & " " & f.VariableIdentifier
            End If
        End If

        Return s

    End Function

    ''' <summary>
    ''' Unlike RefereableParts, these keys carry this command's Id, so parts of commands with
    ''' different Ids stay distinct.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As KeyValueList
        Dim refereable As New KeyValueList()
        Dim parts As KeyValueList
        Dim i As Integer

        parts = Me.RefereableParts()
        For i = 0 To parts.Count - 1
            ' Keys take the form Id:part value and display names are GuiName followed by the part
            ' value; for example, Id "c7" gives the keys "c7:" and "c7: - Dissociation Time".
            refereable.Add(Me.Id & ":" & CType(parts.Item(i).Value, String), Me.GuiName & CType(parts.Item(i).Value, String))
        Next i

        Return refereable
    End Function

    ''' <summary>
    ''' Collects every stored object whose IsVariable is set, system data included, under this
    ''' command's Id.
    ''' </summary>
    Public Overrides Function GetVariables() As FieldDataContainer
        Dim d As DictionaryEntry
        Dim A As New Collections.ArrayList

        For Each d In Me
            If CType(d.Value, DataClassifierBase).IsVariable Then
                A.Add(d.Value)
            End If
        Next

        Dim r As New FieldDataContainer()
        r.Add(Me.Id, A)

        Return r
    End Function

    Public Overrides Sub HideCommand()
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Order matters here. Constraints are narrowed before any range value is built from them, Id
    ''' and Name are set before the descriptors use them, and the detection adapter is fetched
    ''' before SetFlowPath reads it. A failure to read the configuration section is only written to
    ''' the console, and initialization goes on.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        Dim configSection As Object

        Try
            configSection = ConfigurationManager.Instance.GetSection(ENHANCEMENT_CONFIGURATION_SECTION_NAME)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        AdjustConfigurationLimits()
        Me.Id = id
        MyBase.Name = EnhancementConfiguration.Instance.commandName
        Me.CommandRuleType = EnhancementConfiguration.Instance.ruleType
        Me._detectionAdapter = MethodManager.Instance.GetDetectionAdapter
        CreateInternalDataPlaceholders()
        SetFlowPath()
    End Sub

    ''' <summary>
    ''' The flags are applied first, which adds or removes the optional field sets, before the base
    ''' class reads the stored data classifier objects from the node.
    ''' </summary>
    Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)
        LoadCommandSpecificData(node)
        MyBase.LoadDataClassifierObjects(node, methodRunVersion)
    End Sub

    Public Overrides Sub PrintTemplate()

    End Sub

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

    ''' <summary>
    ''' Flags are written ahead of the data classifier objects, matching the order in which
    ''' LoadCommand reads them back.
    ''' </summary>
    Public Overrides Sub SaveCommand(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        SaveCommandSpecificData(method, node)
        MyBase.SaveDataClassifierObjects(method, node)

    End Sub

    ''' <summary>
    ''' Opens a new EnhancementControl for this command each time it is called.
    ''' </summary>
    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        Dim c As New EnhancementControl(Me, parentControl)
        c.Show()
    End Sub

    ''' <summary>
    ''' In run mode a single unconditional pass checks every field. Otherwise, when no user-defined
    ''' list is given, an unconditional pass runs first and then a pass that skips user-defined
    ''' fields; with a Nothing list IsFieldUserDefined returns False, so that second pass also
    ''' checks every field. Messages from all passes build up in message.
    ''' </summary>
    Public Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        Dim verificationOK As Boolean

        verificationOK = True
        If verifyMode = verificationMode.runMode Then
            ' Only verify template
            If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                verificationOK = False
            End If
        Else
            'Verify run, and template if not template OK
            If userDefinedVariables Is Nothing Then
                If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                    verificationOK = False
                End If
            End If
            If Not VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then
                verificationOK = False
            End If
        End If
        Return verificationOK
    End Function

    ''' <summary>
    ''' Checks the stored values. Solution and contact time are checked only when fixed, flow rate
    ''' and flow path always, extra wash and stabilization only when on, and volume only when
    ''' contact time is fixed, using the stored flow rate even if flow varies. Every check runs even
    ''' after a failure, since And does not short-circuit.
    ''' </summary>
    Public Overrides Function Verify(ByRef message As Text.StringBuilder) As Boolean
        Dim result As Boolean = True

        If Not IsSolutionVariable Then
            result = result And VerifySolution(Me.EnhancementSolution, message)
        End If
        If Not IsContactTimeVariable Then
            result = result And VerifyContactTime(Me.contactTime.ToString, message)
        End If
        result = result And VerifyFlowRate(Me.flowRate.ToString, message)
        result = result And VerifyFlowPath(Me.FlowPath, message)

        If Me._useExtraWash Then
            result = result And VerifyExtraWashSolution(Me.ExtraWash, message)
        End If

        If Me._useStabilizationPeriod Then
            result = result And VerifyStabilizationPeriod(Me.stabilizationPeriod.ToString, message)
        End If

        If Not Me.IsContactTimeVariable Then
            result = result And VerifyVolume(Me.flowRate, Me.contactTime, message)
        End If

        Return result
    End Function

#End Region

#Region "Preparation Interface"
    ''' <summary>
    ''' Applies named defaults one entry at a time, in list order; keys match with case, Yes values
    ''' without. extraWashSolution and stabilizationTime write to fields that exist only while their
    ''' option is on, so unless the option is already on, includeExtraWash or
    ''' includeStabilizationTime set to Yes must come earlier in the list.
    ''' </summary>
    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)
        Dim i As Integer
        For i = 0 To defaultValuesList.Count - 1

            If CType(defaultValuesList.Item(i).Key, String).Equals("enhancementSolution") Then
                Me.EnhancementSolution = CType(defaultValuesList.Item(i).Value, String)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("contactTime") Then
                Me.contactTime = CType(defaultValuesList.Item(i).Value, Integer)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("flowRate") Then
                Me.flowRate = CType(defaultValuesList.Item(i).Value, Integer)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("usePredip") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    Predip = True
                Else
                    Predip = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("includeExtraWash") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    Me.useExtraWash = True
                Else
                    Me.useExtraWash = False
                End If


            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("extraWashSolution") Then
                Me.ExtraWash = CType(defaultValuesList.Item(i).Value, String)

            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("includeStabilizationTime") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    Me.useStabilizationPeriod = True
                Else
                    Me.useStabilizationPeriod = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("stabilizationTime") Then
                Me.stabilizationPeriod = CType(defaultValuesList.Item(i).Value, Integer)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Marks a field as varying by cycle when the entry's value is Yes in any case, and as fixed
    ''' for any other value. Unknown keys are ignored, and SetVariableStatus skips a field that does
    ''' not exist.
    ''' </summary>
    Public Overrides Sub SetVariableValues(ByVal variableValuesList As KeyValueList)
        Dim i As Integer

        For i = 0 To variableValuesList.Count - 1
            If CType(variableValuesList.Item(i).Key, String).Equals("enhancementSolution") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals("YES") Then
                    Me.SetVariableStatus(_DYN_DATA_SOLUTION_NAME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_SOLUTION_NAME, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("contactTime") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals("YES") Then
                    Me.SetVariableStatus(_DYN_DATA_CONTACT_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_CONTACT_TIME, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("flowRate") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals("YES") Then
                    Me.SetVariableStatus(_DYN_DATA_FLOW_RATE, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_FLOW_RATE, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("extraWashSolution") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals("YES") Then
                    Me.SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, False)
                End If
            ElseIf CStr(variableValuesList.Item(i).Key).Equals("stabilizationTime") Then
                If CStr(variableValuesList.Item(i).Value).ToUpper.Equals("YES") Then
                    Me.SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, False)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Checks a candidate solution against the solution field's value type and appends the message
    ''' and reason without a trailing newline. Contact time, stabilization period and flow rate
    ''' below follow the same pattern.
    ''' </summary>
    Public Function VerifySolution(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, args)
            message.Append(msg & " ")
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    Public Function VerifyContactTime(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, args)
            message.Append(msg & " ")
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    Public Function VerifyStabilizationPeriod(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, args)
            message.Append(msg & " ")
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    Public Function VerifyFlowRate(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, args)
            message.Append(msg & " ")
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' A name is valid only if it is in the list for the current detection mode, so in an
    ''' unrecognised mode, whose list is empty, every name fails. The reason buffer stays empty
    ''' here, so only the message and a newline are appended.
    ''' </summary>
    Public Function VerifyFlowPath(ByVal value As String, ByRef message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim args(1) As String
        Dim msg As String

        tempBuilder.Length = 0
        If Not GetCurrentFlowPathValues.Contains(value) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, args)
            message.Append(msg)
            message.Append(System.Environment.NewLine)
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Unlike the numeric checks, this one puts a newline between the message and the reason text.
    ''' </summary>
    Public Function VerifyExtraWashSolution(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, args)
            message.Append(msg)
            message.Append(System.Environment.NewLine)
            message.Append(tempBuilder.ToString)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Without fixedFlowRate, computes volume = contactTime * flowRate / 60 and checks it against
    ''' the volume range. With fixedFlowRate, it turns the volume range into a contact-time range
    ''' for that flow instead: 20 to 200 µl at 40 µl/min gives 30 to 300 s. flowRate must not be 0
    ''' in that branch, since the Double result of dividing by zero cannot be stored in an Integer.
    ''' </summary>
    Public Function VerifyVolume(ByVal flowRate As Integer, ByVal contactTime As Integer, ByVal message As Text.StringBuilder, Optional ByVal fixedFlowRate As Boolean = False) As Boolean
        Dim tempBuilder As New System.Text.StringBuilder
        Dim args(1) As String
        Dim msg As String
        Dim volume As Integer

        If Not fixedFlowRate Then
            volume = contactTime * flowRate / 60

            Dim id As String = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Id

            If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value.Verify(volume, tempBuilder) Then
                args(0) = GuiName
                args(1) = CStr(volume)

                msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, args)

                message.Append(msg & " ")
                message.Append(tempBuilder.ToString)

                Return False
            End If
        Else
            Dim minvolume As Integer
            Dim maxvolume As Integer
            Dim minContactTime As Integer
            Dim maxContactTime As Integer
            Dim volumeRange As IntegerRangeValue = CType(MyBase.GetDataClassifierObject(_DYN_DATA_VOL).Value, IntegerRangeValue)
            minvolume = volumeRange.Min
            maxvolume = volumeRange.Max

            ' Both bounds are rounded half to even when stored, so a bound that divides unevenly,
            ' such as 25 µl at 40 µl/min (37.5 s), becomes 38.
            minContactTime = (minvolume * 60) / flowRate
            maxContactTime = (maxvolume * 60) / flowRate

            If contactTime < minContactTime OrElse contactTime > maxContactTime Then
                args = {GuiName}
                msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW, args)
                message.Append(msg)
                message.Append(System.Environment.NewLine)

                args = {GuiName, contactTime.ToString}
                msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, args)
                msg = msg & " It must be in the range " & minContactTime & "-" & maxContactTime
                message.Append(msg)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Performs the same range check and builds the same message as VerifyStabilizationPeriod.
    ''' </summary>
    Public Function VerifyStabilizationTime(ByVal value As String, ByVal message As Text.StringBuilder) As Boolean
        Dim tempBuilder As New Text.StringBuilder
        Dim id As String
        Dim args(1) As String
        Dim msg As String

        id = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id

        If Not CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, tempBuilder) Then
            args(0) = GuiName
            args(1) = value
            msg = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, args)
            message.Append(msg & " ")
            message.Append(tempBuilder.ToString)

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the valid flow path names for the current detection mode: only - for Single, the
    ''' available values of FlowCellDual or FlowCellMulti for Dual or Multi, and an empty list for
    ''' any other mode. The list is rebuilt on each call, so it follows detection changes.
    ''' </summary>
    Friend Function GetCurrentFlowPathValues() As ArrayList
        Dim currentFlowPaths As New ArrayList
        Dim flowPaths As StaticSetValue
        Dim adapter As DetectionAdapter = Me._detectionAdapter
        Dim detectionMode As DataClassifierBase = adapter.GetDetectionValue("Detection")
        If detectionMode.Value.ToString.Equals("Single") Then
            currentFlowPaths.Add("-")
        ElseIf detectionMode.Value.ToString.Equals("Dual") Then
            flowPaths = CType(adapter.GetDetectionValue("FlowCellDual").Value, StaticSetValue)
            For ite As Integer = 0 To flowPaths.AvailableValues.Count - 1
                currentFlowPaths.Add(CStr(flowPaths.AvailableValues.Item(ite).Value))
            Next
        ElseIf detectionMode.Value.ToString.Equals("Multi") Then
            flowPaths = CType(adapter.GetDetectionValue("FlowCellMulti").Value, StaticSetValue)
            For ite As Integer = 0 To flowPaths.AvailableValues.Count - 1
                currentFlowPaths.Add(CStr(flowPaths.AvailableValues.Item(ite).Value))
            Next
        End If

        Return currentFlowPaths
    End Function

    ''' <summary>
    ''' Checks the stored flow path against the current detection mode's list and skips the check
    ''' when the flow path field is user-defined, unless unconditionalVerification is set. Per-cycle
    ''' values in fieldList are not consulted, and the result is 1 on failure and 0 otherwise.
    ''' </summary>
    Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Integer
        Dim value As String
        Dim args(1) As String
        Dim msg As String
        Dim result As Boolean

        Dim tempBuilder As New System.Text.StringBuilder
        result = True
        tempBuilder.Length = 0

        If (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH)) Or unconditionalVerification Then
            value = CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
            If Not GetCurrentFlowPathValues.Contains(value) Then
                result = False
                args(0) = GuiName
                args(1) = value
                msg = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
                message.Append(msg & " " & tempBuilder.ToString & System.Environment.NewLine)
            End If
        End If

        If result Then
            Return 0
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Adds each report point defined in the configuration to this command's cycle. Every node
    ''' needs the name, time, beforeAfter, startEnd, commandPart, window and baseline attributes: a
    ''' missing one gives Nothing and the read fails, and a non-numeric time or window makes CInt
    ''' throw. Unrecognised beforeAfter, startEnd or baseline text is stored as -1 cast to the enum.
    ''' </summary>
    Private Sub AddReportPoints()
        Dim node As XmlNode
        Dim name As String
        Dim reportPointName As String = ""
        Dim time As Integer
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter
        Dim startEnd As CycleAdapter.TypeStartEnd
        Dim commandPart As String
        Dim window As Integer
        Dim baseline As CycleAdapter.TypeBaseLine

        Dim adapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)

        For i As Integer = 0 To EnhancementConfiguration.Instance.ReportPoints.Count - 1
            node = CType(EnhancementConfiguration.Instance.ReportPoints.Item(i), XmlNode)

            name = node.Attributes("name").Value
            time = CInt(node.Attributes("time").Value)


            If node.Attributes("beforeAfter").Value.ToUpper.Equals("BEFORE") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
            ElseIf node.Attributes("beforeAfter").Value.ToUpper.Equals("AFTER") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
            Else
                beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
            End If

            If node.Attributes("startEnd").Value.ToUpper.Equals("START") Then
                startEnd = CycleAdapter.TypeStartEnd.injectStart
            ElseIf node.Attributes("startEnd").Value.ToUpper.Equals("END") Then
                startEnd = CycleAdapter.TypeStartEnd.injectEnd
            Else
                startEnd = CType(-1, CycleAdapter.TypeStartEnd)
            End If

            commandPart = node.Attributes("commandPart").Value
            window = CInt(node.Attributes("window").Value)
            If node.Attributes("baseline").Value.ToUpper.Equals("YES") Then
                baseline = CycleAdapter.TypeBaseLine.Yes
            ElseIf node.Attributes("baseline").Value.ToUpper.Equals("NO") Then
                baseline = CycleAdapter.TypeBaseLine.No
            Else
                baseline = CType(-1, CycleAdapter.TypeBaseLine)
            End If

            ' Finds a free report point name: the plain name first, then name_2, name_3 and so on,
            ' never name_1. If Stability and Stability_2 exist, the point becomes Stability_3.
            Dim foundName As Boolean = False
            Dim nameSuffix As Integer = 1
            While Not foundName
                If nameSuffix = 1 Then
                    If Not adapter.ReportPointNameExist(name) Then
                        foundName = True
                        reportPointName = name
                    Else
                        nameSuffix += 1
                    End If
                Else
                    If Not adapter.ReportPointNameExist(name & "_" & CType(nameSuffix, String)) Then
                        foundName = True
                        reportPointName = name & "_" & CType(nameSuffix, String)
                    Else
                        nameSuffix += 1
                    End If
                End If
            End While

            ' Registered with this command's Id and GuiName so the cycle can link the point back
            ' to this command.
            adapter.AddReportPoint(reportPointName, time, beforeAfter, startEnd, Me.Id, MyBase.GuiName, commandPart, window, baseline, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Gathers this command's user fields as the cycle sees them and drops the mix-vial volume and
    ''' overfill types; system data entries are skipped because only FieldData is kept.
    ''' </summary>
    Public Function GetCommandOriginalVariables() As ArrayList
        ' Retrieve cycle parameters
        Dim params As KeyValueList = CycleReference.GetFields().CreateFieldList(Id)
        Dim result As New ArrayList
        Dim dataClassifier As DataClassifierBase
        Dim fieldData As FieldData

        For i As Integer = 0 To params.Count - 1
            dataClassifier = CType(params.Item(i).Value, DataClassifierBase)
            If TypeOf dataClassifier Is FieldData Then
                fieldData = CType(dataClassifier, FieldData)

                If fieldData.DynamicDataDescriptor.TypeOfData <> DynamicDataType.MixVialVolume AndAlso _
                    fieldData.DynamicDataDescriptor.TypeOfData <> DynamicDataType.MixVialOverfill Then
                    result.Add(fieldData)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' When the adapter reports a detection change, the stored flow path is rechecked and reset to
    ''' the new mode's default if it no longer fits.
    ''' </summary>
    Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
        Me.SetFlowPath()
    End Sub
#End Region

End Class
