' Models a method's optional settings as a ModelConfiguration switches them on or off, and moves
' them to and from a method XML document. The constructor runs one initializer per setting. Each
' initializer reads that setting's key-value list and sets a use flag from its Include entry. Only
' when the setting is included does it build a FieldData whose value comes from CreateValueType.
' The flags do not change afterwards, and Save, Load and Verify act only on included items, so an
' excluded item is never written, read or checked. A separate list of generic settings, taken from
' the configuration, travels as key/value attributes beside the data items.
Imports Solrato.MessageManagement

Public Class MethodSettings
    Inherits BaseSettings

    ''' <summary>
    ''' Each use flag is set once, by its initializer, and defaults to False. A False flag means the
    ''' matching FieldData field below was never created and is still Nothing.
    ''' </summary>
    Private _useTemperatureBeforeRun As Boolean
    'Make the scope local for the Generator. Invisible for the AB
    Private _useTemperatureAfterRunUsed As Boolean
    ' Hidden from the AB: no UI display of temperatureAfterRun
    Private _useTemperatureAfterRun As Boolean
    Private _useBaseLineFlowBeforeRun, _useBufferChangeBeforeRun As Boolean
    Private _useConcentrationUnit, _useMoleculeWeightUnit As Boolean
    Private _useDetection, _useDataCollectionRate As Boolean
    ''' <summary>
    ''' True whenever cloning the configuration's generic list gave a non-Nothing list. Save and
    ''' Load test the list itself rather than this flag.
    ''' </summary>
    Private _useGenericSettings As Boolean
    Private _useRackTemperature As Boolean   ' Temperature Control
    Private _useRackTemperatureVaries As Boolean   'Not visible on the AB
    Private _useSampleRackName As Boolean   ' Temperature Control
    Private _useEvaluationPurpose As Boolean

    ''' <summary>
    ''' Each FieldData exists only when its use flag is True. Reading a typed property of an
    ''' excluded setting dereferences Nothing and throws NullReferenceException, so callers check
    ''' the matching use property first.
    ''' </summary>
    Private _temperatureBeforeRun As FieldData
    Private _temperatureAfterRunUsed As FieldData
    Private _temperatureAfterRun As FieldData
    Private _rackTemperature As FieldData   ' Temperature Control; Method Wizard
    Private _rackTemperatureVaries As FieldData   ' Temperature Control; Method Wizard
    Private _baseLineFlow As FieldData
    Private _bufferChange As FieldData
    Private _concentrationUnit As FieldData
    Private _sampleRackName As FieldData
    Private _moleculeWeightUnit As FieldData
    Private _dataCollectionRate As FieldData
    ''' <summary>
    ''' Created only when detection is included, and it gets no data from the configuration.
    ''' </summary>
    Private _detection As Detection
    Private _evaluationPurpose As FieldData

    ''' <summary>
    ''' Element and attribute names shared by Save and Load. Changing one here changes both sides,
    ''' and documents written with the old name are then no longer found by Load.
    ''' </summary>
    Private Const _METHOD_SETTINGS_ELEMENT_NAME As String = "methodSettings"
    Private Const _METHOD_SETTINGS_DATA_ELEMENT_NAME As String = "dataItems"
    Private Const _METHOD_SETTINGS_GENERIC_DATA_ELEMENT_NAME As String = "genericSettings"
    Private Const _METHOD_SETTINGS_GENERIC_DATA_ITEM_ELEMENT_NAME As String = "genericSetting"
    Private Const _KEY_ELEMENT_NAME As String = "key"
    Private Const _VALUE_ELEMENT_NAME As String = "value"
    Private Const _UI_NAME_ELEMENT_NAME As String = "uiName"
    ''' <summary>
    ''' InitializeGenericSettings always overwrites this empty list during construction, and it may
    ''' leave Nothing here.
    ''' </summary>
    Private _genericSettings As Util.KeyValueList = New Util.KeyValueList

    ''' <summary>
    ''' Each initializer reads only its own part of config and sets only its own fields, so their
    ''' order does not matter. All of them must finish before any property, Save, Load or Verify
    ''' call, because those rely on the flags and fields set here.
    ''' </summary>
    Friend Sub New(ByVal config As ModelConfiguration)
        InitializeTemperatureBeforeRun(config)
        InitializeTemperatureAfterRunUsed(config)
        InitializeTemperatureAfterRun(config)
        InitializeRackTemperature(config)
        InitializeBaselineFlow(config)
        InitializeChangeBuffer(config)
        InitializeConcentrationUnit(config)
        InitializeSampleRackName(config)
        InitializeEvaluationPurpose( config )
        InitializeMoleculeWeightUnit(config)
        InitializeDetection(config)
        InitializeDataCollectionRate(config)
        InitializeGenericSettings( config )
    End Sub

    ''' <summary>
    ''' The use properties expose the flags fixed at construction. They tell callers which typed
    ''' properties, Min/Max properties and Available functions below can be used without hitting a
    ''' Nothing field.
    ''' </summary>
    Friend ReadOnly Property useTemperatureBeforeRun() As Boolean
        Get
            Return _useTemperatureBeforeRun
        End Get
    End Property

    Friend ReadOnly Property useTemperatureAfterRunUsed() As Boolean
        Get
            Return _useTemperatureAfterRunUsed
        End Get
    End Property

    Friend ReadOnly Property useTemperatureAfterRun() As Boolean
        Get
            Return _useTemperatureAfterRun
        End Get
    End Property

    ' Temperature Control
    Friend ReadOnly Property useRackTemperature() As Boolean
        Get
            Return _useRackTemperature
        End Get
    End Property

    ' Temperature Control
    Friend ReadOnly Property useRackTemperatureVaries() As Boolean
        Get
            Return _useRackTemperatureVaries
        End Get
    End Property

    Friend ReadOnly Property useBaseLineFlowBeforeRun() As Boolean
        Get
            Return _useBaseLineFlowBeforeRun
        End Get
    End Property

    Friend ReadOnly Property useDataCollectionRate() As Boolean
        Get
            Return _useDataCollectionRate
        End Get
    End Property

    Friend ReadOnly Property useBufferChangeBeforeRun() As Boolean
        Get
            Return _useBufferChangeBeforeRun
        End Get
    End Property
    Friend ReadOnly Property useConcentrationUnit() As Boolean
        Get
            Return _useConcentrationUnit
        End Get
    End Property

    ' Temperature Control
    Friend ReadOnly Property useSampleRackName() As Boolean
        Get
            Return _useSampleRackName
        End Get
    End Property

    Friend ReadOnly Property useEvaluationPurpose() As Boolean
        Get
            Return _useEvaluationPurpose
        End Get
    End Property

    Friend ReadOnly Property useMoleculeWeightUnit() As Boolean
        Get
            Return _useMoleculeWeightUnit
        End Get
    End Property
    Friend ReadOnly Property useDetection() As Boolean
        Get
            Return _useDetection
        End Get
    End Property

    Friend ReadOnly Property useGenericSettings() As Boolean
        Get
            Return _useGenericSettings
        End Get
    End Property

    ''' <summary>
    ''' Casts the value to IntegerRangeValue, so this setting's configuration must make
    ''' CreateValueType return that class. Any other class raises InvalidCastException here.
    ''' </summary>
    Public ReadOnly Property TemperatureBeforeRun() As Integer
        Get
            Return CType(_temperatureBeforeRun.Value, IntegerRangeValue).Value
        End Get
    End Property
    ''' <summary>
    ''' The write goes into the same value object that Save writes and Verify checks, so a changed
    ''' number is seen by both without further steps.
    ''' </summary>
    Friend WriteOnly Property SetTemperatureBeforeRun() As Integer
        Set(ByVal value As Integer)
            CType(_temperatureBeforeRun.Value, IntegerRangeValue).Value = value
        End Set
    End Property
    ''' <summary>
    ''' Distinct from useTemperatureAfterRunUsed: that flag says whether the setting exists at all,
    ''' while this returns the Boolean stored inside it.
    ''' </summary>
    Public ReadOnly Property TemperatureAfterRunUsed() As Boolean
        Get
            Return CType(_temperatureAfterRunUsed.Value, BooleanValue).Value
        End Get
    End Property
    Friend WriteOnly Property SetTemperatureAfterRunUsed() As Boolean
        Set(ByVal value As Boolean)
            CType(_temperatureAfterRunUsed.Value, BooleanValue).Value = value
        End Set
    End Property
    Public ReadOnly Property TemperatureAfterRun() As Integer
        Get
            Return CType(_temperatureAfterRun.Value, IntegerRangeValue).Value
        End Get
    End Property
    Friend WriteOnly Property SetTemperatureAfterRun() As Integer
        Set(ByVal value As Integer)
            CType(_temperatureAfterRun.Value, IntegerRangeValue).Value = value
        End Set
    End Property

    ' Temperature Control
    Public ReadOnly Property RackTemperature() As Integer
        Get
            Return CType(_rackTemperature.Value, IntegerRangeValue).Value
        End Get
    End Property
    ' Temperature Control
    Friend WriteOnly Property SetRackTemperature() As Integer
        Set(ByVal value As Integer)
            CType(_rackTemperature.Value, IntegerRangeValue).Value = value
        End Set
    End Property
    Public ReadOnly Property EvaluationPurpose() As String
        Get
            Return CType(_evaluationPurpose.Value, StaticSetValue).Value
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other setters, this one is Public and also readable. Both accessors work on the
    ''' same StaticSetValue as EvaluationPurpose.
    ''' </summary>
    Public Property SetEvaluationPurpose() As String
        Get
            Return CType(_evaluationPurpose.Value, StaticSetValue).Value
        End Get
        Set(ByVal value As String)
            CType(_evaluationPurpose.Value, StaticSetValue).Value = value
        End Set
    End Property

    ' Temperature Control
    Public ReadOnly Property RackTemperatureVaries() As Boolean
        Get
            Return CType(_rackTemperatureVaries.Value, BooleanValue).Value
        End Get
    End Property
    ' Temperature Control
    Friend WriteOnly Property SetRackTemperatureVaries() As Boolean
        Set(ByVal value As Boolean)
            CType(_rackTemperatureVaries.Value, BooleanValue).Value = value
        End Set
    End Property


    ''' <summary>
    ''' Baseline flow is held as text in a StaticSetValue and CInt turns it into a number. For
    ''' example, a stored "50" returns 50, while text that is not numeric throws
    ''' InvalidCastException.
    ''' </summary>
    Public ReadOnly Property BaselineFlow() As Integer
        Get
            Return CInt(CType(_baseLineFlow.Value, StaticSetValue).Value)
        End Get
    End Property
    ''' <summary>
    ''' Stores the number as its CStr text, so 25 becomes "25", which BaselineFlow turns back into
    ''' 25.
    ''' </summary>
    Friend WriteOnly Property SetBaselineFlow() As Integer
        Set(ByVal value As Integer)
            CType(_baseLineFlow.Value, StaticSetValue).Value = CStr(value)
        End Set
    End Property

    Public ReadOnly Property BufferChange() As Boolean
        Get
            Return CType(_bufferChange.Value, BooleanValue).Value
        End Get
    End Property
    Friend WriteOnly Property SetBufferChange() As Boolean
        Set(ByVal value As Boolean)
            CType(_bufferChange.Value, BooleanValue).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the currently chosen text of the StaticSetValue. The allowed choices come from
    ''' AvailiableConcentrationUnits.
    ''' </summary>
    Public ReadOnly Property ConcentrationUnit() As String
        Get
            Return CType(_concentrationUnit.Value, StaticSetValue).Value
        End Get
    End Property

    ' Temperature Control
    Public ReadOnly Property SampleRackName() As String
        Get
            Return CType(_sampleRackName.Value, StaticSetValue).Value
        End Get
    End Property

    Friend WriteOnly Property SetConcentrationUnit() As String
        Set(ByVal value As String)
            CType(_concentrationUnit.Value, StaticSetValue).Value = value
        End Set
    End Property

    ' Temperature Control
    Friend WriteOnly Property SetSampleRackName() As String
        Set(ByVal value As String)
            CType(_sampleRackName.Value, StaticSetValue).Value = value
        End Set
    End Property

    Public ReadOnly Property MoleculeWeightUnit() As String
        Get
            Return CType(_moleculeWeightUnit.Value, StaticSetValue).Value
        End Get
    End Property
    Friend WriteOnly Property SetMoleculeWeightUnit() As String
        Set(ByVal value As String)
            CType(_moleculeWeightUnit.Value, StaticSetValue).Value = value
        End Set
    End Property

    ''' <summary>
    ''' The rate stays a string, unlike BaselineFlow, which converts its text to Integer.
    ''' </summary>
    Public ReadOnly Property DataCollectionRate() As String
        Get
            Return CType(_dataCollectionRate.Value, StaticSetValue).Value
        End Get
    End Property
    Friend WriteOnly Property SetDataCollectionRate() As String
        Set(ByVal value As String)
            CType(_dataCollectionRate.Value, StaticSetValue).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when detection is not included, since _detection is only created in that
    ''' case.
    ''' </summary>
    Friend ReadOnly Property DetectionItem() As Detection
        Get
            Return _detection
        End Get
    End Property

    ''' <summary>
    ''' Pattern shared by every initializer. The Include entry is upper-cased before the comparison,
    ''' so "yes", "Yes" and "YES" all enable the setting and any other text disables it. An Include
    ''' value of Nothing would make ToUpper throw, so each list must carry that entry.
    ''' </summary>
    Private Sub InitializeTemperatureBeforeRun(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.temperatureBeforeRun
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useTemperatureBeforeRun = True
        Else
            _useTemperatureBeforeRun = False
            ' Returning here leaves _temperatureBeforeRun as Nothing. The flag just set is what
            ' keeps Save, Load and Verify from touching it.
            Return
        End If
        ' Every initializer builds its descriptor the same way, as a method-owned internal item
        ' that may not vary. Only the name argument differs between them.
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "TemperatureBeforeRun", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _temperatureBeforeRun = New FieldData(descriptor, Nothing, "", "Temp")
        _temperatureBeforeRun.IsVariable = False
        _temperatureBeforeRun.UiText = "Analysis temperature"
        _temperatureBeforeRun.Visibility = FieldDataVisibility.MethodDefinition
        ' The value object is built from the same key-value list whose Include entry was just
        ' checked.
        _temperatureBeforeRun.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeTemperatureAfterRunUsed(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.temperatureAfterRunUsed
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useTemperatureAfterRunUsed = True
        Else
            _useTemperatureAfterRunUsed = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "TemperatureAfterRunUsed", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _temperatureAfterRunUsed = New FieldData(descriptor, Nothing, "", "Temperature after run used")
        _temperatureAfterRunUsed.IsVariable = False
        _temperatureAfterRunUsed.UiText = "Temperature after run used"
        _temperatureAfterRunUsed.Visibility = FieldDataVisibility.MethodDefinition
        _temperatureAfterRunUsed.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeTemperatureAfterRun(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.temperatureAfterRun
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useTemperatureAfterRun = True
        Else
            _useTemperatureAfterRun = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "TemperatureAfterRun", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _temperatureAfterRun = New FieldData(descriptor, Nothing, "", "Temp after run")
        _temperatureAfterRun.IsVariable = False
        _temperatureAfterRun.UiText = "Temperature after run"
        _temperatureAfterRun.Visibility = FieldDataVisibility.MethodDefinition
        _temperatureAfterRun.Value = CreateValueType(kvl)
    End Sub

    ' Temperature Control; Method Wizard
    Private Sub InitializeRackTemperature(ByVal config As ModelConfiguration)
        ' Also decides the varies setting. An excluded rack temperature returns before the varies
        ' list is read, so the varies flag then stays False and its field stays Nothing.
        Dim kvl As Util.KeyValueList = config.rackTemperature
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useRackTemperature = True
        Else
            _useRackTemperature = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "RackTemperature", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _rackTemperature = New FieldData(descriptor, Nothing, "", "Rack temperature")
        _rackTemperature.IsVariable = False
        _rackTemperature.UiText = "Sample compartment temperature"
        _rackTemperature.Visibility = FieldDataVisibility.MethodDefinition
        _rackTemperature.Value = CreateValueType(kvl)

        ' The rack temperature varies. BO
        kvl = config.rackTemperatureVaries
        ' Checked only after the rack temperature is fully built, so excluding the varies setting
        ' still keeps the rack temperature itself.
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useRackTemperatureVaries = True
        Else
            _useRackTemperatureVaries = False
            Return
        End If
        descriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "RackTemperatureVaries", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _rackTemperatureVaries = New FieldData(descriptor, Nothing, "", "Sample compartment temperature varies")
        _rackTemperatureVaries.IsVariable = False
        _rackTemperatureVaries.UiText = "Sample compartment temperature varies"
        _rackTemperatureVaries.Visibility = FieldDataVisibility.MethodDefinition
        _rackTemperatureVaries.Value = CreateValueType(kvl)
    End Sub

    ''' <summary>
    ''' Sets _useBaseLineFlowBeforeRun. BaselineFlow and SetBaselineFlow assume CreateValueType
    ''' gives a StaticSetValue holding numeric text for this list.
    ''' </summary>
    Private Sub InitializeBaselineFlow(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.baselineFlow
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useBaseLineFlowBeforeRun = True
        Else
            _useBaseLineFlowBeforeRun = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "BaselineFlow", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _baseLineFlow = New FieldData(descriptor, Nothing, "", "Baseline flow")
        _baseLineFlow.IsVariable = False
        _baseLineFlow.UiText = "Baseline flow"
        _baseLineFlow.Visibility = FieldDataVisibility.MethodDefinition
        _baseLineFlow.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeDataCollectionRate(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.dataCollectionRate
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useDataCollectionRate = True
        Else
            _useDataCollectionRate = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "DataCollectionRate", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _dataCollectionRate = New FieldData(descriptor, Nothing, "", "Data collection rate")
        _dataCollectionRate.IsVariable = False
        _dataCollectionRate.UiText = "Data collection rate"
        _dataCollectionRate.Visibility = FieldDataVisibility.MethodDefinition
        _dataCollectionRate.Value = CreateValueType(kvl)
    End Sub

    ''' <summary>
    ''' Reads the configuration list named changeBuffer, and it drives the BufferChange item and the
    ''' _useBufferChangeBeforeRun flag.
    ''' </summary>
    Private Sub InitializeChangeBuffer(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.changeBuffer
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useBufferChangeBeforeRun = True
        Else
            _useBufferChangeBeforeRun = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "BufferChange", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _bufferChange = New FieldData(descriptor, Nothing, "", "Buffer change")
        _bufferChange.IsVariable = False
        _bufferChange.UiText = "Buffer change"
        _bufferChange.Visibility = FieldDataVisibility.MethodDefinition
        _bufferChange.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeConcentrationUnit(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.concentrationUnit
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useConcentrationUnit = True
        Else
            _useConcentrationUnit = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "ConcentrationUnit", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _concentrationUnit = New FieldData(descriptor, Nothing, "", "Concentration unit")
        _concentrationUnit.IsVariable = False
        _concentrationUnit.UiText = "Concentration unit"
        _concentrationUnit.Visibility = FieldDataVisibility.MethodDefinition
        _concentrationUnit.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeSampleRackName(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.sampleRackName
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useSampleRackName = True
        Else
            _useSampleRackName = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "SampleRackName", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _sampleRackName = New FieldData(descriptor, Nothing, "", "Sample rack name")
        _sampleRackName.IsVariable = False
        ' Verify prefixes this item's errors with this UiText instead of a message-manager text,
        ' so changing it changes that message.
        _sampleRackName.UiText = "Sampe rack name"
        _sampleRackName.Visibility = FieldDataVisibility.MethodDefinition
        _sampleRackName.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeEvaluationPurpose(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.EvaluationPurpose
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useEvaluationPurpose = True
        Else
            _useEvaluationPurpose = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor( "", DynamicDataOwnerType.Method, "EvaluationPurpose", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _evaluationPurpose = New FieldData(descriptor, Nothing, "", "Evaluation purpose")
        _evaluationPurpose.IsVariable = False
        ' As with the sample rack name, this UiText becomes the prefix of the item's Verify
        ' message.
        _evaluationPurpose.UiText = "Evaluation purpose"
        _evaluationPurpose.Visibility = FieldDataVisibility.MethodDefinition
        _evaluationPurpose.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeMoleculeWeightUnit(ByVal config As ModelConfiguration)
        Dim kvl As Util.KeyValueList = config.moleculeWeightUnit
        If String.Compare(CType(kvl.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useMoleculeWeightUnit = True
        Else
            _useMoleculeWeightUnit = False
            Return
        End If
        Dim descriptor As DynamicDataDescriptor = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "MoleculeWeightUnit", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        _moleculeWeightUnit = New FieldData(descriptor, Nothing, "", "Molecule weight unit")
        _moleculeWeightUnit.IsVariable = False
        _moleculeWeightUnit.UiText = "Molecule weight unit"
        _moleculeWeightUnit.Visibility = FieldDataVisibility.MethodDefinition
        _moleculeWeightUnit.Value = CreateValueType(kvl)
    End Sub

    Private Sub InitializeDetection(ByVal config As ModelConfiguration)
        ' Detection is switched by the configuration's methodSettingDetection list, using the same
        ' case-insensitive Include test.
        If String.Compare(CType(config.methodSettingDetection.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useDetection = True
        Else
            _useDetection = False
            Return
        End If
        _detection = New Detection()
    End Sub

    Private Sub InitializeGenericSettings(ByVal config As ModelConfiguration)
        ' Clone is called on the configuration's list, so config.GenericMethodSettings must not be
        ' Nothing. From here on, this instance works on whatever Clone returned.
        _genericSettings = config.GenericMethodSettings.Clone()
        ' The flag is False only when Clone itself returns Nothing. In that case Save writes no
        ' genericSettings element, and Load throws on a document whose genericSettings element has
        ' children.
        If _genericSettings Is Nothing Then
            _useGenericSettings = False
        Else
            _useGenericSettings = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the list held by this instance, so values changed through it are what Save writes
    ''' next.
    ''' </summary>
    Public ReadOnly Property GenericSettings() As Util.KeyValueList
        Get
            Return Me._genericSettings
        End Get
    End Property
    ''' <summary>
    ''' The Min and Max properties read and change the bounds held in the same IntegerRangeValue as
    ''' the temperature itself. Like the value getters, they require the setting to be included.
    ''' </summary>
    Friend Property TemperatureBeforeRunMax() As Integer
        Get
            Return CType(_temperatureBeforeRun.Value, IntegerRangeValue).Max
        End Get
        Set(ByVal value As Integer)
            CType(_temperatureBeforeRun.Value, IntegerRangeValue).Max = value
        End Set
    End Property
    Friend Property TemperatureBeforeRunMin() As Integer
        Get
            Return CType(_temperatureBeforeRun.Value, IntegerRangeValue).Min
        End Get
        Set(ByVal value As Integer)
            CType(_temperatureBeforeRun.Value, IntegerRangeValue).Min = value
        End Set
    End Property
    Friend Property TemperatureAfterRunMax() As Integer
        Get
            Return CType(_temperatureAfterRun.Value, IntegerRangeValue).Max
        End Get
        Set(ByVal value As Integer)
            CType(_temperatureAfterRun.Value, IntegerRangeValue).Max = value
        End Set
    End Property
    Friend Property TemperatureAfterRunMin() As Integer
        Get
            Return CType(_temperatureAfterRun.Value, IntegerRangeValue).Min
        End Get
        Set(ByVal value As Integer)
            CType(_temperatureAfterRun.Value, IntegerRangeValue).Min = value
        End Set
    End Property
    ' Temperature Control
    Friend Property RackTemperatureMax() As Integer
        Get
            Return CType(_rackTemperature.Value, IntegerRangeValue).Max
        End Get
        Set(ByVal value As Integer)
            CType(_rackTemperature.Value, IntegerRangeValue).Max = value
        End Set
    End Property
    ' Temperature Control
    Friend Property RackTemperatureMin() As Integer
        Get
            Return CType(_rackTemperature.Value, IntegerRangeValue).Min
        End Get
        Set(ByVal value As Integer)
            CType(_rackTemperature.Value, IntegerRangeValue).Min = value
        End Set
    End Property
    ''' <summary>
    ''' Each Available function returns the allowed choices held by the setting's StaticSetValue.
    ''' The setting must be included, or its field is Nothing.
    ''' </summary>
    Friend Function AvailiableBaselineFlowValues() As Util.KeyValueList
        Return CType(_baseLineFlow.Value, StaticSetValue).AvailableValues
    End Function
    Friend Function AvaliableDataCollectionRates() As Util.KeyValueList
        Return CType(_dataCollectionRate.Value, StaticSetValue).AvailableValues
    End Function
    Friend Function AvailiableConcentrationUnits() As Util.KeyValueList
        Return CType(_concentrationUnit.Value, StaticSetValue).AvailableValues
    End Function
    Friend Function AvailiableSampleRackNames() As Util.KeyValueList
        Return CType(_sampleRackName.Value, StaticSetValue).AvailableValues
    End Function
    Friend Function AvailiableEvaluationPurposes() As Util.KeyValueList
         Return CType(_evaluationPurpose.Value, StaticSetValue).AvailableValues
    End Function
    Friend Function AvailiableMoleculeWeightUnits() As Util.KeyValueList
        Return CType(_moleculeWeightUnit.Value, StaticSetValue).AvailableValues
    End Function
    ''' <summary>
    ''' Writes a methodSettings element under node. Detection output goes directly under it, then a
    ''' dataItems element with each included FieldData, then a genericSettings element with one
    ''' genericSetting child per entry. The result looks like methodSettings/dataItems/... plus
    ''' methodSettings/genericSettings/genericSetting. Items whose flag is False are absent.
    ''' </summary>
    Friend Sub Save(ByVal method As Xml.XmlDocument, ByVal node As Xml.XmlNode)
        Dim workElement As Xml.XmlElement = method.CreateElement(_METHOD_SETTINGS_ELEMENT_NAME)
        node.AppendChild(workElement)
        Dim workParent As Xml.XmlNode = workElement
        ' Kept because workParent moves down to dataItems. The generic section must attach to
        ' methodSettings, where Load looks for it through parentNode.
        Dim methodSettingsNode As Xml.XmlNode = workParent
        ' Detection is saved before dataItems is created, so its output comes first inside
        ' methodSettings.
        If _useDetection Then
            _detection.Save(method, workParent)
        End If
        workElement = method.CreateElement(_METHOD_SETTINGS_DATA_ELEMENT_NAME)
        workParent.AppendChild(workElement)
        workParent = workElement
        If _useTemperatureBeforeRun Then
            _temperatureBeforeRun.Save(method, workParent)
        End If
        If _useTemperatureAfterRunUsed Then
            _temperatureAfterRunUsed.Save(method, workParent)
        End If
        If _useTemperatureAfterRun Then
            _temperatureAfterRun.Save(method, workParent)
        End If
        ' Temperature Control; Method Wizard
        If _useRackTemperature Then
            ' The varies item is saved only inside this branch. Its flag can only be True when the
            ' rack temperature flag is True, since its initializer is skipped otherwise.
            _rackTemperature.Save(method, workParent)
            ' The rack temperature varies. BO
            If _useRackTemperatureVaries Then
                _rackTemperatureVaries.Save(method, workParent)
            End If
        End If
        If _useBaseLineFlowBeforeRun Then
            _baseLineFlow.Save(method, workParent)
        End If
        If _useDataCollectionRate Then
            _dataCollectionRate.Save(method, workParent)
        End If
        If _useBufferChangeBeforeRun Then
            _bufferChange.Save(method, workParent)
        End If
        If _useConcentrationUnit Then
            _concentrationUnit.Save(method, workParent)
        End If
        If _useMoleculeWeightUnit Then
            _moleculeWeightUnit.Save(method, workParent)
        End If
        ' Temperature Control; Method Wizard
        If _useSampleRackName Then
            _sampleRackName.Save(method, workParent)
        End If
        If _useEvaluationPurpose Then
            _evaluationPurpose.Save(method, workParent)
        End If
        Dim settings As Util.KeyValueList = _genericSettings
        Dim setting As GenericSetting
        Dim settingName As String , nameValueEntry As DictionaryEntry
        ' A Nothing list writes no section at all, while an empty list still writes an empty
        ' genericSettings element.
        If Not settings Is Nothing Then
            workElement = method.CreateElement(_METHOD_SETTINGS_GENERIC_DATA_ELEMENT_NAME)
            methodSettingsNode.AppendChild( workElement )
            workParent = workElement
            For Each nameValueEntry In settings
                settingName = CType(nameValueEntry.Key, String)
                ' Every entry's value must be a GenericSetting, or the cast throws
                ' InvalidCastException. Its Value and Name become the value and uiName attributes,
                ' and the list key becomes the key attribute.
                setting = CType( nameValueEntry.Value, GenericSetting)
                workElement = method.CreateElement(_METHOD_SETTINGS_GENERIC_DATA_ITEM_ELEMENT_NAME)
                AppendAttribute( method, workElement, _KEY_ELEMENT_NAME, settingName)
                AppendAttribute( method, workElement, _VALUE_ELEMENT_NAME, setting.Value)
                AppendAttribute( method, workElement, _UI_NAME_ELEMENT_NAME, setting.Name)
                workParent.AppendChild(workElement)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads back what Save wrote, starting from the same parent node, and passes version unchanged
    ''' to every nested Load. Which items are read is decided by this instance's use flags, not by
    ''' what the document contains.
    ''' </summary>
    Friend Sub Load(ByVal node As Xml.XmlNode, ByVal version As String)
        Dim workElement As Xml.XmlNode = node.SelectSingleNode(_METHOD_SETTINGS_ELEMENT_NAME)
        ' Thrown before anything is read, so a missing methodSettings leaves every item unchanged.
        ' A missing dataItems throws only after Detection has already loaded.
        If workElement Is Nothing Then
            Throw New ModelException("Section for data classifier objects missing (methodSettings.")
        End If
        ' Keeps the methodSettings element because workElement is reused for dataItems and later
        ' for genericSettings.
        Dim parentNode As Xml.XmlNode = workElement
        ' Detection reads from methodSettings itself, where Save put its output.
        If _useDetection Then
            _detection.Load(workElement, version)
        End If

        ' dataItems is looked up under methodSettings, and every FieldData below reads from it.
        workElement = workElement.SelectSingleNode(_METHOD_SETTINGS_DATA_ELEMENT_NAME)
        If workElement Is Nothing Then
            Throw New ModelException("Section for data classifier objects missing (dataItems.")
        End If

        If _useTemperatureBeforeRun Then
            _temperatureBeforeRun.Load(workElement, version)
        End If
        If _useTemperatureAfterRunUsed Then
            _temperatureAfterRunUsed.Load(workElement, version)
        End If
        If _useTemperatureAfterRun Then
            _temperatureAfterRun.Load(workElement, version)
        End If
        ' Temperature Control; Method Wizard
        If _useRackTemperature Then
            _rackTemperature.Load(workElement, version)
            ' The rack temperture varies. BO
            If _useRackTemperatureVaries Then
                _rackTemperatureVaries.Load(workElement, version)
            End If
        End If
        If _useBaseLineFlowBeforeRun Then
            _baseLineFlow.Load(workElement, version)
        End If
        If _useDataCollectionRate Then
            _dataCollectionRate.Load(workElement, version)
        End If
        If _useBufferChangeBeforeRun Then
            _bufferChange.Load(workElement, version)
        End If
        If _useConcentrationUnit Then
            _concentrationUnit.Load(workElement, version)
        End If
        ' Temperature Control; Method Wizard
        If _useSampleRackName Then
            _sampleRackName.Load(workElement, version)
        End If
        If _useEvaluationPurpose Then
            _evaluationPurpose.Load(workElement, version)
        End If
        If _useMoleculeWeightUnit Then
            _moleculeWeightUnit.Load(workElement, version)
        End If

        Dim settingName As String , settingValue As String
        ' Values read from the document go into this method's own generic settings list. A key that
        ' list does not contain is skipped, so such entries in a file are dropped without error.
        Dim settings As Util.KeyValueList = _genericSettings
        ' The genericSettings section is optional. When it is absent the list keeps its
        ' current values and nothing is thrown, unlike a missing methodSettings or dataItems
        ' section.
        workElement = parentNode.SelectSingleNode( _METHOD_SETTINGS_GENERIC_DATA_ELEMENT_NAME )
        Dim setting As GenericSetting
        If Not workElement is nothing then
            Dim node2 As Xml.XmlNode
            ' For Each over an XmlNode visits its child nodes in document order.
            For Each node2 In workElement
                ' Each child must be an element with key and value attributes. A missing
                ' attribute, or a non-element child such as a comment, gives Nothing and a
                ' NullReferenceException here. The uiName attribute is not read back.
                settingName = node2.Attributes( _KEY_ELEMENT_NAME ).Value
                settingValue = node2.Attributes( _VALUE_ELEMENT_NAME ).Value
                ' Stored values must be GenericSetting objects. The found setting is changed in
                ' place, so its new value is visible through GenericSettings without putting it
                ' back into the list.
                setting = CType( settings.ItemValue( settingName ), GenericSetting)
                If Not setting Is Nothing Then
                    setting.Value =  settingValue
                End If
            next
        End If    
    End Sub

    ''' <summary>
    ''' Checks every included item and returns True only if all pass. No failure stops the later
    ''' checks, so message collects one line per failing item: a prefix followed by that item's own
    ''' verification text. For example, a bad analysis temperature and a bad baseline flow add two
    ''' lines and return False. message is only appended to, never cleared.
    ''' </summary>
    Friend Function Verify(ByVal message As Text.StringBuilder) As Boolean
        Dim result As Boolean = True
        Dim innerMessage As Text.StringBuilder
        If _useTemperatureBeforeRun Then
            ' A fresh builder for each item keeps one item's text out of the next item's line.
            innerMessage = New Text.StringBuilder()
            If Not _temperatureBeforeRun.Value.Verify(innerMessage) Then
                ' The prefix comes from the methodSettingsVerificationMessages group of the
                ' message manager, looked up by the key given here.
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidTemperatureBeforeRun") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useTemperatureAfterRunUsed Then
            innerMessage = New Text.StringBuilder()
            If Not _temperatureAfterRunUsed.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidTemperatureAfterRun") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useTemperatureAfterRun Then
            innerMessage = New Text.StringBuilder()
            If Not _temperatureAfterRun.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidTemperatureAfterRun") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        ' Temperature Control; Method Wizard
        If _useRackTemperature Then
            innerMessage = New Text.StringBuilder()
            If Not _rackTemperature.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidRackTemperature") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        ' The rack temperature varies. BO
        If _useRackTemperatureVaries Then
            ' Tested on its own flag only, which is True just when the rack temperature is also
            ' included.
            innerMessage = New Text.StringBuilder()
            If Not _rackTemperatureVaries.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidRackTemperatureVaries") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useBaseLineFlowBeforeRun Then
            innerMessage = New Text.StringBuilder()
            If Not _baseLineFlow.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidBaselineFlow") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useDataCollectionRate Then
            innerMessage = New Text.StringBuilder()
            If Not _dataCollectionRate.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidDataCollectionRate") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useBufferChangeBeforeRun Then
            innerMessage = New Text.StringBuilder()
            If Not _bufferChange.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidBufferChange") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useConcentrationUnit Then
            innerMessage = New Text.StringBuilder()
            If Not _concentrationUnit.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidConcentrationUnit") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useMoleculeWeightUnit Then
            innerMessage = New Text.StringBuilder()
            If Not _moleculeWeightUnit.Value.Verify(innerMessage) Then
                message.Append( _
                    MessageManager.Instance.GetMessageText( "methodSettingsVerificationMessages", "invalidMoleculeweightUnit") + _
                    innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useSampleRackName Then
            innerMessage = New Text.StringBuilder()
            If Not _sampleRackName.Value.Verify(innerMessage) Then
                ' Sample rack name and evaluation purpose use their UiText plus ": " as the prefix
                ' instead of a message-manager text.
                message.Append(_sampleRackName.UiText + ": " + innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useEvaluationPurpose Then
            innerMessage = New Text.StringBuilder()
            If Not _evaluationPurpose.Value.Verify(innerMessage) Then
                message.Append(_evaluationPurpose.UiText + ": " + innerMessage.ToString + Environment.NewLine)
                result = False
            End If
        End If
        If _useDetection Then
            ' Detection writes its own text straight into message, without a prefix from this
            ' method.
            If Not Detection.Verify(message) Then
                result = False
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Adds one attribute to workElement. The attribute is created by document, so workElement must
    ''' belong to that same document, or Append raises ArgumentException.
    ''' </summary>
    Protected Shared Sub AppendAttribute( _
        ByVal document As System.Xml.XmlDocument, _
        ByVal workElement As System.Xml.XmlElement, _
        ByVal attributeName As String, _
        ByVal value As String )
        Dim node As Xml.XmlAttribute = document.CreateAttribute(attributeName)
        node.Value = value
        workElement.Attributes.Append(node)
    End Sub
End Class
