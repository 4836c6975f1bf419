Option Strict On

Imports System.Reflection
Imports System.Xml

Imports Solrato
Imports Solrato.LogManagement
Imports Solrato.ConfigurationManagement
Imports Solrato.MethodRun.Util
Imports log4net

''' <summary>
''' Manages the MethodRun Model. Use this class when you
''' want to interact with the Method Run Model. 
''' </summary>
Public Class MethodManager
    Implements IDisposable

#Region " Singleton Implementation "

    ''' <summary>
    ''' Shared, and reassigned each time an instance is constructed.
    ''' </summary>
    Private Shared _log As ILog

    Private Shared _Instance As MethodManager

    ''' <summary>
    ''' The singelton instance of the MethodManager class. 
    ''' </summary>
    ''' <value>A reference to the MethodManagerClass object.</value>
    ''' <remarks>The object is initially set</remarks>
    Public Shared ReadOnly Property Instance() As MethodManager
        Get
            ' Created on first access. If the constructor throws, _Instance stays Nothing and
            ' the next access runs the whole construction again.
            If _Instance Is Nothing Then
                _Instance = New MethodManager
            End If
            Return _Instance
        End Get
    End Property

#End Region

#Region " Declarations "

    ' Constants
    Public Const TRUE_STRING As String = "True"
    Public Const FALSE_STRING As String = "False"
    Private Const METHOD_RUN_CONFIGURATION_SECTION_NAME As String = "Solrato.MethodRun.Model/methodRunConfiguration"
    Private Const METHOD_RUN_BLOCK_TYPES As String = "Solrato.MethodRun.Model/BlockTypes"

    '  Private method run constants
    Private Const METHOD_RUN_CONFIG_FILE As String = "MethodRun.Model.dll.config"
    ''' <summary>
    ''' Written into every saved method, run setup and cycle template. Loaders pass on the
    ''' file's own version instead of this one.
    ''' </summary>
    Private Const _CURRENT_METHOD_RUN_VERSION As String = "0.2"
    Private Const _METHOD As String = "method"
    Private Const _METHOD_VERSION_ATTRIBUTE_NAME As String = "methodRunVersion"
    Private Const _METHOD_PREPARE_RUN_INFORMATION_ATTRIBUTE_NAME As String = "prepareRunInformation"
    Private Const _METHOD_RANDOM_SEED As String = "randomSeed"
    Private Const _CONFIGURATION As String = "configuration"
    Private Const _CONFIGURATION_SECTIONS As String = "configSections"
    Private Const _APPLICATION_SETTINGS As String = "appSettings"
    Private Const _SECTION As String = "section"
    Private Const _SECTION_GROUP As String = "sectionGroup"
    Private Const _METHOD_CONCENTRATION_UNIT As String = "methodConcentrationUnit"
    Private Const _CYCLE_TEMPLATE As String = "cycleTemplate"

    ' Import/export fields
    Private Const XML_VERSION As String = "1.0"
    ''' <summary>
    ''' Used in the declaration of every XML document built here.
    ''' </summary>
    Private Const XML_CHAR_SET As String = "iso8859-1"

    Private Const _IMPORT_FILE_VERSION_XML As String = "importFileVersion"
    Private Const _CURRENT_IMPORT_FILE_VERSION_XML As String = "1.0"

    Private Const _IMPORT_FILE_XML As String = "MethodBuilderImport"
    Private Const _ASSAY_STEPS_XML As String = "AssaySteps"
    Private Const _ASSAY_STEP_XML As String = "AssayStep"
    Private Const _SAMPLE_IMPORT_ID_XML As String = "SampleImportId"
    Private Const _RUNDATA_ID_XML As String = "RunData"
    Private Const _NOTES_ID_XML As String = "Notes"

    Private Const _NAME_XML As String = "name"
    Private Const _ID_XML As String = "id"

#End Region

#Region " Private Member Variables "

    Private _cycles As Cycles
    Private _blocks As Blocks
    Private _metadata As MethodMetaData
    Private _methodSettings As MethodSettings
    Private _runSettings As RunSettings
    Private _modelConfiguration As ModelConfiguration
    ''' <summary>
    ''' Nothing until GenerateMethod runs, and again after Reset.
    ''' </summary>
    Private _cycleRunList As CycleRunList
    Private _controlSoftwareAdapterReference As IControlSoftwareAdapter
    ''' <summary>
    ''' Nothing until CmdIfcIniAdapterReference is assigned.
    ''' </summary>
    Private _cmdIfcReader As CmdIfcReader ' hold reference to the Cmd interface inisialization file adapter 
    ''' <summary>
    ''' Nothing until HAconfigReaderAdapterReference is assigned.
    ''' </summary>
    Private _haConfigReader As HAConfigReader ' hold reference to the ha Configuration Adapter
    Private _ruleDll As BaseRule
    Private _generateInstrumentSpecificMdlDll As InstrumentSpecificGenerateMDLBase
    Private _prepareRunInformation As String
    ''' <summary>
    ''' Regenerated on construction and on Reset, saved in run setups and restored from them.
    ''' </summary>
    Private _randomSeed As Integer
    ''' <summary>
    ''' Set by the two-argument ImportDataFromLIMSSystem and read and cleared by the
    ''' three-argument one.
    ''' </summary>
    Private _callToOriginalImportDataFromLIMSSystem As Boolean = False

#End Region

#Region " Events "

    Public Event EventLogMessage(ByVal message As String)
    Public Event ShowErrorMessage(ByVal message As String)

#End Region

#Region " Properties "

    Friend ReadOnly Property Configuration() As ModelConfiguration
        Get
            Return _modelConfiguration
        End Get
    End Property

    Public Property ControlSoftwareAdapterReference() As IControlSoftwareAdapter
        Get
            Return _controlSoftwareAdapterReference
        End Get
        Set(ByVal value As IControlSoftwareAdapter)
            _controlSoftwareAdapterReference = value
        End Set
    End Property

    ''' <summary>
    ''' Each assignment wraps the adapter in a new CmdIfcReader, replacing the previous one.
    ''' </summary>
    Public WriteOnly Property CmdIfcIniAdapterReference() As ICmdIfcReader
        Set(ByVal value As ICmdIfcReader)
            'Create CmdIfcReader object
            _cmdIfcReader = New CmdIfcReader(value)
        End Set
    End Property

    Public ReadOnly Property CmdIfcReader() As CmdIfcReader
        Get
            Return _cmdIfcReader
        End Get
    End Property

    ''' <summary>
    ''' Each assignment wraps the adapter in a new HAConfigReader, replacing the previous one.
    ''' </summary>
    Public WriteOnly Property HAconfigReaderAdapterReference() As IHAconfigReader
        Set(ByVal value As IHAconfigReader)
            'Create HAConfigReader object
            _haConfigReader = New HAConfigReader(value)
        End Set
    End Property

    Public ReadOnly Property HAconfigReader() As HAConfigReader
        Get
            Return _haConfigReader
        End Get
    End Property

    Public ReadOnly Property MaxBlockNameLength() As Integer
        Get
            ' CopyCycle repeats this value as a literal 20 for cycle names, so change them
            ' together.
            Return 20 'Hard coded to limit imposed by the existing file format
        End Get
    End Property

    Public ReadOnly Property useMethodSettingTemperatureBeforeRun() As Boolean
        Get
            Return _methodSettings.useTemperatureBeforeRun
        End Get
    End Property

    Public ReadOnly Property useMethodSettingTemperatureAfterRunUsed() As Boolean
        Get
            Return _methodSettings.useTemperatureAfterRunUsed
        End Get
    End Property

    Public ReadOnly Property useMethodSettingTemperatureAfterRun() As Boolean
        Get
            Return _methodSettings.useTemperatureAfterRun
        End Get
    End Property

    Public ReadOnly Property useMethodSettingRackTemperature() As Boolean
        Get
            Return _methodSettings.useRackTemperature
        End Get
    End Property

    Public ReadOnly Property useMethodSettingRackTemperatureVaries() As Boolean
        Get
            Return _methodSettings.useRackTemperatureVaries
        End Get
    End Property

    Public ReadOnly Property useMethodSettingBaselineFlow() As Boolean
        Get
            Return _methodSettings.useBaseLineFlowBeforeRun
        End Get
    End Property

    Public ReadOnly Property useMethodSettingDataCollectionRate() As Boolean
        Get
            Return _methodSettings.useDataCollectionRate
        End Get
    End Property

    Public ReadOnly Property useMethodSettingBufferChange() As Boolean
        Get
            Return _methodSettings.useBufferChangeBeforeRun
        End Get
    End Property

    Public ReadOnly Property useMethodSettingConcentrationUnit() As Boolean
        Get
            Return _methodSettings.useConcentrationUnit
        End Get
    End Property

    Public ReadOnly Property useMethodSettingSampleRackName() As Boolean
        Get
            Return _methodSettings.useSampleRackName
        End Get
    End Property

    Public ReadOnly Property useMethodSettingEvaluationPurpose() As Boolean
        Get
            Return _methodSettings.useEvaluationPurpose
        End Get
    End Property

    Public ReadOnly Property useMethodSettingMoleculeWeightUnit() As Boolean
        Get
            Return _methodSettings.useMoleculeWeightUnit
        End Get
    End Property

    Public ReadOnly Property useGenericMethodSetting() As Boolean
        Get
            Return _methodSettings.useGenericSettings
        End Get
    End Property

    Public Property MethodSettingEvaluationPurpose() As String
        Get
            Return _methodSettings.EvaluationPurpose
        End Get
        Set(ByVal value As String)
            _methodSettings.SetEvaluationPurpose = value
        End Set
    End Property

    Public Property MethodSettingTemperatureBeforeRunValue() As Integer
        Get
            Return _methodSettings.TemperatureBeforeRun
        End Get
        Set(ByVal value As Integer)
            _methodSettings.SetTemperatureBeforeRun = value
        End Set
    End Property

    Public Property MethodSettingBaselineFlowValue() As Integer
        Get
            Return _methodSettings.BaselineFlow
        End Get
        Set(ByVal value As Integer)
            _methodSettings.SetBaselineFlow = value
        End Set
    End Property

    Public Property MethodSettingDataCollectionRate() As String
        Get
            Return _methodSettings.DataCollectionRate
        End Get
        Set(ByVal value As String)
            _methodSettings.SetDataCollectionRate = value
        End Set
    End Property

    Public ReadOnly Property MethodSettingDataCollectionRateAsInteger() As Integer
        Get
            ' Need to convert from a integer formated string.
            If String.IsNullOrEmpty(MethodSettingDataCollectionRate) Then
                Return 0
            End If
            ' The rate is stored as text and parsed culture-invariantly; "25" gives 25. An
            ' empty or Nothing rate reads as 0, and non-numeric text throws FormatException.
            Return Integer.Parse(MethodSettingDataCollectionRate, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
    Public Property MethodSettingBufferChangeValue() As Boolean
        Get
            Return _methodSettings.BufferChange
        End Get
        Set(ByVal value As Boolean)
            _methodSettings.SetBufferChange = value
        End Set
    End Property

    Public Property MethodSettingsTemperatureAfterRunUsed() As Boolean
        Get
            Return _methodSettings.TemperatureAfterRunUsed
        End Get
        Set(ByVal value As Boolean)
            _methodSettings.SetTemperatureAfterRunUsed = value
        End Set
    End Property

    Public Property MethodSettingTemperatureAfterRunValue() As Integer
        Get
            Return _methodSettings.TemperatureAfterRun
        End Get
        Set(ByVal value As Integer)
            _methodSettings.SetTemperatureAfterRun = value
        End Set
    End Property

    Public Property MethodSettingsRackTemperature() As Integer
        Get
            Return _methodSettings.RackTemperature
        End Get
        Set(ByVal value As Integer)
            _methodSettings.SetRackTemperature = value
        End Set
    End Property

    Public Property MethodSettingsRackTemperatureVaries() As Boolean
        Get
            Return _methodSettings.RackTemperatureVaries
        End Get
        Set(ByVal value As Boolean)
            _methodSettings.SetRackTemperatureVaries = value
        End Set
    End Property

    Public Property MethodSettingConcentrationUnitValue() As String
        Get
            Return _methodSettings.ConcentrationUnit
        End Get
        Set(ByVal value As String)
            _methodSettings.SetConcentrationUnit = value
        End Set
    End Property

    Public Property MethodSettingSampleRackName() As String
        Get
            Return _methodSettings.SampleRackName
        End Get
        Set(ByVal value As String)
            _methodSettings.SetSampleRackName = value
        End Set
    End Property

    Public Property MethodSettingMoleculeWeightUnitValue() As String
        Get
            Return _methodSettings.MoleculeWeightUnit
        End Get
        Set(ByVal value As String)
            _methodSettings.SetMoleculeWeightUnit = value
        End Set
    End Property

    Public ReadOnly Property UseRunSettingChangeAllSolutions() As Boolean
        Get
            Return _runSettings.useChangeAllSolutions
        End Get
    End Property

    Public ReadOnly Property UseRunSettingNormalize() As Boolean
        Get
            Return _runSettings.useNormalize
        End Get
    End Property

    Public ReadOnly Property UseRunSettingRefresh() As Boolean
        Get
            Return _runSettings.useRefresh
        End Get
    End Property

    Public Property RunSettingChangeAllSolutions() As Boolean
        Get
            Return _runSettings.ChangeAllSolutions
        End Get
        Set(ByVal value As Boolean)
            _runSettings.SetChangeAllSolutions = value
        End Set
    End Property

    Public Property RunSettingNormalize() As Boolean
        Get
            Return _runSettings.Normalize
        End Get
        Set(ByVal value As Boolean)
            _runSettings.SetNormalize = value
        End Set
    End Property

    Public Property RunSettingRefresh() As Boolean
        Get
            Return _runSettings.Refresh
        End Get
        Set(ByVal value As Boolean)
            _runSettings.SetRefresh = value
        End Set
    End Property

    Public Property PrepareRunInformation() As String
        Get
            Return _prepareRunInformation
        End Get
        Set(ByVal value As String)
            _prepareRunInformation = value
        End Set
    End Property

    Public ReadOnly Property InstrumentSpecificMdlDll() As InstrumentSpecificGenerateMDLBase
        Get
            Return _generateInstrumentSpecificMdlDll
        End Get
    End Property

    Friend ReadOnly Property MethodSettingsItem() As MethodSettings
        Get
            Return _methodSettings
        End Get
    End Property

    Friend ReadOnly Property RunSettingsItem() As RunSettings
        Get
            Return _runSettings
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return _CURRENT_METHOD_RUN_VERSION
        End Get
    End Property

    Friend Property RandomSeed() As Integer
        Get
            Return _randomSeed
        End Get
        Set(ByVal value As Integer)
            _randomSeed = value
        End Set
    End Property

    Public ReadOnly Property GenericMethodSettings() As KeyValueList
        Get
            Return _methodSettings.GenericSettings
        End Get
    End Property

#End Region

#Region " Constructor / Dispose "

    Private Sub New()
        Try
            ' The logger is created first because later failure paths and Dispose write
            ' through it.
            _log = LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            _log.Debug("Creating singleton " + MyBase.GetType().ToString)
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create logger.", ex)
        End Try

        ' The configuration section must be read before Initialize, which takes the module
        ' paths from it. It must also come before the settings objects, which are built from
        ' it.
        _modelConfiguration = CType(ConfigurationManager.Instance.GetSection(METHOD_RUN_CONFIGURATION_SECTION_NAME), ModelConfiguration)
        If _modelConfiguration Is Nothing Then
            Throw New CriticalModelException("MethodManager.New: Initialize() failed. The " & METHOD_RUN_CONFIGURATION_SECTION_NAME & " section not found. Verify that the model configuration file " & Assembly.GetExecutingAssembly().GetName().Name & ".dll.config exists.")
        End If
        Try
            ' Initialize loads the commands and both modules. Any failure there aborts
            ' construction.
            Initialize()
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Initialize() failed (" & ex.Message & ")", ex)
        End Try

        Try
            _blocks = New Blocks
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create Blocks.", ex)
        End Try

        Try
            _cycles = New Cycles
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create Cycles.", ex)
        End Try

        Try
            _metadata = New MethodMetaData
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create MethodMetaData.", ex)
        End Try
        Try
            _methodSettings = New MethodSettings(_modelConfiguration)
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create MethodSettings.", ex)
        End Try

        Try
            _runSettings = New RunSettings(_modelConfiguration)
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to create RunSettings.", ex)
        End Try

    End Sub

    ''' <summary>
    '''  Gets the name of the ligand selected for a chip position, or
    '''  returns "N/A" in any situation where a ligand name is not defined.
    ''' </summary>
    ''' <param name="flowCell"> The number of the flow cell being queried (1 or 2).</param>
    ''' <param name="spot"> The number of the channel within the flow cell being queried (1-4). </param>
    ''' <returns>Returns the name of the ligand, or "N/A"</returns>
    Public Function GetLigandName(ByVal flowCell As Integer, ByVal spot As Integer) As String
        ' Without a control software adapter, every position reads "N/A".
        If Not _controlSoftwareAdapterReference Is Nothing Then
            Return _controlSoftwareAdapterReference.GetLigandName(flowCell, spot)
        Else
            Return "N/A"
        End If
    End Function

