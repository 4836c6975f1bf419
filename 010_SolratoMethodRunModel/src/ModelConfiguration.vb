' Holds the settings that steer a method run: the command path, rule and main DLL names, block
' types ordered by position, a report point model, and many KeyValueList groups for temperature,
' flow, buffer, units, detection and generic settings. Each value is written through a Friend Set
' method or property and read back through a matching read-only property, so code in the assembly
' fills it and other code reads it. The constructor creates only the block type list, so every
' other reference field is Nothing and every Boolean is False until its setter runs.
' GenericSetting is a separate named string setting that starts at its default value and can be
' cloned.
Imports Solrato.MethodRun.Util

Friend Class ModelConfiguration
    Private _commandPath As String
    Private _listOfCommands As ArrayList
    Private _ruleDll As String
    Private _methodMainDll As String
    ''' <summary>
    ''' Keyed by integer list position with the block type name as the value, so enumeration yields
    ''' names in ascending position order, not in the order they were added.
    ''' </summary>
    Private _blockTypes As SortedList
    Private _reportPointModel As ReportPoints.ReportPointModel
    Private _prefixForDefaultBlockNames As String
    Private _temperatureBeforeRun As KeyValueList
    Private _temperatureAfterRun As KeyValueList
    Private _temperatureAfterRunUsed As KeyValueList
    Private _rackTemperature As KeyValueList
    Private _rackTemperatureVaries As KeyValueList
    Private _baselineFlow As KeyValueList
    Private _dataCollectionRate As KeyValueList
    Private _changeBuffer As KeyValueList
    Private _concentrationUnit As KeyValueList
    Private _moleculeWeightUnit As KeyValueList
    Private _sampleRackName As KeyValueList
    Private _methodSettingDetection As KeyValueList
    Private _blockTemperature As KeyValueList
    Private _blockRefresh As KeyValueList
    Private _blockBaselineFlow As KeyValueList
    Private _blockBufferChange As KeyValueList
    Private _blockNormalizeOnTemperatureChange As KeyValueList
    Private _runSettingsRefresh As KeyValueList
    Private _runSettingsNormalize As KeyValueList
    Private _runSettingsChangeAllSolutions As KeyValueList
    Private _runSettingDetection As KeyValueList
    Private _genericSettings As KeyValueList
    Private _evaluationPurpose As KeyValueList
    Private _defaultVariableMethodMode As Boolean
    Private _usePrepareRunProtocol As Boolean
    Private _useBufferKeyword As Boolean


    Friend ReadOnly Property commandPath() As String
        Get
            Return _commandPath
        End Get
    End Property
    ''' <summary>
    ''' Returns the live SortedList rather than a copy, so a caller that adds or removes entries
    ''' changes this configuration directly.
    ''' </summary>
    Friend ReadOnly Property blockTypes() As SortedList
        Get
            Return _blockTypes
        End Get
    End Property
    Friend ReadOnly Property reportPointModel() As ReportPoints.ReportPointModel
        Get
            Return _reportPointModel
        End Get
    End Property

    Friend ReadOnly Property PrefixForDefaultBlockNames() As String
        Get
            Return _prefixForDefaultBlockNames
        End Get
    End Property
    Friend ReadOnly Property ruleDll() As String
        Get
            Return _ruleDll
        End Get
    End Property
    Friend ReadOnly Property methodMainDll() As String
        Get
            Return _methodMainDll
        End Get
    End Property

    Friend ReadOnly Property temperatureBeforeRun() As KeyValueList
        Get
            Return _temperatureBeforeRun
        End Get
    End Property
    Friend ReadOnly Property temperatureAfterRun() As KeyValueList
        Get
            Return _temperatureAfterRun
        End Get
    End Property

    Friend ReadOnly Property temperatureAfterRunUsed() As KeyValueList
        Get
            Return _temperatureAfterRunUsed
        End Get
    End Property

    Friend ReadOnly Property rackTemperature() As KeyValueList
        Get
            Return _rackTemperature
        End Get
    End Property
    Friend ReadOnly Property rackTemperatureVaries() As KeyValueList
        Get
            Return _rackTemperatureVaries
        End Get
    End Property
    Friend ReadOnly Property baselineFlow() As KeyValueList
        Get
            Return _baselineFlow
        End Get
    End Property
    Friend ReadOnly Property dataCollectionRate() As KeyValueList
        Get
            Return _dataCollectionRate
        End Get
    End Property
    Friend ReadOnly Property changeBuffer() As KeyValueList
        Get
            Return _changeBuffer
        End Get
    End Property
    Friend ReadOnly Property blockRefresh() As KeyValueList
        Get
            Return _blockRefresh
        End Get
    End Property
    Friend ReadOnly Property blockTemperature() As KeyValueList
        Get
            Return _blockTemperature
        End Get
    End Property
    Friend ReadOnly Property blockBaselineFlow() As KeyValueList
        Get
            Return _blockBaselineFlow
        End Get
    End Property
    Friend ReadOnly Property blockBufferChange() As KeyValueList
        Get
            Return _blockBufferChange
        End Get
    End Property
    Friend ReadOnly Property blockNormalizeOnTemperatureChange() As KeyValueList
        Get
            Return _blockNormalizeOnTemperatureChange
        End Get
    End Property

    Friend ReadOnly Property concentrationUnit() As KeyValueList
        Get
            Return _concentrationUnit
        End Get
    End Property
    Friend ReadOnly Property moleculeWeightUnit() As KeyValueList
        Get
            Return _moleculeWeightUnit
        End Get
    End Property
    Friend ReadOnly Property sampleRackName() As KeyValueList
        Get
            Return _sampleRackName
        End Get
    End Property
    Friend ReadOnly Property EvaluationPurpose() As KeyValueList
        Get
            Return _evaluationPurpose
        End Get
    End Property
    Friend ReadOnly Property runSettingsRefresh() As KeyValueList
        Get
            Return _runSettingsRefresh
        End Get
    End Property
    Friend ReadOnly Property runSettingsNormalize() As KeyValueList
        Get
            Return _runSettingsNormalize
        End Get
    End Property
    Friend ReadOnly Property runSettingsChangeAllSolutions() As KeyValueList
        Get
            Return _runSettingsChangeAllSolutions
        End Get
    End Property
    Friend ReadOnly Property methodSettingDetection() As KeyValueList
        Get
            Return _methodSettingDetection
        End Get
    End Property
    Friend ReadOnly Property runSettingDetection() As KeyValueList
        Get
            Return _runSettingDetection
        End Get
    End Property

    Friend ReadOnly Property GenericMethodSettings() As KeyValueList
        Get
            Return _genericSettings
        End Get
    End Property

    ''' <summary>
    ''' Friend and write-only, while DefaultVariableMethodMode below is Public and read-only, so
    ''' code outside the assembly can read the mode but only this assembly can change it.
    ''' </summary>
    Friend WriteOnly Property SetDefaultVariableMethodMode() As Boolean
        Set(ByVal Value As Boolean)
            _defaultVariableMethodMode = Value
        End Set
    End Property
    ''' <summary>
    ''' False until SetDefaultVariableMethodMode is assigned, since the constructor leaves the field
    ''' at its default.
    ''' </summary>
    Public ReadOnly Property DefaultVariableMethodMode() As Boolean
        Get
            Return _defaultVariableMethodMode
        End Get
    End Property
    Friend Property UsePrepareRunProtocol() As Boolean
        Get
            Return _usePrepareRunProtocol
        End Get
        Set(ByVal Value As Boolean)
            _usePrepareRunProtocol = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike most settings here, this one has a Friend setter and is not created by the
    ''' constructor, so it returns Nothing until assigned; the getter hands out the stored list
    ''' itself, and a caller's edits to it show up here.
    ''' </summary>
    Friend Property ListOfCommands() As ArrayList
        Get
            Return _listOfCommands
        End Get
        Set(ByVal Value As ArrayList)
            _listOfCommands = Value
        End Set
    End Property

    Friend Property UseBufferKeyword() As Boolean
        Get
            Return _useBufferKeyword
        End Get
        Set(ByVal Value As Boolean)
            _useBufferKeyword = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the block type list is created here; ClearBlockTypes and AddBlockType depend on it and
    ''' would fail with a null reference without it, while every other setting stays unset until its
    ''' setter is called.
    ''' </summary>
    Public Sub New()
        _blockTypes = New SortedList
    End Sub

    Friend Sub SetCommandPath(ByVal pathToCommands As String)
        _commandPath = pathToCommands
    End Sub

    ''' <summary>
    ''' Empties the existing list instead of replacing it, so any reference a caller got earlier
    ''' from blockTypes sees the cleared state.
    ''' </summary>
    Friend Sub ClearBlockTypes()
        _blockTypes.Clear()
    End Sub

    ''' <summary>
    ''' Position is the key and name the value, so a position already present makes SortedList.Add
    ''' throw an ArgumentException, while the same name at two positions is accepted. Example:
    ''' AddBlockType("A", 2) then AddBlockType("B", 1) enumerates B first, then A.
    ''' </summary>
    Friend Sub AddBlockType(ByVal name As String, ByVal listPosition As Integer)
        _blockTypes.Add(listPosition, name)
    End Sub

    Friend Sub SetReportPointModel(ByVal reportPointModelType As Integer)
        ' CType accepts any integer, including one that matches no ReportPointModel member; such a
        ' value converts without error and is then rejected by the check below.
        _reportPointModel = CType(reportPointModelType, ReportPoints.ReportPointModel)
        ' Only NoReportPoints and RelateToPreviousBaseLine pass; every other model throws a
        ' ConfigurationErrorsException. The field is assigned before this test, so after the
        ' throw it still holds the rejected model.
        If _reportPointModel <> ReportPoints.ReportPointModel.NoReportPoints And _
            reportPointModel <> ReportPoints.ReportPointModel.RelateToPreviousBaseLine Then
            Throw New System.Configuration.ConfigurationErrorsException("Given report point model is not implemented!")
        End If
    End Sub

    Friend Sub SetPrefixForDefaultBlockNames(ByVal blockNamePrefix As String)
        _prefixForDefaultBlockNames = blockNamePrefix
    End Sub

    Friend Sub setRuleDll(ByVal rule As String)
        _ruleDll = rule
    End Sub
    Friend Sub setMethodMainDll(ByVal methodMain As String)
        _methodMainDll = methodMain
    End Sub

    ''' <summary>
    ''' This setter and every other KeyValueList setter below assign the argument to a single field
    ''' with no check, so passing Nothing is accepted and the matching property then returns
    ''' Nothing.
    ''' </summary>
    Friend Sub SetTemperatureBeforeRun(ByVal temperatureBeforeRunSettings As KeyValueList)
        _temperatureBeforeRun = temperatureBeforeRunSettings
    End Sub
    Friend Sub SetTemperatureAfterRun(ByVal temperatureAfterRunSettings As KeyValueList)
        _temperatureAfterRun = temperatureAfterRunSettings
    End Sub
    Friend Sub SetTemperatureAfterRunUsed(ByVal temperatureAfterRunUsedSettings As KeyValueList)
        _temperatureAfterRunUsed = temperatureAfterRunUsedSettings
    End Sub
    Friend Sub SetRackTemperature(ByVal rackTemperatureSettings As KeyValueList)
        _rackTemperature = rackTemperatureSettings
    End Sub
    Friend Sub SetRackTemperatureVaries(ByVal rackTemperatureVariesSettings As KeyValueList)
        _rackTemperatureVaries = rackTemperatureVariesSettings
    End Sub
    Friend Sub SetBaseLineFlow(ByVal baselineFlowSettings As KeyValueList)
        _baselineFlow = baselineFlowSettings
    End Sub
    Friend Sub SetDataCollectionRate(ByVal dataCollectionRateSettings As KeyValueList)
        _dataCollectionRate = dataCollectionRateSettings
    End Sub
    Friend Sub SetChangeBuffer(ByVal changeBufferSettings As KeyValueList)
        _changeBuffer = changeBufferSettings
    End Sub
    Friend Sub SetBlockRefresh(ByVal blockRefreshSettings As KeyValueList)
        _blockRefresh = blockRefreshSettings
    End Sub
    Friend Sub SetBlockTemperature(ByVal blockTemperatureSettings As KeyValueList)
        _blockTemperature = blockTemperatureSettings
    End Sub
    Friend Sub SetBlockNormalizeOnTemperatureChange(ByVal blockNormalizeSettings As KeyValueList)
        _blockNormalizeOnTemperatureChange = blockNormalizeSettings
    End Sub
    Friend Sub SetBlockBaseLineFlow(ByVal blockBaselineFlowSettings As KeyValueList)
        _blockBaselineFlow = blockBaselineFlowSettings
    End Sub
    Friend Sub SetBlockBufferChange(ByVal blockBufferChangeSettings As KeyValueList)
        _blockBufferChange = blockBufferChangeSettings
    End Sub

    Friend Sub SetConcentrationUnit(ByVal concentrationUnitSettings As KeyValueList)
        _concentrationUnit = concentrationUnitSettings
    End Sub
    Friend Sub SetSampleRackName(ByVal sampleRackNameSettings As KeyValueList)
        _sampleRackName = sampleRackNameSettings
    End Sub
    Friend Sub SetEvaluationPurpose(ByVal evaluationPurpose As KeyValueList)
        _evaluationPurpose = evaluationPurpose
    End Sub
    Friend Sub SetMoleculeWeightUnit(ByVal moleculeWeightSettings As KeyValueList)
        _moleculeWeightUnit = moleculeWeightSettings
    End Sub
    Friend Sub SetRunSettingsRefresh(ByVal runSettingsRefreshSettings As KeyValueList)
        _runSettingsRefresh = runSettingsRefreshSettings
    End Sub
    Friend Sub SetRunSettingsNormalize(ByVal runSettingsNormalizeSettings As KeyValueList)
        _runSettingsNormalize = runSettingsNormalizeSettings
    End Sub
    Friend Sub SetRunSettingsChangeAllSolution(ByVal runSettingsChangeAllSolutionSettings As KeyValueList)
        _runSettingsChangeAllSolutions = runSettingsChangeAllSolutionSettings
    End Sub
    Friend Sub SetMethodSettingDetection(ByVal detectionSettings As KeyValueList)
        _methodSettingDetection = detectionSettings
    End Sub
    Friend Sub SetRunSettingsDetection(ByVal detectionSettings As KeyValueList)
        _runSettingDetection = detectionSettings
    End Sub

    ''' <summary>
    ''' Stored as given and read back through GenericMethodSettings; the field and property names
    ''' differ from this method's name, which matters when searching for uses.
    ''' </summary>
    Friend Sub SetGenericMethodSettings(ByVal genericSettings As KeyValueList)
        _genericSettings = genericSettings
    End Sub