#End Region

#Region " IDisposable Members "

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated Dispose calls do nothing.
        If Me.disposedValue = False Then
            ' Release unmanaged resources 
            ' Release managed resources
            _log.Debug("Disposing singleton " + MyBase.GetType().ToString)
            ' Clearing the shared reference makes the next Instance access build a new
            ' manager, which reads the configuration and loads the modules again.
            _Instance = Nothing
        End If
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement 
    ' the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in
        ' Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Resets the method. Calling Reset will throw away everything in the current method.
    ''' </summary>
    Public Sub Reset()

        ' The run engine is reset first so that it drops the cycle run list discarded below.
        MethodRunEngine.Instance.Reset()
        _methodSettings = Nothing
        _methodSettings = New MethodSettings(_modelConfiguration)
        _runSettings = Nothing
        _runSettings = New RunSettings(_modelConfiguration)
        ' GeneratePositions and GetPositionsFromRackEditor use this list, so GenerateMethod
        ' must run again after a reset before either is called.
        _cycleRunList = Nothing
        _prepareRunInformation = ""

        ' Cycles and blocks are reset before being replaced, so the old collections are
        ' emptied even if something else still refers to them.
        _cycles.Reset()
        _cycles = Nothing
        _cycles = New Cycles()

        _blocks.Reset()
        _blocks = Nothing
        _blocks = New Blocks()

        ' Each reset draws a new seed; LoadRunSetup may overwrite it.
        Dim rand As New Random()
        RandomSeed = rand.Next

    End Sub

    Public Sub GenerateMethod()
        ' After this call the stored list and the run engine always hold the same list.
        _cycleRunList = CodeGenerator.GenerateMethod(_cycles, _blocks)
        MethodRunEngine.Instance.MethodList = _cycleRunList
    End Sub
    Public Function SimulateMethodGeneration(ByVal cycleCounters As ArrayList) As CycleRunList
        ' The result is only returned; _cycleRunList and the run engine are left unchanged.
        Return CodeGenerator.SimulateMethodGeneration(_cycles, _blocks, cycleCounters)
    End Function

    Public Function GeneratePositions(ByVal asEnteredOrder As Boolean) As Boolean
        Dim positions As New Positions
        ' Requires a prior GenerateMethod and a control software adapter. Neither is checked
        ' for Nothing here.
        positions.CreatePosition(_cycleRunList, asEnteredOrder)
        If Not _controlSoftwareAdapterReference.GeneratePositions(positions) Then
            Return False
        Else
            ' Solution names are written back only when the adapter reports success. On False
            ' the cycle instances are left unchanged.
            positions.UpdateCycleInstancesWithSolutionNames(_cycleRunList)
            Return True
        End If
    End Function

    Public Sub GetPositionsFromRackEditor(ByVal asEnteredOrder As Boolean)
        Dim positions As New Positions
        ' Same preconditions as GeneratePositions. Here the adapter's result is not checked
        ' and positions are always written back.
        positions.CreatePosition(_cycleRunList, asEnteredOrder)
        _controlSoftwareAdapterReference.GetPositions(positions)
        positions.UpdateCycleInstancesWithPosition(_cycleRunList)
    End Sub

    ''' <summary>
    ''' Connects a Block with a Cycletype.
    ''' </summary>
    ''' <param name="blockId">Identifies the Block.</param>
    ''' <param name="cycleId">Identifies the Cycletype.</param>
    ''' <param name="message">a list of messages to be shown in the GUI.</param>
    Public Function ConnectBlockToCycle(ByVal blockId As String, ByVal cycleId As String, ByRef message As System.Text.StringBuilder) As Boolean
        ' An unknown block or cycle id returns False without adding anything to message.
        Dim block As Block = _blocks.GetBlock(blockId)
        If block Is Nothing Then
            Return False
        End If
        Dim cycle As Cycle = _cycles.GetCycle(cycleId)
        If cycle Is Nothing Then
            Return False
        End If
        block.ConnectCycle(cycle)

        Return True
    End Function

    ''' <summary>
    ''' Inserts a new block, with a default blockname.
    ''' </summary>
    ''' <returns>The id of the new Block.</returns>
    Public Function InsertBlock() As String
        ' The id is taken before insertion. If the collection rejects the block, Nothing is
        ' returned.
        Dim blockId As String = _blocks.GetNextFreeBlockId()
        ' Default names use the prefix from the model configuration.
        Dim blockName As String = _blocks.GetNewDefaultBlockName(_modelConfiguration.PrefixForDefaultBlockNames)
        Dim block As New Block(blockName, blockId)
        If Not _blocks.InsertBlock(block) Then
            Return Nothing
        End If
        Return blockId
    End Function

    ''' <summary>
    ''' Inserts a new Block to the end of the Block list, with the specified name.
    ''' </summary>
    ''' <returns>The id of the new Block.</returns>
    Public Function InsertBlock(ByVal blockName As String) As String
        Dim blockId As String = _blocks.GetNextFreeBlockId
        Dim block As New Block(blockName, blockId)
        If Not _blocks.InsertBlock(block) Then
            Return Nothing
        End If
        Return blockId
    End Function

    ''' <summary>
    ''' Inserts a new Block and names according to the parameter.
    ''' </summary>
    ''' <param name="blockName">The name of the new Block</param>
    ''' <param name="positionId">Identifies the Block where the new Block will be 
    ''' inserted before(or after) depending on the setting of the <c>before</c>
    '''  parameter.</param>
    ''' <param name="before">Determines whether the insertion is made before or after 
    ''' the Block specified by <c>positionId</c>.</param>
    ''' <returns>The id of the new Block.</returns>
    Public Function InsertBlock(ByVal blockName As String, ByVal positionId As String, _
                                ByVal before As Boolean) As String
        Dim blockId As String = _blocks.GetNextFreeBlockId
        Dim block As New Block(blockName, blockId)
        If Not _blocks.InsertBlock(positionId, block, before) Then
            Return Nothing
        End If
        Return blockId
    End Function

    ''' <summary>
    ''' Removes a Block from a Method.
    ''' </summary>
    ''' <param name="blockId">Identifies the Block.</param>
    ''' <returns>True if the Block was removed, otherwise false.</returns>
    ''' <remarks>The Block needs to be diconnected from its CycleInstance before removed.</remarks>
    Public Function RemoveBlock(ByVal blockId As String) As Boolean
        ' A block that another block reoccurs in cannot be removed. The caller gets False and
        ' nothing changes.
        If Not AnyRelatedBlock(blockId) Then
            ' The cycle connection is dropped before the block leaves the collection.
            DisconnectBlockFromCycle(blockId)
            Return _blocks.RemoveBlock(blockId)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies an existing Block. The Block will be named "Copy of <c>originalBlockName</c>"
    ''' Any Block with a When statement refering to the original Block, will
    ''' not be referring to the copy.
    ''' </summary>
    ''' <param name="originalBlockId">Identifies the Block.</param>
    ''' <returns>The id of the copy, null (there is no result) if the copy
    ''' failed because of the name limitations.</returns>
    Public Function CopyBlock(ByVal originalBlockId As String) As String
        ' originalBlockId must exist; an unknown id fails when the name is read below.
        Dim originalBlock As Block = _blocks.GetBlock(originalBlockId)
        Dim uniqueName As Boolean = False
        Dim counter As Integer = 1
        Dim newBlockName As String

        ' The loop ends only through the Return below. Each pass tries the next counter value.
        While Not uniqueName
            If counter = 1 Then
                newBlockName = "Copy of " & originalBlock.Name
            Else
                newBlockName = "Copy (" & counter & ") of " & originalBlock.Name
            End If

            ' Example: for "Association Phase" the first pass gives "Copy of Association " and
            ' the second gives "Copy (2) of Associat".
            If newBlockName.Length > MaxBlockNameLength Then
                newBlockName = newBlockName.Substring(0, MaxBlockNameLength)
            End If
            If Not _blocks.BlockNameExist(newBlockName) Then
                Return _blocks.CopyBlock(originalBlockId, newBlockName)
            End If
            counter += 1
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves an Assay Step in the Method to a new position relative to another Block in the Method.
    ''' </summary>
    ''' <param name="blockId">Identifies the Block to be moved.</param>
    ''' <param name="positionBlockId">Identifies the Block used to determine where (relative 
    ''' to) the moved Block should be inserted into the list.</param>
    ''' <param name="before">Determines whether the new position of the Block is before (True) 
    ''' or after(False) the Block specified by "id".</param>
    ''' <returns>True if move was successful, otherwise false.</returns>
    Friend Function MoveBlock( _
                ByVal blockId As String, _
                ByVal positionBlockId As String, _
                ByVal before As Boolean) As Boolean

        Return _blocks.MoveBlock(blockId, positionBlockId, before)
    End Function

    ''' <summary>
    ''' Makes an Assay Step Step reoccurring. The Assay Step will occur in the same 
    ''' Block as it is already stored.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Assay Step to be ,moved.</param>
    ''' <returns>True upon success, otherwise false.</returns>
    Public Function SetBlockAsReoccurring(ByVal idOfBlockToMove As String) As Boolean
        Return _blocks.SetBlockAsReoccurring(idOfBlockToMove)
    End Function

    ''' <summary>
    ''' Makes an Assay Step Step reoccurring. The Assay Step will occur in the 
    ''' Assay Step <c>idOfBlockToReoccurIn</c> occurs.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Block to be moved.</param>
    ''' <param name="idOfBlockToReoccurIn">Identifies the Block the first Block will 
    ''' reoccur in.</param>
    ''' <returns>True upon success, otherwise false.</returns>
    Public Function SetBlockAsReoccurring( _
                ByVal idOfBlockToMove As String, _
                ByVal idOfBlockToReoccurIn As String) As Boolean

        Return _blocks.SetBlockAsReoccurring(idOfBlockToMove, idOfBlockToReoccurIn)
    End Function

    ''' <summary>
    ''' Makes an Assay Step reoccurring within the Method and moves it to a new position
    ''' relative to another Block in the Method.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Block to be moved.</param>
    ''' <param name="idOfBlockToReoccurIn">Identifies the Block the 
    ''' <c>idOfBlockToMove</c> Block will reoccur in.</param>
    ''' <param name="positionRelativeToBlockId">Identifies the Block used to determine where 
    ''' (relative to) the moved Block should be inserted into the list.</param>
    ''' <param name="before">Determines whether the new position of the Block is
    ''' before (True) or after(False) the Block specified by "<c>positionRelativeToBlockId</c>".</param>
    ''' <returns>True upon success, false otherwise.</returns>
    Public Function SetBlockAsReoccurring( _
                ByVal idOfBlockToMove As String, _
                ByVal idOfBlockToReoccurIn As String, _
                ByVal positionRelativeToBlockId As String, _
                ByVal before As Boolean) As Boolean

        Return _blocks.SetBlockAsReoccurring(idOfBlockToMove, idOfBlockToReoccurIn, _
                                             positionRelativeToBlockId, before)
    End Function

    ''' <summary>
    ''' Makes an Assay Step Step top level and moves it to a new position relative 
    ''' to another top level Block.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Block to be moved.</param>
    ''' <param name="positionRelativeToBlockId">Identifies the top level Block used to 
    ''' determine where (relative to) the moved to Block should be inserted into the list.</param>
    ''' <param name="before">Determines whether the new position of the Block is
    '''  before (True) or after(False) the top level Block specified by "id".</param>
    ''' <returns>True if the Block is set as top level, false otherwise. </returns>
    Public Function SetBlockAsTopLevel( _
                ByVal idOfBlockToMove As String, _
                ByVal positionRelativeToBlockId As String, _
                ByVal before As Boolean) As Boolean
        Return _blocks.SetBlockAsTopLevel(idOfBlockToMove, positionRelativeToBlockId, before)
    End Function

    ''' <summary>
    ''' Makes an Assay Step Step top level.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Block to be moved.</param>
    ''' <returns>True if Block is set as top level, false otherwise.</returns>
    Public Function SetBlockAsTopLevel(ByVal idOfBlockToMove As String) As Boolean
        Return _blocks.SetBlockAsTopLevel(idOfBlockToMove)
    End Function

    ''' <summary>
    ''' Moves an Assay Step up or down one step.
    ''' </summary>
    ''' <param name="idOfBlockToMove">Identifies the Block to be moved.</param>
    ''' <param name="direction">Direction the item should move.</param>
    ''' <returns>True upon success, otherwise false.</returns>
    Public Function MoveBlock( _
                ByVal idOfBlockToMove As String, _
                ByVal direction As MoveDirection) As Boolean

        Return _blocks.MoveBlock(idOfBlockToMove, direction)
    End Function

    ''' <summary>
    ''' Inserts a new CycleType. The CycleType will be named "<c>New Cycletype</c>".
    ''' </summary>
    ''' <returns>The id (<c>GUID</c>) of the new Cycletype.</returns>
    Public Function InsertCycle() As String
        Dim cycleId As String = _cycles.GetNextFreeCycleId()
        Dim cycle As Cycle = New Cycle(cycleId)
        If _cycles.Add(cycle) Then
            Return cycleId
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Disconnects a Block from a CycleType.
    ''' </summary>
    ''' <param name="blockId">Identifies the Block.</param>
    Public Function DisconnectBlockFromCycle(ByVal blockId As String) As Boolean
        Dim block As Block = _blocks.GetBlock(blockId)
        If block Is Nothing Then
            Return False
        End If
        ' Returns True for an existing block whether or not it was connected, and False only
        ' for an unknown id.
        If block.IsBlockConnectedToCycle Then
            block.DisconnectCycle()
        End If
        Return True

    End Function

    ''' <summary>
    '''  Used to disconnect a Cycle from a Block regardless of which object 
    '''  is deleted from the Assay Steps tree.
    ''' </summary>
    ''' <param name="cycleId"> The GUID of the Cycle to be disconnected.</param>
    Friend Sub DisconnectCycleFromBlocks(ByVal cycleId As String)
        Dim block As Block
        For Each block In _blocks.GetBlocks()
            If Not block.CycleReference Is Nothing Then
                ' Blocks without a cycle are skipped. Every block using this cycle id is
                ' disconnected, not only the first.
                If block.CycleReference.Id.Equals(cycleId) Then
                    block.DisconnectCycle()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets a <see cref="KeyValueList"/> containing all the available Blocks in the Method.
    ''' </summary>
    ''' <returns>A KeyValueList containing the Block ids as keys and the Block names as values.</returns>
    Public Function FetchAllBlocks() As KeyValueList
        Dim result As New KeyValueList
        Dim key As String

        ' Entries follow the key order of GetAllBlockKeys.
        For Each key In _blocks.GetAllBlockKeys()
            result.Add(key, _blocks.GetBlock(key).Name)
        Next key

        Return result
    End Function

    ''' <summary>
    ''' Gets a <see cref="KeyValueList"/> containing all the available CycleTypes in the Method.
    ''' </summary>
    ''' <returns>A KeyValueList containing the Cycletype ids as keys and the Cycletype names as values.</returns>
    Public Function FetchAllCycles() As KeyValueList

        Dim result As New KeyValueList
        For i As Int32 = 0 To _cycles.GetCycles().Count - 1
            Dim cycle As Cycle = CType(_cycles.GetCycles().Item(i), Cycle)
            result.Add(cycle.Id, cycle.name)
        Next i

        Return result

    End Function

    ''' <summary>
    ''' Checks if a CycleType with the specified name exists.
    ''' </summary>
    ''' <param name="cycleName">Searched CycleType name.</param>
    ''' <returns>True if CycleType exists, else false.</returns>
    Public Function CheckCycleNameExist(ByVal cycleName As String) As Boolean
        Return _cycles.CycleNameExist(cycleName)
    End Function
    ''' <summary>
    ''' Removes a specific cycle type.
    ''' </summary>
    ''' <param name="cycleId"> The id of the cycle to be removed.</param>
    ''' <returns> True if succesfully removed, false otherwise.</returns>
    ''' <remarks>The CycleType is removed even if Blocks are connected to the CycleType.</remarks>
    Public Function RemoveCycle(ByVal cycleId As String) As Boolean
        ' Connected blocks keep their cycle reference unless DisconnectCycleFromBlocks is
        ' called for this id.
        Return _cycles.Remove(cycleId)
    End Function

    ''' <summary>
    ''' Gets an Assay Setup.
    ''' </summary>
    ''' <param name="blockId">Identifies the Block.</param>
    ''' <returns>A reference to the specified Block adapter object, 
    ''' or <c>Nothing</c> if the Block adapter does not exist.</returns>
    Public Function FetchBlockAdapter(ByVal blockId As String) As BlockAdapter
        Dim block As Block = _blocks.GetBlock(blockId)
        If block Is Nothing Then
            Return Nothing
        Else
            ' A new adapter is created on every call, wrapping the block held in this method.
            Return New BlockAdapter(block)
        End If
    End Function

    ''' <summary>
    ''' Gets a CycleType Template.
    ''' </summary>
    ''' <param name="cycleId">Identifies the CycleType.</param>
    ''' <returns>A reference to the specified CycleType adapter object, 
    ''' or <c>Nothing</c> if the CycleType adapter does not exist.</returns>
    Public Function FetchCycleAdapter(ByVal cycleId As String) As CycleAdapter
        Dim cycle As Cycle = _cycles.GetCycle(cycleId)
        If cycle Is Nothing Then
            Return Nothing
        Else
            Return New CycleAdapter(cycle)
        End If
    End Function

    ''' <summary>
    ''' Loads an XmlDocument from a Method (<c>MethodRun</c>), available through the <see cref="MethodMetaData"/> class, into a Method.
    ''' </summary>
    ''' <param name="document">The document containing the Method.</param>
    Public Sub LoadMethod(ByVal document As XmlDocument)
        ' The XPath "method" matches only when method is the root element.
        Dim methodElement As XmlNode = document.SelectSingleNode(_METHOD)

        If methodElement Is Nothing Then
            Throw New ModelException("MethodManager.LoadMethod: Section does not exist: method")
        End If

        ' Both attributes must be present. A missing one yields Nothing from the attribute
        ' collection and fails on .Value.
        Dim methodVersion As String = methodElement.Attributes(_METHOD_VERSION_ATTRIBUTE_NAME).Value
        PrepareRunInformation = methodElement.Attributes(_METHOD_PREPARE_RUN_INFORMATION_ATTRIBUTE_NAME).Value
        ' The file's version is passed to each loader. Keep the order settings, cycles,
        ' blocks, which is the order SaveMethod writes them.
        _methodSettings.Load(methodElement, methodVersion)
        _cycles.Load(methodElement, methodVersion)
        _blocks.Load(methodElement, methodVersion)


    End Sub

    ''' <summary>
    ''' Saves the complete Method, using create <c>XmlDocument</c> method. Ldans the <see cref="XmlDocument"/> to a method available through the <see cref="MethodMetaData"/> class.
    ''' </summary>
    ''' <returns>The document for the Method.</returns>
    Public Function SaveMethod() As XmlDocument

        Dim document As New XmlDocument
        ' The declaration names ISO-8859-1, and XmlDocument.Save writes the file in the
        ' encoding the declaration names.
        Dim xmlDeclaration As XmlNode = document.CreateXmlDeclaration(XML_VERSION, XML_CHAR_SET, String.Empty)
        document.AppendChild(xmlDeclaration)
        Dim xmlMethodNode As XmlNode = document.CreateElement(_METHOD)
        Dim attribute As XmlAttribute = document.CreateAttribute(_METHOD_VERSION_ATTRIBUTE_NAME)
        ' Always stamps the current version, so a method loaded from an older file is saved as
        ' "0.2".
        attribute.Value = _CURRENT_METHOD_RUN_VERSION
        xmlMethodNode.Attributes.Append(attribute)
        attribute = document.CreateAttribute(_METHOD_PREPARE_RUN_INFORMATION_ATTRIBUTE_NAME)
        attribute.Value = PrepareRunInformation
        xmlMethodNode.Attributes.Append(attribute)
        document.AppendChild(xmlMethodNode)
        _methodSettings.Save(document, xmlMethodNode)
        _cycles.Save(document, xmlMethodNode)
        ' True includes user data; SaveRunSetup passes False.
        _blocks.Save(document, xmlMethodNode, True)
        Return document
    End Function

    ''' <summary>
    ''' Saves run setup.
    ''' </summary>
    ''' <returns>Xml document containing the run setup.</returns>
    ''' <remarks>This method is doing exactly the same thing as SaveMethod, except
    ''' it will only store information for Blocks that are connected to Cycles, and
    ''' doestnot save user data. </remarks>
    Public Function SaveRunSetup() As XmlDocument
        Dim tempNode As XmlNode
        Dim document As New XmlDocument
        Dim xmlDeclaration As XmlNode = document.CreateXmlDeclaration(XML_VERSION, XML_CHAR_SET, String.Empty)
        document.AppendChild(xmlDeclaration)
        Dim xmlMethodNode As XmlNode = document.CreateElement(_METHOD)
        Dim attribute As XmlAttribute = document.CreateAttribute(_METHOD_VERSION_ATTRIBUTE_NAME)
        attribute.Value = _CURRENT_METHOD_RUN_VERSION
        xmlMethodNode.Attributes.Append(attribute)
        attribute = document.CreateAttribute(_METHOD_PREPARE_RUN_INFORMATION_ATTRIBUTE_NAME)
        attribute.Value = PrepareRunInformation
        xmlMethodNode.Attributes.Append(attribute)
        document.AppendChild(xmlMethodNode)

        ' The seed is stored so that LoadRunSetup can restore the same value.
        tempNode = document.CreateElement(_METHOD_RANDOM_SEED)
        tempNode.InnerText = RandomSeed.ToString
        xmlMethodNode.AppendChild(tempNode)


        ' Save method settings (none user data)
        If _methodSettings.useConcentrationUnit Then
            tempNode = document.CreateElement(_METHOD_CONCENTRATION_UNIT)
            tempNode.InnerText = _methodSettings.ConcentrationUnit
            xmlMethodNode.AppendChild(tempNode)
        End If

        ' Save run settings (none user data)
        _runSettings.Save(document, xmlMethodNode)
        ' Save Blocks and their Cycletype (none user data)
        _blocks.Save(document, xmlMethodNode, False)

        Return document

    End Function

    ''' <summary>
    ''' Loads an XmlDocument containing Run Setup information (temperatures, flows etc.)
    ''' into the model.
    ''' </summary>
    ''' <param name="document">The document containing the run setup.</param>
    Public Sub LoadRunSetup(ByVal document As XmlDocument)
        Dim methodElement As XmlNode = document.SelectSingleNode(_METHOD)
        Dim tempNode As XmlNode
        If methodElement Is Nothing Then
            Throw New ModelException("SECTION_DOES_NOT_EXIST method")
        End If
        Dim methodVersion As String = methodElement.Attributes(_METHOD_VERSION_ATTRIBUTE_NAME).Value
        PrepareRunInformation = methodElement.Attributes(_METHOD_PREPARE_RUN_INFORMATION_ATTRIBUTE_NAME).Value
        tempNode = methodElement.SelectSingleNode(_METHOD_RANDOM_SEED)
        ' randomSeed is optional; without it the current seed is kept. CType converts the
        ' text, so non-numeric text throws InvalidCastException.
        If Not tempNode Is Nothing Then
            RandomSeed = CType(tempNode.InnerText, Integer)
        End If

        _runSettings.Load(methodElement, methodVersion)
        ' Only run settings and the blocks' run settings are loaded here; method settings and
        ' cycle types are not.
        _blocks.LoadRunSettings(methodElement, methodVersion)
    End Sub

    ''' <summary>
    '''  Wrapper function for calling the underlying appliation control adapter to 
    '''  return a result report point based on the passed in report point and
    '''  cycle instance selected in the tree view.
    ''' </summary>
    ''' <param name="reportPoint"> The selected report point in string form.</param>
    ''' <param name="cycleInstanceId"> The id of the cycle instance selected in the tree.</param>
    ''' <param name="flowcell"> The flowcell number to get the report point for.</param>
    ''' <returns> A result report point object.</returns>
    ''' <remarks></remarks>
    Public Function GetResultReportPoint(ByVal reportPoint As String, ByVal cycleInstanceId As String, ByVal flowcell As String) As ResultReportPoint
        Dim resultReportPoint As New ResultReportPoint
        If Not ControlSoftwareAdapterReference.GetResultReportPoint(reportPoint, cycleInstanceId, flowcell, CType(resultReportPoint, IResultReportPoint)) Then
            Return Nothing
        Else
            Return resultReportPoint
        End If
    End Function

    ''' <summary>
    ''' Verifies the contents of a Method.
    ''' The Method is checked for consistency and completeness.
    ''' </summary>
    ''' <param name="message">The sting builder for the messages to be shown.</param>
    ''' <param name="verifyMode">Determines if the Method is verified for the Run Setup
    ''' along with the setup (<c>runMode</c>) or just the setup (<c>setupMode</c>).</param>
    ''' <returns>True if no errors,false otherwise.</returns>
    Public Function VerifyMethod(ByRef message As System.Text.StringBuilder, _
                                       ByVal verifyMode As VerificationMode) As Boolean

        ' Every check runs even after a failure, so message collects all problems in one pass.
        Dim result As Boolean = True

        If Not _methodSettings.Verify(message) Then
            result = False
        End If

        If _blocks.GetBlocks().Count < 1 Then
            result = False
            message.Append("At least one assay step must be defined")
        End If


        If Not _blocks.VerifyBlocks(message, verifyMode) Then
            result = False
        End If


        ' Run settings are checked only in runMode.
        If verifyMode = VerificationMode.runMode Then
            If Not _runSettings.Verify(message) Then
                result = False
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Call rule DLL to control if a Block-CycleType connection is allowed.
    ''' </summary>
    ''' <param name="blockId">The Block to be connected to the CycleType.</param>
    ''' <param name="cycleId">The CycleType to be connected to the Block.</param>
    ''' <param name="message">The stringbuilder containing possible error messages.</param>
    ''' <returns>True if the connection is allowed, false otherwise.</returns>
    Public Function VerifyRulesForConnection(ByVal blockId As String, ByVal cycleId As String, ByRef message As System.Text.StringBuilder) As Boolean
        ' Unknown ids throw even when no rule module is loaded.
        Dim cycleType As CycleAdapter = FetchCycleAdapter(cycleId)
        If cycleType Is Nothing Then
            Throw New ModelException("Cycle type does not exist.")
        End If
        Dim assayStep As BlockAdapter = FetchBlockAdapter(blockId)
        If assayStep Is Nothing Then
            Throw New ModelException("Assay setup does not exist.")
        End If

        If _ruleDll Is Nothing Then
            Return True
        End If

        ' Any exception from the rule module becomes a ModelException with the original as its
        ' inner exception.
        Try
            Return _ruleDll.VerifyBlockCyclesConnection(assayStep, cycleType, message)
        Catch ex As Exception
            Throw New ModelException("Error in rule module!", ex)
        End Try

    End Function

    ''' <summary>
    ''' Gets a list containing all the available commands.
    ''' </summary>
    ''' <returns>
    ''' An Arraylist of <c>AvailableCommandInformation</c> items. the items 
    ''' in the list elements can be used in a user-interface. 
    ''' </returns>
    ''' 
    Public Shared Function GetAvailableCommands() As ArrayList
        Dim result As New ArrayList()
        Dim commands As ArrayList = CommandFactory.Instance.GetAllAvailiableCommands()

        For i As Integer = 0 To commands.Count - 1

            Dim commandName As String = CType(commands.Item(i), String)
            ' A throwaway instance with a placeholder id is created only to read each
            ' command's display name.
            Dim cmd As BaseCommand = CommandFactory.Instance.CreateCmdInstance(commandName, "dummy_id")
            Dim item As New AvailableCommandInformation(cmd.Name, commandName)
            result.Add(item)

        Next
        Return result
    End Function

    ''' <summary>
    ''' Gets the available Block types.
    ''' </summary>
    ''' <returns>The list of available Block types as <c>SortedList</c> object.</returns>
    Public Function GetBlockTypes() As SortedList
        Return _modelConfiguration.blockTypes
    End Function

    ''' <summary>
    ''' Gets the default Block type, i.e return the first value in list.
    ''' </summary>
    ''' <returns>The default Block type.</returns>
    ''' <exception cref="ModelException">The <c>ModelException</c>
    ''' is thrown if the Block types list is empty.</exception>
    Public Function GetDefaultBlockType() As String

        Dim result As Object
        Try
            ' SortedList orders by key, so the default is the value whose key sorts first.
            result = _modelConfiguration.blockTypes.GetByIndex(0)
        Catch ex As ArgumentOutOfRangeException
            Throw New ModelException("No block types exists. Unable to provide a default block type.")
        End Try

        Return CType(result, String)

    End Function

    ''' <summary>
    ''' Copies an existing CycleType. The CycleType will be named "Copy of <c>originalCycleName</c>"
    ''' </summary>
    ''' <param name="cycleId">Identifies the CycleType.</param>
    ''' <returns>The id of the copy, null (there is no result) if the copy
    ''' failed because of the name limitations.</returns>
    Public Function CopyCycle(ByVal cycleId As String) As String
        'get the input cycle
        Dim template As XmlDocument = SaveCycleTemplate(cycleId)
        'set Input as new Cycle
        'retun id for this 

        Dim newCycleId As String = LoadCycleTemplate(template)
        ' The copy is made by writing the cycle to a template document and loading it back as
        ' a new cycle. An empty string, not Nothing, is returned when that load yields no
        ' cycle.
        If newCycleId Is Nothing Then
            Return ""
        End If
        'newly set cycle is pointed by the newCycleId
        Dim newCycle As Cycle = _cycles.GetCycle(newCycleId)
        Dim originalCycle As Cycle = _cycles.GetCycle(cycleId)
        Dim uniqueName As Boolean = False
        Dim counter As Integer = 1
        Dim newCycleName As String
        'get a unique name
        While Not uniqueName
            If counter = 1 Then
                newCycleName = "Copy of " & originalCycle.name
            Else
                newCycleName = "Copy (" & counter & ") of " & originalCycle.name
            End If

            ' Same 20-character truncation as in CopyBlock.
            If newCycleName.Length > 20 Then
                newCycleName = newCycleName.Substring(0, 20)
            End If
            ' Only the name is changed after the load; everything else comes from the
            ' template.
            If _cycles.GetCycleByName(newCycleName) Is Nothing Then
                'set new name to the newly added cycle
                newCycle.name = newCycleName
                uniqueName = True
            End If
            counter += 1
        End While

        Return newCycleId

    End Function

    ''' <summary>
    ''' Save the CycleType as a template in the library. Displays a save dialog.
    ''' </summary>
    ''' <param name="cycleId">The CycleType to be saved.</param>
    ''' <param name="parent">A <c>System.Windows.Forms.IWin32Window</c> object specifying the parent of the dialog.</param>
    ''' <returns>True if saved, false otherwise (cancel or occur).</returns>
    Public Function SaveCycleTemplateInLibrary(ByVal cycleId As String, ByVal parent As System.Windows.Forms.IWin32Window) As Boolean
        Dim cycleTemplate As New XmlDocument
        cycleTemplate = SaveCycleTemplate(cycleId)
        If _controlSoftwareAdapterReference.SaveCycleTemplate(cycleTemplate, parent) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads a CycleType from the cycle template library and add it as a new
    ''' CycleType to the current Method. Displays a load dialog.
    ''' </summary>
    ''' <param name="parent">A <c>System.Windows.Forms.IWin32Window</c> object specifying the parent of the dialog.</param>
    ''' <returns>An empty string if the cycletype could not be imported.</returns>
    Public Function LoadCycleTemplateFromLibrary(ByVal parent As System.Windows.Forms.IWin32Window) As String
        Dim cycleTemplate As New XmlDocument
        ' The adapter shows the dialog and fills cycleTemplate. On False an empty string is
        ' returned.
        If _controlSoftwareAdapterReference.LoadCycleTemplate(cycleTemplate, parent) Then
            Return LoadCycleTemplate(cycleTemplate)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Gets a reference to the Rule Dll which is subject to activation.
    ''' </summary>
    ''' <returns>A reference to the Rule dll or 
    ''' nothing if no Rule Dll was found.</returns>
    Public Function GetRuleDll() As BaseRule
        Dim t As Type
        Dim myassembly As Assembly
        Dim classReference As Object = Nothing

        ' Only an empty string means "no rule module".
        If 0 = String.Compare(_modelConfiguration.ruleDll, "") Then
            Return Nothing
        End If

        Try
            ' Only a missing file becomes a ModelException here. Other load errors propagate
            ' unchanged to Initialize, which wraps them.
            myassembly = Assembly.LoadFrom(_modelConfiguration.ruleDll)
        Catch ex As System.IO.FileNotFoundException
            _log.Error("Specified rule dll not found. Rule dll: " & _modelConfiguration.ruleDll)
            Throw New ModelException("Specified rule dll not found. Rule dll: " & _modelConfiguration.ruleDll, ex)

        End Try

        Try
            For Each t In myassembly.GetTypes
                ' Workaround to avoid generics problem in v 1.1
                Dim nt As Type = t
                ' Walks the whole base-type chain, so a class derived from BaseRule through
                ' intermediate classes is also found. Every matching type is instantiated and
                ' the scan goes on, so with several candidates the last one in GetTypes order
                ' is returned.
                Do
                    nt = nt.BaseType
                    If Not nt Is Nothing Then
                        If nt Is GetType(BaseRule) Then
                            classReference = myassembly.CreateInstance(t.FullName)
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
            Next
        Catch ex As Reflection.ReflectionTypeLoadException
            _log.Error("MethodManager.GetInstrumentSpecificGenerateMdlDll: No Method Run Main MDL Generator Module specified.")
            Throw New ModelException("Failed to load Method Run rule module set in the configuration (file was found).", ex)
        End Try

        ' Nothing when no type in the assembly derives from BaseRule.
        Return CType(classReference, BaseRule)

    End Function

    Friend Function GetInstrumentSpecificGenerateMdlDll() As InstrumentSpecificGenerateMDLBase
        Dim t As Type
        Dim myassembly As Assembly
        Dim classReference As Object = Nothing

        ' Unlike the rule module, this module cannot be left out.
        If 0 = String.Compare(_modelConfiguration.methodMainDll, "") Then
            _log.Error("MethodManager.GetInstrumentSpecificGenerateMdlDll: No Method Run Main MDL Generator Module specified.")
            Throw New ModelException("No Method Run Main MDL Generator module name is set in the configuration.")
        End If

        Try
            myassembly = Assembly.LoadFrom(_modelConfiguration.methodMainDll)
        Catch ex As System.IO.FileNotFoundException
            _log.Error("Specified Method Run Main MDL Generator module not found. MainMDLDll: " & _modelConfiguration.methodMainDll)
            Throw New ModelException("Specified Method Run Main MDL Generator module not found (" & _modelConfiguration.methodMainDll & ").", ex)
        End Try

        Try
            For Each t In myassembly.GetTypes
                ' Workaround to avoid generics problem in v 1.1
                Dim nt As Type = t
                ' Same base-chain search as GetRuleDll: the last type in the assembly that
                ' derives from InstrumentSpecificGenerateMDLBase wins.
                Do
                    nt = nt.BaseType
                    If Not nt Is Nothing Then
                        If nt Is GetType(InstrumentSpecificGenerateMDLBase) Then
                            classReference = myassembly.CreateInstance(t.FullName)
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
            Next
        Catch ex As Reflection.ReflectionTypeLoadException
            _log.Error("Failed to load specified Method Run Main MDL Generator module. MainMDLDll: " & _modelConfiguration.methodMainDll)
            Throw New ModelException("Failed to load Method Run Main MDL Generator module (" & _modelConfiguration.methodMainDll & ").", ex)
        End Try

        ' Nothing when no such type exists. Initialize stores that without raising an error.
        Return CType(classReference, InstrumentSpecificGenerateMDLBase)
    End Function

    Public Function GetReportPointModel() As ReportPointModel
        Dim returnValue As ReportPointModel

        Select Case _modelConfiguration.reportPointModel
            Case ReportPoints.ReportPointModel.NoReportPoints
                returnValue = ReportPointModel.NoReportPoints
            Case ReportPoints.ReportPointModel.RelateToPreviousBaseLine
                returnValue = ReportPointModel.RelateToPreviousBaseLine
        End Select

        Return returnValue
    End Function

    ''' <summary>
    ''' Gets the maximum value for the temperature of the method settings before a run.
    ''' </summary>
    ''' <returns>Rhe Maximum value of the temperature before a run in the method settings.</returns>
    Public Function GetMethodSettingTemperatureBeforeMax() As Integer
        Return _methodSettings.TemperatureBeforeRunMax
    End Function

    ''' <summary>
    ''' Setting the maximum value for temperature of method settings before the run start operation.
    ''' </summary>
    ''' <param name="max">Maximum value for the temperature before run to be set.</param>
    Public Sub SetMethodSettingTemperatureBeforeMax(ByVal max As Integer)
        _methodSettings.TemperatureBeforeRunMax = max
    End Sub

    ''' <summary>
    ''' Gets the minimum value for the temperature of the method settings before a run.
    ''' </summary>
    ''' <returns>The minimum value of the temperature before a run in the method settings.</returns>
    Public Function GetMethodSettingTemperatureBeforeMin() As Integer
        Return _methodSettings.TemperatureBeforeRunMin
    End Function

    ''' <summary>
    ''' Setting the minimum value for temperature of method settings before the run start operation.
    ''' </summary>
    ''' <param name="min">Minimum value for the temperature before run to be
    '''  set.</param>
    Public Sub SetMethodSettingTemperatureBeforeMin(ByVal min As Integer)
        _methodSettings.TemperatureBeforeRunMin = min
    End Sub

    ''' <summary>
    ''' Gets the maximum value for the temperature of the method settings after a run.
    ''' </summary>
    ''' <returns>The maximum value of the temperature after a run in the method settings.</returns>
    Public Function GetMethodSettingTemperatureAfterMax() As Integer
        Return _methodSettings.TemperatureAfterRunMax
    End Function

    ''' <summary>
    ''' Setting the maximum value for temperature of method settings Temperature after Run operation.
    ''' </summary>
    ''' <param name="max">Maximum value for the temperature before run to be set.</param>
    Public Sub SetMethodSettingTemperatureAfterMax(ByVal max As Integer)
        _methodSettings.TemperatureAfterRunMax = max
    End Sub

    ''' <summary>
    ''' Gets the minimum value for the temperature of the method settings after the run.
    ''' </summary>
    ''' <returns>The minimum value of the temperature after a run in the method setting.</returns>
    Public Function GetMethodSettingTemperatureAfterMin() As Integer
        Return _methodSettings.TemperatureAfterRunMin
    End Function

    ''' <summary>
    ''' Setting the minimum value for temperature of method settings Temperature after Run operation.
    ''' </summary>
    ''' <param name="min">Minimum value for the temperature before run to be
    '''  set.</param>
    Public Sub SetMethodSettingTemperatureAfterMin(ByVal min As Integer)
        _methodSettings.TemperatureAfterRunMin = min
    End Sub

    ''' <summary>
    ''' Gets the maximum value of the method settings Rack Temperature option.
    ''' </summary>
    ''' <returns>The maximum value of the rack temperature.</returns>
    Public Function GetMethodSettingRackTemperatureMax() As Integer
        Return _methodSettings.RackTemperatureMax
    End Function

    ''' <summary>
    ''' Setting the maximum value for temperature of method settings Rack Temperature operation.
    ''' </summary>
    ''' <param name="max">Maximum value for the Rack Temperature
    ''' to be set in Method settings.
    ''' </param>
    Public Sub SetMethodSettingsRackTemperatureMax(ByVal max As Integer)
        _methodSettings.RackTemperatureMax = max
    End Sub

    ''' <summary>
    ''' Gets the minimum value of the method settings Rack Temperature option.
    ''' </summary>
    ''' <returns>The minimum value of the rack temperature.</returns>
    Public Function GetMethodSettingRackTemperatureMin() As Integer
        Return _methodSettings.RackTemperatureMin
    End Function

    ''' <summary>
    ''' Setting the minimum value for temperature of method settings Rack Temperature operation.
    ''' </summary>
    ''' <param name="min">Minimum value for the Rack Temperature
    ''' to be set in Method settings.
    ''' </param>
    Public Sub SetMethodSettingsRackTemperatureMin(ByVal min As Integer)
        _methodSettings.RackTemperatureMin = min
    End Sub

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Baseline Flow values.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Baseline Flow values.</returns>
    ''' 
    Public Function GetMethodSettingAvailiableBaselineFlows() As KeyValueList
        Return _methodSettings.AvailiableBaselineFlowValues()
    End Function

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Concentration Units.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Concentration Units.</returns>
    Public Function GetMethodSettingAvailiableConcentrationUnits() As KeyValueList
        Return _methodSettings.AvailiableConcentrationUnits()
    End Function

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Sample Rack Name.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Sample Rack Name.</returns>
    Public Function GetMethodSettingAvailiableSampleRackNames() As KeyValueList
        Return _methodSettings.AvailiableSampleRackNames()
    End Function

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Evaluation Purpose.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Evaluation Purpose.</returns>
    Public Function GetMethodSettingAvailiableEvaluationPursposes() As KeyValueList
        Return _methodSettings.AvailiableEvaluationPurposes()
    End Function

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Molecule Weight Unit values.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Molecule Weight Unit values.</returns>
    Public Function GetMethodSettingAvailiableMoleculeWeightUnits() As KeyValueList
        Return _methodSettings.AvailiableMoleculeWeightUnits()
    End Function

    ''' <summary>
    ''' Gets <see cref="KeyValueList"/> of the method settings Data Collection Rate values.
    ''' </summary>
    ''' <returns>A KeyValueList of the available Data Collection Rate values.</returns>
    Public Function GetMethodSettingsAvailiableDataCollectionRateValues() As KeyValueList
        Return _methodSettings.AvaliableDataCollectionRates()
    End Function


    ''' <summary>
    ''' get a detection adapter for the current detection (view). returns nothing if no detection views exist
    ''' </summary>
    ''' <returns>The DetectionAdapter object, if no detection objects exist 
    ''' <c>Nothing</c> is returned in place of the base Adapter object.</returns>
    Public Function GetDetectionAdapter() As DetectionAdapter
        Dim returnValue As DetectionAdapter = Nothing
        ' Method settings take precedence over run settings. Nothing is returned when neither
        ' uses detection.
        If _methodSettings.useDetection Then
            returnValue = New DetectionAdapter(_methodSettings.DetectionItem)
        ElseIf _runSettings.useDetection Then
            returnValue = New DetectionAdapter(_runSettings.DetectionItem)
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Generates an empty datatable import file.
    ''' </summary>
    ''' <returns>An <c>XmlDocument</c> containing the information.</returns>
    Public Function GenerateCycleDataTablesImportFileStub() As XmlDocument
        Return GenerateCycleDataTablesImportFileStub(False)
    End Function

    ''' <summary>
    ''' Generates an empty datatable import file with an option to use either the new DTD for the 
    ''' notes section *or* to exclude the entire notes section from the file (for ease of backwards
    ''' compatibility with other code or people's expectations).
    ''' </summary>
    ''' <returns>An <c>XmlDocument</c> containing the information.</returns>
    Public Function GenerateCycleDataTablesImportFileStub( _
            ByVal notesDTD As Boolean) _
            As XmlDocument

        Dim result As XmlDocument

        Dim assayStepsElement As XmlElement
        Dim tempNode, assaystepsNode As XmlNode
        Dim assayStep As Block
        Dim attribute As XmlAttribute
        Dim DTD As String

        ' The notes variant adds an optional RunData element holding an optional Notes element
        ' of any content. The other variant is the same format without them.
        If notesDTD Then
            DTD = "<!ELEMENT MethodBuilderImport (SampleImportId?,AssaySteps,RunData?)>" & _
                                "<!ATTLIST MethodBuilderImport importFileVersion CDATA #REQUIRED>" & _
                                "<!ELEMENT SampleImportId EMPTY>" & _
                                "<!ATTLIST SampleImportId id CDATA #IMPLIED>" & _
                                "<!ELEMENT AssaySteps (AssayStep+)>" & _
                                "<!ATTLIST AssayStep name CDATA #REQUIRED>" & _
                                "<!ELEMENT AssayStep (DataTable+)>" & _
                                "<!ATTLIST AssayStep name CDATA #REQUIRED>" & _
                                "<!ELEMENT DataTable (Data+)>" & _
                                "<!ATTLIST DataTable row CDATA #REQUIRED>" & _
                                "<!ELEMENT Data EMPTY>" & _
                                "<!ATTLIST Data cmd CDATA #REQUIRED>" & _
                                "<!ATTLIST Data grp CDATA #REQUIRED>" & _
                                "<!ATTLIST Data fld CDATA #REQUIRED>" & _
                                "<!ATTLIST Data val CDATA #REQUIRED>" & _
                                "<!ELEMENT RunData (Notes?)>" & _
                                "<!ELEMENT Notes ANY>"
        Else
            DTD = "<!ELEMENT MethodBuilderImport (SampleImportId?,AssaySteps)>" & _
                                "<!ATTLIST MethodBuilderImport importFileVersion CDATA #REQUIRED>" & _
                                "<!ELEMENT SampleImportId EMPTY>" & _
                                "<!ATTLIST SampleImportId id CDATA #IMPLIED>" & _
                                "<!ELEMENT AssaySteps (AssayStep+)>" & _
                                "<!ATTLIST AssayStep name CDATA #REQUIRED>" & _
                                "<!ELEMENT AssayStep (DataTable+)>" & _
                                "<!ATTLIST AssayStep name CDATA #REQUIRED>" & _
                                "<!ELEMENT DataTable (Data+)>" & _
                                "<!ATTLIST DataTable row CDATA #REQUIRED>" & _
                                "<!ELEMENT Data EMPTY>" & _
                                "<!ATTLIST Data cmd CDATA #REQUIRED>" & _
                                "<!ATTLIST Data grp CDATA #REQUIRED>" & _
                                "<!ATTLIST Data fld CDATA #REQUIRED>" & _
                                "<!ATTLIST Data val CDATA #REQUIRED>"
        End If

        Dim assaySteps As ArrayList = _blocks.GetBlocks

        result = New XmlDocument()
        Dim xmlDeclaration As XmlDeclaration = result.CreateXmlDeclaration(XML_VERSION, XML_CHAR_SET, String.Empty)
        Dim root As XmlElement = result.DocumentElement
        ' DocumentElement is still Nothing here, so the declaration becomes the first node.
        ' The document type must come after it and before the root element, which is why it is
        ' appended next and the root last.
        result.InsertBefore(xmlDeclaration, root)
        Dim DocType As XmlDocumentType = result.CreateDocumentType(_IMPORT_FILE_XML, Nothing, Nothing, DTD)

        result.AppendChild(DocType)
        ' The DTD allows SampleImportId but the stub never writes it.
        ' ImportCycleDataTablesData reads it if the import application supplies it.
        tempNode = result.CreateElement(_IMPORT_FILE_XML)
        attribute = result.CreateAttribute(_IMPORT_FILE_VERSION_XML)
        attribute.Value = _CURRENT_IMPORT_FILE_VERSION_XML
        tempNode.Attributes.Append(attribute)
        result.AppendChild(tempNode)

        ' The DTD requires at least one AssayStep. If no connected block produces rows, the
        ' stub has an empty AssaySteps element and will not pass validation when read back.
        assayStepsElement = result.CreateElement(_ASSAY_STEPS_XML)
        tempNode.AppendChild(assayStepsElement)
        assaystepsNode = assayStepsElement

        For Each assayStep In assaySteps
            ' Only blocks connected to a cycle type get an entry. An AssayStep is kept only if
            ' it received child nodes, because the DTD requires at least one DataTable per
            ' AssayStep.
            If assayStep.IsBlockConnectedToCycle() Then
                assayStepsElement = result.CreateElement(_ASSAY_STEP_XML)
                AppendAttribute(result, assayStepsElement, _NAME_XML, assayStep.Name)
                assayStep.GenerateCycleDataTableImportSection(result, assayStepsElement)
                If assayStepsElement.ChildNodes.Count > 0 Then
                    assaystepsNode.AppendChild(assayStepsElement)
                End If
            End If
        Next

        ' RunData and Notes are written empty, for the import application to fill.
        If notesDTD Then
            assaystepsNode = result.CreateElement(_RUNDATA_ID_XML)
            assayStepsElement = result.CreateElement(_NOTES_ID_XML)
            assaystepsNode.AppendChild(assayStepsElement)
            tempNode.AppendChild(assaystepsNode)
        End If

        Return result

    End Function
    Public Sub ImportCycleDataTablesData(ByVal importData As XmlDocument)
        Dim notes As String = Nothing
        ImportCycleDataTablesData(importData, notes)
    End Sub
    Public Sub ImportCycleDataTablesData(ByVal importData As XmlDocument, ByRef notes As String)

        Dim assaySteps As ArrayList = _blocks.GetBlocks
        Dim methodElement As XmlNode = importData.SelectSingleNode(_IMPORT_FILE_XML)
        Dim tempNode, assayStepsNode, assayStepNode As XmlNode
        Dim assayStep As Block

        If methodElement Is Nothing Then
            Throw New ModelException("MethodManager.ImportCycleDataTablesData: Section does not exist: MethodBuilderImport")
        End If

        ' Setup sample import information
        Dim sampleImportElement As XmlNode = methodElement.SelectSingleNode(_SAMPLE_IMPORT_ID_XML)
        If Not sampleImportElement Is Nothing Then
            ' The id attribute is required whenever SampleImportId is present. An absent
            ' element clears the id so that the value from a previous import is not kept.
            RunSettingsItem.SetSampleImportId = sampleImportElement.Attributes(_ID_XML).Value
        Else
            RunSettingsItem.SetSampleImportId = ""
        End If

        Dim runDataElement As XmlNode = methodElement.SelectSingleNode(_RUNDATA_ID_XML)
        Dim notesElement As XmlNode
        If Not runDataElement Is Nothing Then
            notesElement = runDataElement.SelectSingleNode(_NOTES_ID_XML)
            ' notes is left as passed in when there is no RunData or Notes element. The
            ' one-argument overload passes Nothing.
            If Not notesElement Is Nothing Then
                notes = notesElement.InnerText
            End If
        End If

        assayStepsNode = methodElement.SelectSingleNode(_ASSAY_STEPS_XML)

        If assayStepsNode Is Nothing Then
            ' Without AssaySteps nothing is imported, but the sample import id and notes above
            ' have already been set.
            Throw New ModelException("MethodManager.ImportCycleDataTablesData: Section does not exist: AssaySteps")
        End If
        For Each assayStepNode In assayStepsNode
            ' Other child nodes, such as whitespace or comments, are skipped.
            If assayStepNode.Name.Equals(_ASSAY_STEP_XML) Then
                ' Find Block
                assayStep = Nothing
                Dim assayStepName As String = assayStepNode.Attributes(_NAME_XML).Value
                ' Steps are matched by exact, case-sensitive name and the first match wins. If
                ' block names repeat, all data goes into the first block with that name.
                For assayStepCount As Integer = 0 To assaySteps.Count - 1
                    If DirectCast(assaySteps(assayStepCount), Block).Name.Equals(assayStepName) Then
                        assayStep = CType(assaySteps(assayStepCount), Block)
                        Exit For
                    End If
                Next
                If assayStep Is Nothing Then
                    ' Steps imported before an unknown name stay imported; nothing is rolled
                    ' back.
                    Throw New ImportException(ImportExceptionType.invalidAssayStep, _
                        "MethodManager.ImportCycleDataTablesData: Assay Step not found (name=" & assayStepName & ")")
                End If
                assayStep.ImportCycleDataTable(assayStepNode)
            End If
        Next
    End Sub
    ''' <summary>
    '''  Calls second overridden method with an out var that will be
    '''  null if there is no notes in the LIMS system import document.
    '''</summary>
    '''<param name="importApplicationWithPath"> The path and name of the application to call.</param>
    '''<param name="tempFileToBeCreatedWithPath"> A temporary file to fill with import data.</param>
    Public Sub ImportDataFromLIMSSystem(ByVal importApplicationWithPath As String, _
                                        ByVal tempFileToBeCreatedWithPath As String)
        ' This overload always produces a stub without the notes section. Any notes read back
        ' are discarded.
        Dim notes As String = Nothing
        _callToOriginalImportDataFromLIMSSystem = True
        ImportDataFromLIMSSystem(importApplicationWithPath, tempFileToBeCreatedWithPath, notes)
    End Sub

    Public Sub ImportDataFromLIMSSystem(ByVal importApplicationWithPath As String, _
                                        ByVal tempFileToBeCreatedWithPath As String, _
                                        ByRef notes As String)

        Using importProcess As New Process()

            Dim reader As XmlReader
            Dim fileStub As XmlDocument

            Try
                ' The two-argument overload sets this flag so that its stub leaves out the
                ' RunData/Notes section. A direct call to this overload gets the variant with
                ' notes.
                If Not _callToOriginalImportDataFromLIMSSystem Then
                    fileStub = Instance.GenerateCycleDataTablesImportFileStub(True)
                Else
                    fileStub = Instance.GenerateCycleDataTablesImportFileStub()
                End If
                ' The flag is cleared right after the stub is built, so it affects only the
                ' call that set it.
                _callToOriginalImportDataFromLIMSSystem = False
                ' If building or saving the stub fails, the error is only logged and the
                ' import application is still started with this path.
                fileStub.Save(tempFileToBeCreatedWithPath)
            Catch ex As Exception
                _log.Error("Failed to generate import stub file.", ex)
            End Try

            Try
                With importProcess.StartInfo
                    ' With shell execute on, the file name may be anything the shell can open.
                    ' The temp file path is passed as the only command-line text.
                    .UseShellExecute = True
                    .FileName = importApplicationWithPath
                    .Arguments = """" & tempFileToBeCreatedWithPath & """"
                    .WindowStyle = ProcessWindowStyle.Normal
                End With

                importProcess.Start()
                ' Polls every 10 ms and pumps Windows messages so the UI stays responsive
                ' while the import application is open. User actions, including calls back
                ' into this manager, can run during this wait.
                Do Until importProcess.WaitForExit(10)
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Catch ex As Exception
                ' Start and wait errors are only logged. The file at
                ' tempFileToBeCreatedWithPath is still read below.
                _log.Error("Process error.", ex)
            End Try


            reader = Nothing

            Try
                'Redundant load of file
                Dim document As XmlDocument
                Dim settings As New System.Xml.XmlReaderSettings
                document = New XmlDocument
                ' This copy is loaded without resolving external resources and without
                ' validation. It is the one that gets imported.
                document.XmlResolver = Nothing
                document.Load(tempFileToBeCreatedWithPath)
                ' This reader exists only to validate the file against the DTD the stub
                ' embedded in it. The first violation throws an XmlSchemaException, which the
                ' handler below maps to importFileValidationFailed.
                settings.ValidationType = System.Xml.ValidationType.DTD
                settings.DtdProcessing = System.Xml.DtdProcessing.Parse
                settings.XmlResolver = Nothing

                reader = System.Xml.XmlReader.Create(tempFileToBeCreatedWithPath, settings)
                Dim readOk As Boolean = True
                ' Reads to the end only so that every node passes through validation. Nothing
                ' is taken from the reader.
                While (readOk)
                    readOk = reader.Read()
                End While
                ' Validation has passed at this point, so the import works on the document
                ' loaded above.
                Instance.ImportCycleDataTablesData(document, notes)

            Catch ex As System.Xml.Schema.XmlSchemaException
                ' Every failure reaches the caller as ModelException "Import failed.". The
                ' inner exception tells them apart: DTD failure, an ImportException such as an
                ' unknown assay step name, or any other error wrapped as
                ' importFailedForUnknownReason.
                Dim importException As New ImportException(ImportExceptionType.importFileValidationFailed, _
                    "Import file did not pass data type definition validation.", ex)
                Throw New ModelException("Import failed.", importException)
            Catch ex As ImportException
                Throw New ModelException("Import failed.", ex)
            Catch ex As Exception
                _log.Error("Failed to import data.", ex)
                Dim importException As New ImportException(ImportExceptionType.importFailedForUnknownReason, _
                    "Import failed.", ex)
                Throw New ModelException("Import failed.", importException)
            Finally
                ' The reader holds the temp file open, so it is closed on every path. The temp
                ' file itself is never deleted here.
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try

        End Using

    End Sub

    Public Sub WriteToEventLog(ByVal message As String)
        RaiseEvent EventLogMessage(message)
    End Sub
    Public Sub WriteErrorMessage(ByVal message As String)
        RaiseEvent ShowErrorMessage(message)
    End Sub

#End Region

#Region " Private Methods "

    Private Shared Sub AppendAttribute(ByVal document As XmlDocument, ByVal workElement As XmlElement, ByVal attributeName As String, ByVal value As String)
        Dim attribute As XmlAttribute = document.CreateAttribute(attributeName)
        attribute.Value = value
        workElement.Attributes.Append(attribute)
    End Sub

    Public Sub UpdateBlockTemperatureConfigurations(ByVal maxValue As Integer, ByVal minValue As Integer, ByVal defaultValue As Integer)
        ' The arguments are max, min and default, in that order. They change the model
        ' configuration held in memory.
        _modelConfiguration.blockTemperature.ItemValue("max") = maxValue
        _modelConfiguration.blockTemperature.ItemValue("min") = minValue
        _modelConfiguration.blockTemperature.ItemValue("defaultValue") = defaultValue
    End Sub

    Public Function UsePrepareRunProtocol() As Boolean
        Return _modelConfiguration.UsePrepareRunProtocol
    End Function

    ''' <summary>
    ''' Retrieves the highest data collection rate in the method.
    ''' Defaults to zero if there are no data collection
    ''' rates found.
    ''' </summary>
    ''' <returns></returns>
    Friend Function GetHighestDataCollectionRate() As Integer
        Return _cycles.GetHighestDataCollectionRate()
    End Function

    ''' <summary>
    ''' Builds a list of all the keywords (which defines a cycle) from the modelConfiguration file.
    ''' </summary>
    ''' <returns></returns>
    Friend Function GetKeyWords() As ArrayList
        ' Built fresh on each call. "Buffer" is a keyword only when the configuration enables
        ' it.
        Dim returnValue = New ArrayList
        returnValue.Add(_ASSAY_STEP_XML)
        returnValue.Add("AssayStepPurpose")
        returnValue.Add("Temp#")
        If (_modelConfiguration.UseBufferKeyword) Then
            returnValue.Add("Buffer")
        End If
        Return returnValue
    End Function

    ''' <summary>
    '''  Connects a block to a cycle type.
    ''' </summary>
    ''' <param name="blockRef">The Block object to be connected; the object is fetched already in the DisplayAssayStepSetupView in order to retreive its name.</param>
    ''' <param name="cycleId">The GUID of the Cycletype to connect the block to.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ConnectBlockToCycle(ByVal blockRef As Block, ByVal cycleId As String) As Boolean
        Dim cycle As Cycle = _cycles.GetCycle(cycleId)
        If cycle Is Nothing Then
            Return False
        Else
            If Not (blockRef Is Nothing) Then
                blockRef.ConnectCycle(cycle)
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    '''  Checks to see if the passed in block type is one of the configured block types.
    ''' </summary>
    ''' <param name="blockType"></param>
    ''' <returns>Boolean whether or not the passed in string is one of the configured block types.</returns>
    ''' <remarks>Enables access to the block types from the package that only has access to the method manager.</remarks>
    Public Function BlockTypeExists(ByVal blockType As String) As Boolean
        Dim blockTypes As SortedList = _modelConfiguration.blockTypes
        Dim found As Boolean = False
        Dim lookMeUp As DictionaryEntry
        Dim lookMeUpString As String
        For Each lookMeUp In blockTypes
            lookMeUpString = CStr(lookMeUp.Value)
            If Not lookMeUp.Value Is Nothing Then
                ' Compares against the list values, not the keys, ignoring case. Entries with
                ' a Nothing value are skipped.
                If (String.Compare(lookMeUpString, blockType, True) = 0) Then
                    found = True
                End If
            End If
        Next
        Return found
    End Function

    ''' <summary>
    '''  Returns the block specified by ID. This is used by the reading of data
    '''   from a file and should not be used elsewhere.
    ''' </summary>
    ''' <param name="blockId"> The ID of the block to be retrieved.</param>
    ''' <returns> A Block object or nothing if no block specified block is found.</returns>
    ''' <remarks>This probably should not be public to other parts of the system.</remarks>
    Friend Function GetBlock(ByVal blockId As String) As Block
        Return _blocks.GetBlock(blockId)
    End Function

    ''' <summary>
    ''' Initializes the instance. Make sure all needed DLLs are present.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialize()
        ' Touching CommandFactory.Instance forces all commands to load now, so a command load
        ' failure stops construction instead of surfacing at a later call.
        Try
            ' Load all commands
            Dim ignored As CommandFactory = CommandFactory.Instance
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to load commands.", ex)
        End Try
        Try
            ' The rule module is optional. An empty path gives Nothing, and
            ' VerifyRulesForConnection then allows every connection.
            _ruleDll = GetRuleDll()
        Catch ex As Exception
            Throw New CriticalModelException("MethodManager.New: Failed to retrieve rule module.", ex)
        End Try
        Try
            ' The MDL generator module is mandatory. An empty path throws and aborts
            ' construction.
            _generateInstrumentSpecificMdlDll = GetInstrumentSpecificGenerateMdlDll()
        Catch ex As Exception
            Throw New CriticalModelException("Method Run Main MDL Generate module could not be instanciated.", ex)
        End Try
        ' Derive the randomSeed to be used
        Dim rand As New Random()
        ' Every new manager gets a fresh seed. Reset draws another, and LoadRunSetup can
        ' replace it with a saved value.
        RandomSeed = rand.Next
    End Sub


    ' <summary>
    '   Checks if any rule refers to the block. This is used before the block is deleted.
    ' </summary>
    ' <param name="blockId">The Block in question.</param>
    ' <returns>True if any related Blocks exist, false otherwise.</returns>
    Public Function AnyRelatedBlock(ByVal blockId As String) As Boolean
        Dim i As Integer
        For i = 0 To _blocks.GetAllBlockKeys().Count - 1
            Dim blocktoCheck As Block = _blocks.GetBlock(CStr(_blocks.GetAllBlockKeys().Item(i)))
            ' Only reoccurring blocks are checked. Their ReoccurringInBlock id is compared
            ' with blockId using String.Compare, which is case-sensitive.
            If blocktoCheck.Reoccurring AndAlso 0 = String.Compare(blockId, _
                                blocktoCheck.BlockWhenStatement.ReoccurringInBlock) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function SaveCycleTemplate(ByVal cycleId As String) As XmlDocument
        Dim cycleTemplate As New XmlDocument
        ' cycleId must exist, because cycle.Save is called on the result without a check.
        Dim cycle As Cycle = _cycles.GetCycle(cycleId)
        Dim xmlDeclaration As XmlNode = cycleTemplate.CreateXmlDeclaration(XML_VERSION, XML_CHAR_SET, String.Empty)
        cycleTemplate.AppendChild(xmlDeclaration)
        ' LoadCycleTemplate expects this root, its version attribute and a cycle child, so
        ' keep both sides in step.
        Dim CycleTemplateNode As XmlNode = cycleTemplate.CreateElement(_CYCLE_TEMPLATE)
        Dim attribute As XmlAttribute = cycleTemplate.CreateAttribute(_METHOD_VERSION_ATTRIBUTE_NAME)
        attribute.Value = _CURRENT_METHOD_RUN_VERSION
        CycleTemplateNode.Attributes.Append(attribute)
        cycleTemplate.AppendChild(CycleTemplateNode)
        cycle.Save(cycleTemplate, CycleTemplateNode)

        Return cycleTemplate
    End Function

    Private Function LoadCycleTemplate(ByVal cycleTemplate As XmlDocument) As String
        ' A new cycle with a fresh id is inserted first and then filled from the template.
        Dim id As String = InsertCycle()
        Dim cycle As Cycle
        If Not String.IsNullOrEmpty(id) Then
            cycle = _cycles.GetCycle(id)
        Else
            Return Nothing
        End If
        Dim templateElement As XmlNode = cycleTemplate.SelectSingleNode(_CYCLE_TEMPLATE)


        If templateElement Is Nothing Then
            _cycles.Remove(id)
            Throw New ModelException("MethodManager.LoadCycleTemplate: Section does not exist: method")
        End If

        ' The template's own version, not the current one, is passed to cycle.Load.
        Dim version As String = templateElement.Attributes(_METHOD_VERSION_ATTRIBUTE_NAME).Value
        Dim cycleElement As XmlNode = templateElement.SelectSingleNode("cycle")
        If cycleElement Is Nothing Then
            ' A template without a cycle element yields Nothing; CopyCycle turns that into an
            ' empty string.
            _cycles.Remove(id)
            Return Nothing
        Else
            cycle.Load(cycleElement, version)
        End If

        Return id
    End Function

#End Region

End Class