End Class

''' <summary>
''' One named setting whose name, description and default value are fixed at construction, while
''' Value can be changed afterwards; all four are plain strings.
''' </summary>
Public Class GenericSetting
    Implements ICloneable

    Private _description As String
    Private _name As String
    Private _defaultValue As String
    Private _value As String

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property

#Region "Constructor"

    ''' <summary>
    ''' Private, so a GenericSetting can only be made through the three-argument constructor, which
    ''' ensures name, description and default are always supplied together.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Value starts equal to defaultValue, so a new setting reads as its default until Value is
    ''' assigned; the arguments are stored without checks, so Nothing is kept as given.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal description As String, ByVal defaultValue As String)
        _name = name
        _description = description
        _defaultValue = defaultValue
        _value = defaultValue
    End Sub

#End Region

#Region "ICloneable implementation"

    ''' <summary>
    ''' Builds a fresh instance from the same name, description and default, then copies the current
    ''' value, so the clone keeps any change made to Value rather than going back to the default.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim result As New GenericSetting(_name, _description, _defaultValue)
        ' Without this line the clone would report DefaultValue. Example: a setting made with
        ' default "5" whose Value was set to "7" clones with Value "7"; since strings cannot
        ' change in place, later edits to either object's Value do not affect the other.
        result.Value = _value

        Return result
    End Function

#End Region

End Class
