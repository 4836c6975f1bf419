' Models one assay step of a method as an XML `block` element. The step holds a name, id, purpose,
' repeat count, run order, step settings, an optional recurrence ("when") rule, a connected cycle
' and that cycle's data table. `Load` and `Save` handle the full definition, and `LoadRunSettings`
' and `SaveRunSettings` handle only the name, id and data table. `ConnectCycle` registers
' `UpdateBlockInformation` with the cycle, so later cycle variable changes are pushed into
' `_cycleDataTable`. `GenerateMDLCode` turns each data-table row into a `CycleInstance` that
' carries the step's keyword values and baseline flow. `Verify` collects user messages from the
' name, recurrence and purpose checks, the settings check and the connected cycle's own checks.
' Construction needs `MethodManager.Instance` to be ready, because defaults and block lookups come
' from it.
Imports System.Text
Imports System.Xml
Imports Solrato.MethodRun.Util
Imports System.Text.RegularExpressions
Imports Solrato.MessageManagement
Imports System.Collections.Specialized

''' <summary>
''' Access to manipulation of a block section in the method MDC.
''' </summary>
Friend Class Block
    ''' <summary>
    ''' Assigned through `Name` in the named constructor, which validates it. `Load` and
    ''' `LoadRunSettings` assign it directly without validation, so `VerifyBlockStructure` rechecks
    ''' it.
    ''' </summary>
    Private _name As String
    ''' <summary>
    ''' Set only when the block is constructed. It is written as the `blockid` attribute, stamped on
    ''' every generated `CycleInstance` and compared against the recurrence target in
    ''' `VerifyBlockStructure`.
    ''' </summary>
    Private _id As String
    ''' <summary>
    ''' Holds the step purpose. The constructor sets it to a single space, and `Load` blanks it to
    ''' "" when `MethodManager` does not know the stored type. `VerifyBlockStructure` checks it
    ''' against the configured block types.
    ''' </summary>
    Private _type As String
    ''' <summary>
    ''' `Load` sets this from the presence of a when section. It decides whether `Save` writes that
    ''' section and whether `VerifyBlockStructure` checks recurrence.
    ''' </summary>
    Private _reoccurring As Boolean
    ''' <summary>
    ''' Nothing while no cycle is connected. `GenerateMDLCode` and the connected branches of
    ''' `Verify` dereference it, so they need a connected cycle.
    ''' </summary>
    Private _cycleReference As Cycle
    ''' <summary>
    ''' Coupled with `_runOrder`: a value below 2 does not allow `runOrderOrder` (see the `Times`
    ''' and `RunOrder` setters).
    ''' </summary>
    Private _times As Integer
    Private _sameVial As Boolean
    ''' <summary>
    ''' Its default is `runOrderStep`, the first enum member. `LoadRepeatSettings` writes it
    ''' directly and skips the `Times` coupling.
    ''' </summary>
    Private _runOrder As RunOrderDefinition
    ''' <summary>
    ''' Created with method-wide defaults in `InitializeBlockSettings`. Most value properties below
    ''' read and write through it.
    ''' </summary>
    Private _blockSettings As BlockSettings
    ''' <summary>
    ''' After construction or `Load` this always holds an object, because a missing when section is
    ''' replaced by an empty statement. Only `Reset` sets it to Nothing.
    ''' </summary>
    Private _blockWhenStatementObj As BlockWhenStatement
    ''' <summary>
    ''' Holds per-row variable values for the connected cycle. `DisconnectCycle` replaces it with a
    ''' fresh empty table, and `GenerateMDLCode` writes calculated system values back into it.
    ''' </summary>
    Private _cycleDataTable As CycleDataTable

    'Xml tag declaration for the block section.
    Friend Const _BLOCK_SECTION_NAME As String = "block"
    Private Const _BLOCK_NAME_ATTRIBUTE_NAME As String = "name"
    Friend Const _BLOCK_ID_ATTRIBUTE_NAME As String = "blockid"
    Private Const _BLOCK_TYPE_ATTRIBUTE_NAME As String = "type"
    Private Const _CYCLE_DATA_TABLE_SECTION_NAME As String = "cycleDataTable"
    Private Const _CYCLE_DATA_TABLE_NAME_ATTRIBUTE_NAME As String = "name"
    Private Const _WHEN_SECTION_NAME As String = "when"

    ''' <summary>
    ''' Child element names inside a block element. `_BLOCK_ELEMENT_NAME` and
    ''' `_BLOCK_WHEN_ELEMENT_NAME` share the text "block". The latter names the child of the when
    ''' section that holds the id of the step this one recurs in.
    ''' </summary>
    Private Const _CYCLE_ELEMENT_NAME As String = "cycleId"
    ''' <summary>
    ''' Text stored in the `runOrder` element. `Save` and `LoadRepeatSettings` map these strings to
    ''' `RunOrderDefinition` with exact, case-sensitive matching.
    ''' </summary>
    Private Const _RUN_ORDER_ORDER As String = "inOrder"
    Private Const _RUN_ORDER_RANDOM As String = "random"
    Private Const _RUN_ORDER_STEP As String = "step"
    Private Const _REPEAT_ELEMENT_NAME As String = "repeat"
    Private Const _REPEAT_RUN_ORDER_ELEMENT_NAME As String = "runOrder"
    Private Const _BLOCK_ELEMENT_NAME As String = "block"
    Private Const _BLOCK_WHEN_ELEMENT_NAME As String = "block"
    Private Const _FREQUENCY_WHEN_ELEMENT_NAME As String = "frequency"
    Private Const _FIRST_WHEN_ELEMENT_NAME As String = "first"
    Private Const _LAST_WHEN_ELEMENT_NAME As String = "last"
    Private Const _DISTRIBUTION_WHEN_ELEMENT_NAME As String = "distribution"
    Private Const _REOCCURRING_TYPE_ELEMENT_NAME As String = "intervalStatus"

    ''' <summary>
    ''' Text of the `intervalStatus` element. Loading maps both "every" and "atLeastEvery" to
    ''' `statusEvery`, and saving writes "every", so an "atLeastEvery" file is saved back as
    ''' "every".
    ''' </summary>
    Private Const _INTERVAL_STATUS_NONE As String = "none"
    Private Const _INTERVAL_STATUS_EVERY As String = "every"
    Private Const _INTERVAL_STATUS_AT_LEAST_EVERY As String = "atLeastEvery"
    Private Const _INTERVAL_STATUS_DISTRIBUTE As String = "distribute"

    ''' <summary>
    ''' `GetBlockKeyWordValues` wraps these names as "$(name)" keys, for example "$(AssayStep)" and
    ''' "$(Temp#)".
    ''' </summary>
    Friend Const KEYWORD_BLOCK_NAME As String = "AssayStep"
    Friend Const KEYWORD_BLOCK_TYPE As String = "AssayStepPurpose"
    Friend Const KEYWORD_BLOCK_TEMPERATURE As String = "Temp#"
    Friend Const KEYWORD_BLOCK_BUFFER As String = "Buffer"
    ''' <summary>
    ''' The only key in the list built by `GetSpecificMethodValues`; it carries the step's baseline
    ''' flow to the cycle's calculations and verification.
    ''' </summary>
    Private Const _METHOD_VALUE_BASELINE_FLOW As String = "baselineFlow"

    ''' <summary>
    ''' Chooses which group of checks `Verify` runs. `verifyAll` combines structure, settings,
    ''' connection, cycle and rule checks.
    ''' </summary>
    Friend Enum VerificationType
        verifyAll
        verifyConnectedBlock
        VerifyBlockStructure
        verifyBlockSettings
    End Enum

    ''' <summary>
    ''' How repeats of the step are ordered. `Save` and `LoadRepeatSettings` map each member to one
    ''' of the three run order strings.
    ''' </summary>
    Friend Enum RunOrderDefinition
        runOrderStep
        runOrderOrder
        runOrderRandom
    End Enum

    ''' <summary>
    ''' Its signature matches `UpdateBlockInformation`, the method handed to the cycle in
    ''' `ConnectCycle` and `DisconnectCycle`.
    ''' </summary>
    Public Delegate Sub blockDelegate(ByVal variableList As FieldDataContainer, ByVal cycleId As String)

    ''' <summary>
    ''' The setter validates through `VerifyBlockName` and throws `ModelException` listing the
    ''' offending characters. For example, "Step[1]" is rejected with "[]" named in the message.
    ''' </summary>
    Friend Property Name() As String
        Set(ByVal Value As String)
            If VerifyBlockName(Value) = False Then
                Throw New ModelException("Assay step name may not exceed 20 characters and may not contain " + GetInvalidChars(Value))
            Else
                _name = Value
            End If
        End Set
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Read-only because only the constructors assign the id.
    ''' </summary>
    Friend ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    ''' <summary>
    ''' Accepts any text. Validity against the configured block types is checked only in
    ''' `VerifyBlockStructure`.
    ''' </summary>
    Friend Property BlockType() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property

    Friend Property Reoccurring() As Boolean
        Set(ByVal Value As Boolean)
            _reoccurring = Value
        End Set
        Get
            Return _reoccurring
        End Get
    End Property

    Friend Property CycleReference() As Cycle
        Get
            Return _cycleReference
        End Get
        Set(ByVal value As Cycle)
            _cycleReference = value
        End Set
    End Property

    Friend ReadOnly Property BlockWhenStatement() As BlockWhenStatement
        Get
            Return _blockWhenStatementObj
        End Get
    End Property

    ''' <summary>
    ''' Setting a value below 2 while the order is `runOrderOrder` demotes it to `runOrderStep`. For
    ''' example, Times = 1 on an in-order block leaves `RunOrder` equal to `runOrderStep`.
    ''' </summary>
    Friend Property Times() As Integer
        Get
            Return _times
        End Get
        Set(ByVal value As Integer)
            _times = value
            If _times < 2 And _runOrder = RunOrderDefinition.runOrderOrder Then
                _runOrder = RunOrderDefinition.runOrderStep
            End If
        End Set
    End Property

    Friend Property SameVial() As Boolean
        Get
            Return _sameVial
        End Get
        Set(ByVal value As Boolean)
            _sameVial = value
        End Set
    End Property

    ''' <summary>
    ''' Silently ignores `runOrderOrder` while `Times` is below 2. Callers must therefore set
    ''' `Times` first, as `InitializeForCustructors` and `CopyCurrentData` do.
    ''' </summary>
    Friend Property RunOrder() As RunOrderDefinition
        Get
            Return _runOrder
        End Get
        Set(ByVal value As RunOrderDefinition)
            If Not (Times < 2 And value = RunOrderDefinition.runOrderOrder) Then
                _runOrder = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' These flags come from `_blockSettings` and tell which settings apply to this step.
    ''' `CopyCurrentData` tests the same flags before copying values.
    ''' </summary>
    Friend ReadOnly Property useReferesh() As Boolean
        Get
            Return _blockSettings.useRefresh
        End Get
    End Property

    Friend ReadOnly Property useBaseLineFlow() As Boolean
        Get
            Return _blockSettings.useBaselineFlow
        End Get
    End Property

    Friend ReadOnly Property useBufferChange() As Boolean
        Get
            Return _blockSettings.useBufferChange
        End Get
    End Property

    Friend ReadOnly Property useTemperature() As Boolean
        Get
            Return _blockSettings.useTemperature
        End Get
    End Property

    Friend ReadOnly Property useNormalizeOnTemperatureChange() As Boolean
        Get
            Return _blockSettings.useNormalizeOnTemperatureChange
        End Get
    End Property

    ''' <summary>
    ''' The value properties read `BlockSettings` getters and write through its separate `Set*`
    ''' members.
    ''' </summary>
    Friend Property RefreshValue() As Boolean
        Get
            Return _blockSettings.Refresh
        End Get
        Set(ByVal value As Boolean)
            _blockSettings.SetRefresh = value
        End Set
    End Property

    Friend Property TemperatureValue() As Integer
        Get
            Return _blockSettings.Temperature
        End Get
        Set(ByVal value As Integer)
            _blockSettings.SetTemperature = value
        End Set
    End Property

    Friend Property NormalizeOnTemperatureChangeValue() As Boolean
        Get
            Return _blockSettings.NormalizeOnTemperatureChange
        End Get
        Set(ByVal value As Boolean)
            _blockSettings.SetNormalizeOnTemperatureChange = value
        End Set
    End Property

    Friend Property BaselineFlowValue() As Integer
        Get
            Return _blockSettings.BaselineFlow
        End Get
        Set(ByVal value As Integer)
            _blockSettings.SetBaselineFlow = value
        End Set
    End Property

    Friend Property BufferChange() As String
        Get
            Return _blockSettings.BufferChange
        End Get
        Set(ByVal value As String)
            _blockSettings.SetBufferChange = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the block's own settings object, not a copy made here, so changes made by callers
    ''' affect this block.
    ''' </summary>
    Friend ReadOnly Property BlockSettingsItem() As BlockSettings
        Get
            Return _blockSettings
        End Get
    End Property

    ''' <summary>
    ''' `Name` is assigned first, so an invalid name throws before the id, data table or settings
    ''' are created.
    ''' </summary>
    Friend Sub New(ByVal blockName As String, ByVal blockId As String)
        Me.Name = blockName
        InitializeForCustructors(blockId)
        InitializeBlockSettings()
    End Sub

    ''' <summary>
    ''' `_name` stays Nothing until `Load` or `LoadRunSettings` fills it from the XML.
    ''' </summary>
    Friend Sub New(ByVal blockId As String)
        InitializeForCustructors(blockId)
        InitializeBlockSettings()
    End Sub

    ''' <summary>
    ''' Shared setup for both constructors. `Times` is set before `RunOrder`, so with `Times` = 1
    ''' the `runOrderOrder` assignment is ignored and a new block keeps `runOrderStep`.
    ''' </summary>
    Private Sub InitializeForCustructors(ByVal blockId As String)
        _id = blockId
        _cycleDataTable = New CycleDataTable()
        _blockWhenStatementObj = New BlockWhenStatement()
        Me.Reoccurring = False
        Me.Times = 1
        Me.SameVial = False
        Me.RunOrder = RunOrderDefinition.runOrderOrder
        ' A single space, not "". `VerifyBlockStructure` therefore reports "invalid purpose"
        ' rather than "not specified", unless the configuration contains a single-space type.
        Me.BlockType = " "
    End Sub

    ''' <summary>
    ''' Seeds baseline flow and temperature from the current method's settings via the
    ''' `MethodManager` singleton, so that singleton must already hold method settings.
    ''' </summary>
    Private Sub InitializeBlockSettings()
        _blockSettings = New BlockSettings()
        _blockSettings.SetBaselineFlow = MethodManager.Instance.MethodSettingsItem.BaselineFlow
        _blockSettings.SetTemperature = MethodManager.Instance.MethodSettingsItem.TemperatureBeforeRun
    End Sub

    ''' <summary>
    ''' Reads the full block definition. The cycle is connected before the data table is loaded from
    ''' the XML, and settings are loaded last. A missing `repeat`, `runOrder` or `cycleId` element
    ''' throws `ModelException`.
    ''' </summary>
    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)
        _name = node.Attributes(_BLOCK_NAME_ATTRIBUTE_NAME).Value
        _type = node.Attributes(_BLOCK_TYPE_ATTRIBUTE_NAME).Value
        ' An unknown stored purpose becomes "", which `VerifyBlockStructure` reports as "not
        ' specified".
        If Not MethodManager.Instance.BlockTypeExists(_type) Then
            _type = ""
        End If
        LoadRepeatSettings(node, version)
        LoadConnectedCycle(node, version)
        ' `Load` passes True and `LoadRunSettings` passes False, matching the True and False
        ' passed by `Save` and `SaveRunSettings`.
        _cycleDataTable.Load(node, version, True)
        _blockSettings.Load(node, version)

        ' The presence of a when section alone marks the block as recurring. Without one, an empty
        ' statement is kept, so later code can dereference it.
        _blockWhenStatementObj = LoadWhenStatement(node, version)
        If Not _blockWhenStatementObj Is Nothing Then
            _reoccurring = True
        Else
            _reoccurring = False
            _blockWhenStatementObj = New BlockWhenStatement()
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of `SaveRunSettings`. The name is taken from the XML only when the block was
    ''' built by id alone, and then only the data table is loaded.
    ''' </summary>
    Friend Sub LoadRunSettings(ByVal node As XmlNode, ByVal version As String)
        If _name Is Nothing Then
            _name = node.Attributes(_BLOCK_NAME_ATTRIBUTE_NAME).Value
        End If
        _cycleDataTable.Load(node, version, False)
    End Sub

    ''' <summary>
    ''' Appends one block element with `name`, `blockid` and `type` attributes. Its children are
    ''' written in this order: `cycleId`, `repeat`, `runOrder`, the settings, the data table, then
    ''' `when` if recurring.
    ''' </summary>
    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim workElement As XmlElement
        workElement = method.CreateElement(_BLOCK_SECTION_NAME)
        AppendAttribute(method, workElement, _BLOCK_NAME_ATTRIBUTE_NAME, _name)
        AppendAttribute(method, workElement, _BLOCK_ID_ATTRIBUTE_NAME, _id)
        AppendAttribute(method, workElement, _BLOCK_TYPE_ATTRIBUTE_NAME, _type)
        node.AppendChild(workElement)

        Dim blockNode As XmlNode = workElement

        ' Left empty when no cycle is connected. `LoadConnectedCycle` reads empty text as "no
        ' cycle".
        workElement = method.CreateElement(_CYCLE_ELEMENT_NAME)
        If Not _cycleReference Is Nothing Then
            workElement.InnerText = _cycleReference.Id
        End If
        blockNode.AppendChild(workElement)

        workElement = method.CreateElement(_REPEAT_ELEMENT_NAME)
        ' Written as a plain integer, which `LoadRepeatSettings` reads back with `Integer.Parse`.
        workElement.InnerText = _times.ToString()
        blockNode.AppendChild(workElement)

        workElement = method.CreateElement(_REPEAT_RUN_ORDER_ELEMENT_NAME)
        Select Case _runOrder
            Case RunOrderDefinition.runOrderOrder
                workElement.InnerText = _RUN_ORDER_ORDER
            Case RunOrderDefinition.runOrderRandom
                workElement.InnerText = _RUN_ORDER_RANDOM
            Case RunOrderDefinition.runOrderStep
                workElement.InnerText = _RUN_ORDER_STEP
        End Select
        blockNode.AppendChild(workElement)
        _blockSettings.Save(method, blockNode)
        _cycleDataTable.Save(method, blockNode, True)
        ' Written only for recurring blocks, because on load its presence alone sets `Reoccurring`
        ' to True.
        If _reoccurring Then
            SaveWhenStatement(method, blockNode)
        End If
    End Sub

    ''' <summary>
    ''' Writes only the name and id attributes plus the data table with the False flag, which is all
    ''' that `LoadRunSettings` reads back.
    ''' </summary>
    Friend Sub SaveRunSettings(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim workElement As XmlElement

        workElement = method.CreateElement(_BLOCK_SECTION_NAME)
        AppendAttribute(method, workElement, _BLOCK_NAME_ATTRIBUTE_NAME, _name)
        AppendAttribute(method, workElement, _BLOCK_ID_ATTRIBUTE_NAME, _id)
        node.AppendChild(workElement)

        Dim blockNode As XmlNode = workElement
        _cycleDataTable.Save(method, blockNode, False)
    End Sub

    ''' <summary>
    ''' Stores the cycle and registers `UpdateBlockInformation` with it so later variable changes
    ''' reach the data table. The table is then synchronised with the cycle's current variables.
    ''' Nothing here unregisters a previously connected cycle, so switching cycles goes through
    ''' `DisconnectCycle` first.
    ''' </summary>
    Friend Sub ConnectCycle(ByVal cycleRef As Cycle)
        _cycleReference = cycleRef
        CycleReference.ConnectedBlock(AddressOf UpdateBlockInformation)
        Dim variableList As FieldDataContainer
        variableList = _cycleReference.GetCycleDataVariables()
        _cycleDataTable.UpdateVariableTable(variableList, cycleRef.Id)
    End Sub

    ''' <summary>
    ''' Does nothing when no cycle is connected. Otherwise it unregisters the same callback, drops
    ''' the reference and replaces the data table with an empty one, discarding all row values.
    ''' </summary>
    Friend Sub DisconnectCycle()
        If Not CycleReference Is Nothing Then
            CycleReference.DisconnectedBlock(AddressOf UpdateBlockInformation)
            CycleReference = Nothing
            _cycleDataTable = Nothing
            _cycleDataTable = New CycleDataTable()
        End If
    End Sub

    ''' <summary>
    ''' Connection is defined solely by `CycleReference` being set.
    ''' </summary>
    Friend Function IsBlockConnectedToCycle() As Boolean
        If CycleReference Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds one `CycleInstance` per data-table row for the connected cycle. The keyword list,
    ''' command data and the baseline-flow list are passed to the instances, and the keyword and
    ''' baseline-flow lists are built once and shared by all of them. The data table is modified as
    ''' a side effect.
    ''' </summary>
    Friend Function GenerateMDLCode(ByVal cycleCodeRef As CycleCode) As CycleRunList
        Dim allCodeForCycles As New CycleRunList()    ' Containter for all different runs a cycle must be made several times.
        Dim singleCycleInstance As CycleInstance                    'Holder for createing instance of a cycle run.
        Dim blockSettings As KeyValueList = GetBlockKeyWordValues()        ' Keywords for a block.

        Dim valuesForFields As KeyValueList 'Holder for specific values for the user data(UD) variables within a cycle for a given row
        Dim calculatedSystemValues As KeyValueList
        Dim commandList As KeyValueList


        Dim specificMethodValuesKeyValueList As New KeyValueList()
        ' The key joins the cycle id and "_BaseLineFlow"; for example, cycle id "C1" gives
        ' "C1_BaseLineFlow".
        specificMethodValuesKeyValueList.Add(cycleCodeRef.cycleId + "_BaseLineFlow", _blockSettings.BaselineFlow)   ' Block specific method settings for a cycle

        ' An empty table (no fields and no rows) still yields exactly one instance. Its system
        ' values are calculated without user data and stored in row 0, and the instance gets index
        ' 1, unlike the row indices used in the other branch.
        If _cycleDataTable.FieldDatacount = 0 And _cycleDataTable.RowCount = 0 Then ' Check if any data in  data table.l
            calculatedSystemValues = _cycleReference.GetCalculatedSystemData(Nothing, GetSpecificMethodValues())             ' No UD got calulated system variables.
            commandList = _cycleReference.GetCommandDataForCycle(Nothing)              ' Gather the command List of SV, UD and Cycle parameter.

            ' The calculated system values are written into the table before the row is read, so
            ' the instance sees them.
            For p As Integer = 0 To calculatedSystemValues.Count - 1                ' Update UD from the calculated system varaibles(SV).
                _cycleDataTable.UpdateVariableValue(0, CType(calculatedSystemValues.Item(p).Key, String), calculatedSystemValues.Item(p).Value)
            Next
            valuesForFields = _cycleDataTable.GetVariableValuesByRow(0)     ' Ad the updated UD  for the row.
            singleCycleInstance = New CycleInstance(cycleCodeRef, valuesForFields, blockSettings, commandList, specificMethodValuesKeyValueList, 1)
            singleCycleInstance.blockId = Id
            allCodeForCycles.AddCycleInstance(singleCycleInstance)      ' Add cycle instance to the run list.
        Else
            ' Walks rows `StartRow` through `EndRow` inclusive, and each row index becomes the
            ' instance index. For example, rows 0 to 2 give three instances numbered 0, 1 and 2.
            For i As Integer = _cycleDataTable.StartRow To _cycleDataTable.EndRow                                       ' Here at least one row in the data table.
                valuesForFields = _cycleDataTable.GetVariableValuesByRow(i)                     ' Get all the  UD for the specific row.
                ' System values depend on this row's user data and on the step's baseline flow
                ' from `GetSpecificMethodValues`.
                calculatedSystemValues = _cycleReference.GetCalculatedSystemData(valuesForFields, GetSpecificMethodValues()) ' Get the calculated SV based on cycle and the block.
                commandList = _cycleReference.GetCommandDataForCycle(valuesForFields)           ' Gather the command List of SV, UD and Cycle parameter.
                For j As Integer = 0 To calculatedSystemValues.Count - 1                                                ' update values marked as calculated and the UD with updated
                    _cycleDataTable.UpdateVariableValue(i, CType(calculatedSystemValues.Item(j).Key, String), calculatedSystemValues.Item(j).Value) 'Caluclated system value.
                Next
                ' Read again because `UpdateVariableValue` changed the row after the first read.
                valuesForFields = _cycleDataTable.GetVariableValuesByRow(i)                                             ' Get the UD for the row again.
                singleCycleInstance = New CycleInstance(cycleCodeRef, valuesForFields, blockSettings, commandList, specificMethodValuesKeyValueList, i)
                singleCycleInstance.blockId = Id
                allCodeForCycles.AddCycleInstance(singleCycleInstance)     ' Add singels cycle run to the run list.
            Next

        End If
        Return allCodeForCycles
    End Function

    ''' <summary>
    ''' Makes `numberOfSolutions` placeholder instances numbered from 0 without touching the cycle
    ''' or the data table; zero or less returns an empty list. The same empty list objects are
    ''' passed to every instance.
    ''' </summary>
    Friend Function SimulateCodeGeneration(ByVal cycleCodeRef As CycleCode, ByVal numberOfSolutions As Integer) As CycleRunList ' Creates the number of cycle
        Dim allCodeForCycles As CycleRunList                        'Containter for all different runs a cycle must be made several times.
        Dim singleCycleInstance As CycleInstance  'Holder for creating instance of a cycle run.

        Dim blockSettings As New KeyValueList()                     'Holder for builtin values for block settings.
        Dim cycleVariables As New KeyValueList()                        'Holder for builtin values from block settings, other blocks and method information.

        Dim fieldDataForCycle As New KeyValueList()                 'Holder for calculated variables values for a single run for a cycle,
        Dim specificMethodValues As New KeyValueList()
        allCodeForCycles = New CycleRunList()

        ' Creates the runs, the simulation main screen will set the label values with actual values.
        For i As Integer = 0 To numberOfSolutions - 1
            singleCycleInstance = New CycleInstance(cycleCodeRef, cycleVariables, blockSettings, fieldDataForCycle, specificMethodValues, i)
            singleCycleInstance.blockId = Id
            allCodeForCycles.AddCycleInstance(singleCycleInstance)
        Next
        Return allCodeForCycles
    End Function

    ''' <summary>
    ''' The adapter wraps the table current at call time. After `DisconnectCycle` replaces the
    ''' table, an adapter obtained earlier still refers to the old one.
    ''' </summary>
    Friend Function GetCycleDataTableAdapter() As CycleDataTableAdapter
        Return New CycleDataTableAdapter(_cycleDataTable)
    End Function

    ''' <summary>
    ''' Appends user messages to `message` and returns False if any selected check fails. The checks
    ''' do not stop at the first failure, so all problems are reported together.
    ''' </summary>
    Public Function Verify(ByRef message As StringBuilder, ByVal verificationPart As VerificationType, ByVal verifyMode As VerificationMode) As Boolean
        Dim retVal As Boolean = True
        Select Case verificationPart
            Case VerificationType.verifyAll
                If Not VerifyBlockStructure(message) Then
                    retVal = False
                End If

                If Not VerifyBlockSettings(message) Then
                    retVal = False
                End If

                If Not Me.IsBlockConnectedToCycle Then
                    retVal = False
                    Dim messageToUserArgList() As String = {Me.Name}
                    message.Append(MessageManager.Instance.GetMessageText("blockVerificationMessages", "notConnected", messageToUserArgList) + Environment.NewLine)
                Else
                    Dim cycleMessage As New StringBuilder
                    ' Computed once and passed both as a list and to
                    ' `RequiresDeveloperDefinedData`, so the cycle sees consistent field lists.
                    Dim developerDefinedFields As StringCollection = Me.GetDeveloperDefinedFields()

                    'Check if the cycle is verified in BlockCycleDataVerificationTest
                    If Not _cycleReference.Verify(Me.GetFieldDataForCycle(), _
                    Me.GetSpecificMethodValues(), Me.GetUserDefinedFields(), developerDefinedFields, cycleMessage, Cycle.VerificationType.verifyAll, verifyMode, Me.RequiresDeveloperDefinedData(developerDefinedFields)) Then
                        Dim messageToUserArgList() As String = {Me.Name}
                        message.Append(MessageManager.Instance.GetMessageText("blockVerificationMessages", "verifyingBlock", messageToUserArgList) + Environment.NewLine)
                        message.Append(cycleMessage)
                        retVal = False
                    End If

                    'Verification of the rules for the connected block and cycle
                    cycleMessage = New StringBuilder
                    If Not MethodManager.Instance.VerifyRulesForConnection(Id, CycleReference.Id, cycleMessage) Then
                        Dim messageToUserArgList() As String = {Me.Name}
                        message.Append(MessageManager.Instance.GetMessageText("blockVerificationMessages", "verifyingBlockRules", messageToUserArgList) + Environment.NewLine)
                        message.Append(cycleMessage)
                        retVal = False
                    End If
                End If

            Case VerificationType.verifyBlockSettings
                If Not VerifyBlockSettings(message) Then
                    retVal = False
                End If

            Case VerificationType.VerifyBlockStructure
                If Not VerifyBlockStructure(message) Then
                    retVal = False
                End If

            Case VerificationType.verifyConnectedBlock
                If Not Me.IsBlockConnectedToCycle() Then
                    retVal = False
                    Dim messageToUserArgList() As String = {Me.Name}
                    message.Append(MessageManager.Instance.GetMessageText("blockVerificationMessages", "notConnected", messageToUserArgList) + Environment.NewLine)
                Else
                    Dim developerDefinedFields As StringCollection = Me.GetDeveloperDefinedFields()
                    ' Same cycle check as in `verifyAll`, but messages go straight into the
                    ' caller's builder, and the connection rules are not checked.
                    If Not _cycleReference.Verify(Me.GetFieldDataForCycle(), _
                    Me.GetSpecificMethodValues(), Me.GetUserDefinedFields(), developerDefinedFields, message, Cycle.VerificationType.verifyAll, verifyMode, Me.RequiresDeveloperDefinedData(developerDefinedFields)) Then
                        retVal = False
                    End If
                End If
        End Select

        Return retVal
    End Function

    ''' <summary>
    ''' These getters only forward to `_blockSettings`, which owns the limits and the lists of
    ''' allowed values.
    ''' </summary>
    Friend Function GetTemperatureMax() As Integer
        Return _blockSettings.TemperatureMax()
    End Function

    Friend Function GetTemperatureMin() As Integer
        Return _blockSettings.TemperatureMin()
    End Function

    Friend Function GetAvaliableBaselineFlowValues() As KeyValueList
        Return _blockSettings.AvailiableBaselineFlowValues()
    End Function

    Friend Function GetAvaliableBufferChangeValues() As KeyValueList
        Return _blockSettings.AvailiableBufferChangeValues()
    End Function

    ''' <summary>
    ''' Clears only object references and identity strings; `Reoccurring`, `Times`, `RunOrder` and
    ''' `SameVial` keep their values. Members that dereference the cleared objects cannot be used
    ''' afterwards.
    ''' </summary>
    Friend Sub Reset()
        _blockSettings = Nothing
        _name = Nothing
        _id = Nothing
        _type = Nothing
        _cycleReference = Nothing
        _blockWhenStatementObj = Nothing
        _cycleDataTable = Nothing

    End Sub

    ''' <summary>
    ''' Copies configuration from the block with the given id onto this one. Settings are copied
    ''' only where this block's settings use them. It returns False when `MethodManager` refuses to
    ''' mark this block as recurring, and values copied up to that point stay in place.
    ''' </summary>
    Friend Function CopyCurrentData(ByVal originalBlockId As String) As Boolean
        Dim originBlock As Block = MethodManager.Instance.GetBlock(originalBlockId)

        BlockType = originBlock.BlockType
        Reoccurring = originBlock.Reoccurring
        ' `Times` is copied before `RunOrder`. For example, an origin with Times 3 and `inOrder`
        ' copied onto a new block (Times 1) keeps `inOrder`; in the reverse order it would drop to
        ' `runOrderStep`.
        Times = originBlock.Times
        RunOrder = originBlock.RunOrder
        SameVial = originBlock.SameVial

        If _blockSettings.useBaselineFlow Then
            _blockSettings.SetBaselineFlow = originBlock.BaselineFlowValue
        End If

        If _blockSettings.useTemperature Then
            _blockSettings.SetTemperature = originBlock.TemperatureValue
        End If

        If _blockSettings.useNormalizeOnTemperatureChange Then
            _blockSettings.SetNormalizeOnTemperatureChange = originBlock.NormalizeOnTemperatureChangeValue
        End If

        If _blockSettings.useRefresh Then
            _blockSettings.SetRefresh = originBlock.RefreshValue
        End If

        If _blockSettings.useBufferChange Then
            _blockSettings.SetBufferChange = originBlock.BufferChange
        End If

        If Reoccurring Then
            If Not MethodManager.Instance.SetBlockAsReoccurring(Id, originBlock.BlockWhenStatement.ReoccurringInBlock) Then
                Return False
            End If
            ' Only the value that belongs to the interval mode is copied (`Every` for
            ' `statusEvery`, `Distribute` for `statusDistribute`), while `First` and `Last` are
            ' always copied.
            _blockWhenStatementObj.IntervalSettings = originBlock.BlockWhenStatement.IntervalSettings
            If _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                _blockWhenStatementObj.Every = originBlock.BlockWhenStatement.Every
            ElseIf _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                _blockWhenStatementObj.Distribute = originBlock.BlockWhenStatement.Distribute
            End If
            _blockWhenStatementObj.First = originBlock.BlockWhenStatement.First
            _blockWhenStatementObj.Last = originBlock.BlockWhenStatement.Last
        End If

        ' Connects through `MethodManager` to the same cycle, then mirrors the origin table's
        ' field classification and row values.
        If Not originBlock.CycleReference Is Nothing Then
            MethodManager.Instance.ConnectBlockToCycle(Me, originBlock.CycleReference.Id)
            Dim originCycleDataTable As CycleDataTable = originBlock._cycleDataTable
            Dim currentCycleDataTable As CycleDataTable = _cycleDataTable

            ' Copy the UserDefined and system data a so that the current data table has same columns as the original.
            Dim headerList As KeyValueList = originCycleDataTable.Fields.CreateFieldList
            For i As Integer = 0 To headerList.Count - 1
                If originCycleDataTable.IsUserDefined(CType(headerList.Item(i).Key, String)) Then
                    currentCycleDataTable.SetFieldAsUserDefined(CType(headerList.Item(i).Key, String))
                ElseIf originCycleDataTable.IsDeveloperDefined(CType(headerList.Item(i).Key, String)) Then
                    currentCycleDataTable.SetFieldAsDeveloperDefined((CType(headerList.Item(i).Key, String)))
                End If
            Next

            Dim valueList As KeyValueList
            ' Adds one row per origin row and writes each value at the same row number it had in
            ' the origin table.
            For rowNumber As Integer = originCycleDataTable.StartRow To originCycleDataTable.EndRow
                currentCycleDataTable.AddRow()
                valueList = originCycleDataTable.GetVariableValuesByRow(rowNumber)
                For fieldIndex As Integer = 0 To valueList.Count - 1
                    currentCycleDataTable.UpdateVariableValue(rowNumber, valueList.Item(fieldIndex).Key.ToString, valueList.Item(fieldIndex).Value)
                Next
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Import generation and import parsing are both handled entirely by the current data table.
    ''' </summary>
    Friend Sub GenerateCycleDataTableImportSection(ByVal importStub As XmlDocument, ByVal currentNode As XmlNode)
        _cycleDataTable.GenerateImportSection(importStub, currentNode)
    End Sub

    Friend Sub ImportCycleDataTable(ByVal node As XmlNode)
        _cycleDataTable.ImportData(node)
    End Sub

    ''' <summary>
    ''' Assigns `_times` and `_runOrder` directly, bypassing the setters, so a stored Times 1 with
    ''' `inOrder` is kept as is. Non-numeric repeat text makes `Integer.Parse` throw, and run order
    ''' text outside the three constants throws `ModelException`.
    ''' </summary>
    Private Sub LoadRepeatSettings(ByVal node As XmlNode, ByVal version As String)
        Dim workNode As XmlNode
        Dim elementData As String

        workNode = node.SelectSingleNode(_REPEAT_ELEMENT_NAME)
        If workNode Is Nothing Then
            Throw New ModelException("Repeat node does not exist.")
        End If
        elementData = workNode.InnerText
        _times = Integer.Parse(elementData)

        workNode = node.SelectSingleNode(_REPEAT_RUN_ORDER_ELEMENT_NAME)
        If workNode Is Nothing Then
            Throw New ModelException("Run order node does not exist.")
        End If
        elementData = workNode.InnerText
        If elementData.Equals(_RUN_ORDER_ORDER) Then
            _runOrder = RunOrderDefinition.runOrderOrder
        ElseIf elementData.Equals(_RUN_ORDER_RANDOM) Then
            _runOrder = RunOrderDefinition.runOrderRandom
        ElseIf elementData.Equals(_RUN_ORDER_STEP) Then
            _runOrder = RunOrderDefinition.runOrderStep
        Else
            Throw New ModelException("Run order is not a valid value (" + elementData + ").")
        End If

    End Sub

    ''' <summary>
    ''' A missing `cycleId` element throws. Empty text means no connected cycle. Any other text must
    ''' be an id that `MethodManager.ConnectBlockToCycle` accepts, or a `ModelException` naming it
    ''' is thrown.
    ''' </summary>
    Private Sub LoadConnectedCycle(ByVal node As XmlNode, ByVal version As String)
        Dim workNode As XmlNode

        workNode = node.SelectSingleNode(_CYCLE_ELEMENT_NAME)
        If workNode Is Nothing Then
            Throw New ModelException("CYCLE_SECTION_DOES_NOT_EXIST")
        Else
            Dim elementData As String

            elementData = workNode.InnerText
            If Not String.IsNullOrEmpty(elementData) Then
                If Not MethodManager.Instance.ConnectBlockToCycle(Me, elementData) Then
                    Throw New ModelException("Referred cycle that should be connected to the block does not exist (" + elementData + ").")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no when section, otherwise a statement filled from its
    ''' children by element name. Unknown children are ignored, and a missing `intervalStatus` child
    ''' leaves the statement's default mode.
    ''' </summary>
    Private Shared Function LoadWhenStatement(ByVal node As XmlNode, ByVal version As String) As BlockWhenStatement
        Dim workNode As XmlNode
        Dim retVal As BlockWhenStatement = Nothing
        Dim elementData As String

        workNode = node.SelectSingleNode(_WHEN_SECTION_NAME)
        If Not workNode Is Nothing Then
            Dim element As XmlNode

            retVal = New BlockWhenStatement

            For Each element In workNode
                elementData = element.Name
                Select Case elementData
                    Case _BLOCK_WHEN_ELEMENT_NAME
                        If Not String.IsNullOrEmpty(element.InnerText) Then
                            retVal.ReoccurringInBlock = element.InnerText
                        End If
                    ' Empty frequency or distribution text reads as 1, which is what
                    ' `SaveWhenStatement` produces for the value not used by the mode. Non-numeric
                    ' text makes `CInt` throw.
                    Case _FREQUENCY_WHEN_ELEMENT_NAME
                        If Not String.IsNullOrEmpty(element.InnerText) Then
                            retVal.Every = CInt(element.InnerText)
                        Else
                            retVal.Every = 1
                        End If
                    Case _DISTRIBUTION_WHEN_ELEMENT_NAME
                        If Not String.IsNullOrEmpty(element.InnerText) Then
                            retVal.Distribute = CInt(element.InnerText)
                        Else
                            retVal.Distribute = 1
                        End If
                    ' Empty `first` or `last` text keeps the statement's default. Text such as
                    ' "True" or "False", as written by `Save`, converts through `CBool`.
                    Case _FIRST_WHEN_ELEMENT_NAME
                        If Not String.IsNullOrEmpty(element.InnerText) Then
                            retVal.First = CBool(element.InnerText)
                        End If
                    Case _LAST_WHEN_ELEMENT_NAME
                        If Not String.IsNullOrEmpty(element.InnerText) Then
                            retVal.Last = CBool(element.InnerText)
                        End If
                    Case _REOCCURRING_TYPE_ELEMENT_NAME
                        ' An empty or unrecognised `intervalStatus` falls through to the
                        ' `ModelException`, since only the three known strings are mapped.
                        If element.InnerText.Equals(_INTERVAL_STATUS_NONE) Then
                            retVal.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone
                        ElseIf element.InnerText.Equals(_INTERVAL_STATUS_EVERY) Or _
                        element.InnerText.Equals(_INTERVAL_STATUS_AT_LEAST_EVERY) Then
                            retVal.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery
                        ElseIf element.InnerText.Equals(_INTERVAL_STATUS_DISTRIBUTE) Then
                            retVal.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute
                        Else
                            Throw New ModelException("Error in recurring settings regarding distribution and frequency.")
                        End If
                End Select
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Writes the `block`, `frequency`, `first`, `last`, `distribution` and `intervalStatus`
    ''' children in that order. For example, `statusEvery` with Every 3 writes frequency "3" and
    ''' distribution "", which reloads as Every 3 and Distribute 1.
    ''' </summary>
    Private Sub SaveWhenStatement(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim workElement As XmlElement

        workElement = method.CreateElement(_WHEN_SECTION_NAME)
        node.AppendChild(workElement)

        If Not _blockWhenStatementObj Is Nothing Then
            Dim parentElement As XmlNode = workElement

            workElement = method.CreateElement(_BLOCK_WHEN_ELEMENT_NAME)
            workElement.InnerText = _blockWhenStatementObj.ReoccurringInBlock
            parentElement.AppendChild(workElement)

            ' Only the number belonging to the current mode is written; the other element is left
            ' empty.
            Dim everyDistribute As String = Nothing
            Dim distribute As String = Nothing

            Select Case _blockWhenStatementObj.IntervalSettings
                Case BlockWhenStatement.IntervalStatus.statusNone
                    everyDistribute = ""
                    distribute = ""
                Case BlockWhenStatement.IntervalStatus.statusEvery
                    everyDistribute = _blockWhenStatementObj.Every.ToString
                    distribute = ""
                Case BlockWhenStatement.IntervalStatus.statusDistribute
                    everyDistribute = ""
                    distribute = _blockWhenStatementObj.Distribute.ToString
            End Select

            workElement = method.CreateElement(_FREQUENCY_WHEN_ELEMENT_NAME)
            workElement.InnerText = everyDistribute
            parentElement.AppendChild(workElement)

            workElement = method.CreateElement(_FIRST_WHEN_ELEMENT_NAME)
            workElement.InnerText = _blockWhenStatementObj.First.ToString
            parentElement.AppendChild(workElement)

            workElement = method.CreateElement(_LAST_WHEN_ELEMENT_NAME)
            workElement.InnerText = _blockWhenStatementObj.Last.ToString
            parentElement.AppendChild(workElement)

            workElement = method.CreateElement(_DISTRIBUTION_WHEN_ELEMENT_NAME)
            workElement.InnerText = distribute
            parentElement.AppendChild(workElement)

            workElement = method.CreateElement(_REOCCURRING_TYPE_ELEMENT_NAME)
            ' Written as text so `LoadWhenStatement` can map it back. The final `Else` covers any
            ' other `IntervalStatus` value.
            If _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone Then
                workElement.InnerText = _INTERVAL_STATUS_NONE
            ElseIf _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                workElement.InnerText = _INTERVAL_STATUS_EVERY
            ElseIf _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                workElement.InnerText = _INTERVAL_STATUS_DISTRIBUTE
            Else
                Throw New ModelException("Error in recurring settings regarding distribution and frequency.")
            End If
            parentElement.AppendChild(workElement)
        End If
    End Sub

    ''' <summary>
    ''' Creates the attribute on the owning document before appending, since `XmlDocument` requires
    ''' nodes to be created by the document they join.
    ''' </summary>
    Private Shared Sub AppendAttribute(ByVal document As XmlDocument, ByVal workElement As XmlElement, ByVal attributeName As String, ByVal value As String)
        Dim attribute As XmlAttribute

        attribute = document.CreateAttribute(attributeName)
        attribute.Value = value
        workElement.Attributes.Append(attribute)
    End Sub

    ''' <summary>
    ''' Checks the name, the recurrence rules and the purpose, appending one line per problem. It
    ''' returns False if any check failed.
    ''' </summary>
    Private Function VerifyBlockStructure(ByVal message As StringBuilder) As Boolean
        Dim retVal As Boolean = True

        If Not VerifyBlockName(Name) Then
            retVal = False
            message.Append("The assay step name """ + Name + """ is invalid. Assay step name may not exceed 20 characters and may not contain " _
            + GetInvalidChars(Name) + Environment.NewLine)
        End If

        If Reoccurring Then
            ' A block may not recur in itself; the stored target is compared with this block's own
            ' id.
            If String.Compare(_blockWhenStatementObj.ReoccurringInBlock, Id) = 0 Then
                retVal = False
                message.Append("The assay step """ + Name + """ is recurring in itself." + Environment.NewLine)
            End If

            ' `IndexOf` returns -1 when the target id is not among the blocks returned by
            ' `FetchAllBlocks`.
            If MethodManager.Instance.FetchAllBlocks().IndexOf(_blockWhenStatementObj.ReoccurringInBlock) = -1 Then
                retVal = False
                message.Append("The assay step """ + Name + """ is set to recur in an assay step that does not exist." + Environment.NewLine)
            End If

            If _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                If Not BlockWhenStatement.VerifyEvery(_blockWhenStatementObj.Every) Then
                    retVal = False
                    message.Append("The assay step """ + Name + """ has an invalid value for 'Every'." + Environment.NewLine)
                End If
            End If

            If _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                If Not BlockWhenStatement.VerifyDistribute(_blockWhenStatementObj.Distribute) Then
                    retVal = False
                    message.Append("The assay step """ + Name + """ has an invalid value for 'Distribute'." + Environment.NewLine)
                End If
            End If

            ' In `statusNone` mode the step would only run at the first or last position, so with
            ' both flags off it would never run.
            If _blockWhenStatementObj.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone Then
                If _blockWhenStatementObj.First = False And _blockWhenStatementObj.Last = False Then
                    retVal = False
                    message.Append("The assay step """ + Name + """ recurrance will not be run with current settings." + Environment.NewLine)
                End If
            End If
        End If

        'Check so that the block type setting is correct. Reset to empty (default) if not so. Empty default value is allowed when 
        'pasting cycles from old methods.
        If Not MethodManager.Instance.Configuration.blockTypes.ContainsValue(_type) Then
            retVal = False
            ' "" is what `Load` leaves for an unknown stored type and is reported as "not
            ' specified". Any other unlisted value, including the constructor's single space, is
            ' reported as an invalid purpose.
            If _type = "" Then
                message.Append("The purpose for assay step """ + Name + """ has not been specified." + Environment.NewLine)
            Else
                message.Append("The assay step """ + Name + """ has an invalid purpose." + Environment.NewLine)
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Settings errors are collected first so they can be appended under one heading naming the
    ''' step.
    ''' </summary>
    Private Function VerifyBlockSettings(ByVal message As StringBuilder) As Boolean
        Dim tmpMessage As New StringBuilder
        Dim retVal As Boolean = True

        If Not _blockSettings.Verify(tmpMessage) Then
            message.Append("Errors in assay step settings for assay step '" + Name + "' " + Environment.NewLine + tmpMessage.ToString() + Environment.NewLine)
            retVal = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' The pattern is anchored at both ends and allows 1 to 20 characters from ASCII letters,
    ''' digits, space, a few listed accented letters and the listed punctuation. "Wash 1" passes,
    ''' while "" and any 21-character name fail.
    ''' </summary>
    Friend Overloads Shared Function VerifyBlockName(ByVal nameValue As String) As Boolean
        Dim retVal As Boolean = True

        If Not Regex.IsMatch(nameValue, "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
            retVal = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Produces "$(AssayStep)" and "$(AssayStepPurpose)" keys, plus "$(Temp#)" only when
    ''' temperature applies. "$(Buffer)" is added only when the buffer change letter is A to D in
    ''' either case.
    ''' </summary>
    Private Function GetBlockKeyWordValues() As KeyValueList
        Dim retVal As New KeyValueList()
        retVal.Add("$(" + KEYWORD_BLOCK_NAME + ")", _name)
        retVal.Add("$(" + KEYWORD_BLOCK_TYPE + ")", BlockType)
        If BlockSettingsItem.useTemperature Then
            retVal.Add("$(" + KEYWORD_BLOCK_TEMPERATURE + ")", BlockSettingsItem.Temperature.ToString())
        End If

        Dim foundMatchForBufferPosition As Boolean = False
        Dim bufferPositionToFind As String = Nothing

        If Not BlockSettingsItem.BufferChange Is Nothing Then
            ' Letters A to D map to generic settings `BufferPos1` to `BufferPos4`. For example,
            ' "b" looks up `BufferPos2`, and an empty name there becomes "Buffer B".
            Select Case BlockSettingsItem.BufferChange.ToUpper
                Case "A"
                    foundMatchForBufferPosition = True
                    bufferPositionToFind = "BufferPos1"
                Case "B"
                    foundMatchForBufferPosition = True
                    bufferPositionToFind = "BufferPos2"
                Case "C"
                    foundMatchForBufferPosition = True
                    bufferPositionToFind = "BufferPos3"
                Case "D"
                    foundMatchForBufferPosition = True
                    bufferPositionToFind = "BufferPos4"
            End Select

            If foundMatchForBufferPosition Then
                Dim bufferName As String = CType(MethodManager.Instance.GenericMethodSettings.ItemValue(bufferPositionToFind), GenericSetting).Value
                If bufferName = "" Then
                    bufferName = KEYWORD_BLOCK_BUFFER + " " + BlockSettingsItem.BufferChange.ToUpper
                End If
                retVal.Add("$(" + KEYWORD_BLOCK_BUFFER + ")", bufferName)
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Carries the step's baseline flow under "baselineFlow" to the cycle's calculation and
    ''' verification calls.
    ''' </summary>
    Private Function GetSpecificMethodValues() As KeyValueList
        Dim retVal As New KeyValueList()
        retVal.Add(_METHOD_VALUE_BASELINE_FLOW, _blockSettings.BaselineFlow)
        Return retVal
    End Function

    ''' <summary>
    ''' Uses the same empty-table test as `GenerateMDLCode` and returns Nothing in that case.
    ''' Otherwise it returns one value list per row, from `StartRow` to `EndRow`.
    ''' </summary>
    Private Function GetFieldDataForCycle() As ArrayList
        Dim retVal As New ArrayList()
        If _cycleDataTable.FieldDatacount = 0 And _cycleDataTable.RowCount = 0 Then ' Check if any data in  data table.l
            retVal = Nothing
        Else
            For i As Integer = _cycleDataTable.StartRow To _cycleDataTable.EndRow
                retVal.Add(_cycleDataTable.GetVariableValuesByRow(i))
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns Nothing when the table has no column headers. It returns an empty collection when
    ''' headers exist but none is user-defined.
    ''' </summary>
    Private Function GetUserDefinedFields() As StringCollection
        Dim retVal As New StringCollection()
        Dim columns As ArrayList = _cycleDataTable.GetVariableColumnHeaders

        If Not columns Is Nothing AndAlso columns.Count > 0 Then
            For i As Integer = 0 To columns.Count - 1
                If _cycleDataTable.IsUserDefined(CType(columns(i), String)) Then
                    retVal.Add(CType(columns(i), String))
                End If
            Next
        Else
            retVal = Nothing
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns Nothing when there are no column headers, otherwise only the columns marked
    ''' developer-defined, which may be an empty collection.
    ''' </summary>
    Private Function GetDeveloperDefinedFields() As StringCollection
        Dim retVal As New StringCollection
        Dim columns As ArrayList = _cycleDataTable.GetVariableColumnHeaders

        If Not columns Is Nothing AndAlso columns.Count > 0 Then
            For i As Integer = 0 To columns.Count - 1
                If _cycleDataTable.IsDeveloperDefined(CType(columns(i), String)) Then
                    retVal.Add(CType(columns(i), String))
                End If
            Next
        Else
            retVal = Nothing
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns True as soon as any listed developer-defined field does not allow an undefined
    ''' value. It returns False for Nothing or an empty list.
    ''' </summary>
    Private Function RequiresDeveloperDefinedData(ByVal developerDefinedFieldsList As StringCollection) As Boolean
        Dim ret As Boolean
        Dim developerDefinedField As FieldData

        If developerDefinedFieldsList Is Nothing Then
            ret = False
        Else
            For i As Integer = 0 To developerDefinedFieldsList.Count - 1
                developerDefinedField = _cycleDataTable.Fields.GetField(developerDefinedFieldsList(i))
                If Not developerDefinedField.Value.AllowUndefined Then
                    Return True
                End If
            Next
            ret = False
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Tests each character on its own against the name pattern, where a single character satisfies
    ''' the length rule. Failing characters are collected once each, in first-seen order; for
    ''' example, "a&lt;b&lt;c&gt;" gives "&lt;&gt;".
    ''' </summary>
    Private Shared Function GetInvalidChars(ByVal value As String) As String
        Dim invalidChars As New StringBuilder

        For i As Integer = 0 To value.Length - 1
            If Not Regex.IsMatch(value.Chars(i), "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
                If invalidChars.ToString.IndexOf(value.Chars(i)) = -1 Then
                    invalidChars.Append(value.Chars(i))
                End If
            End If
        Next
        Return invalidChars.ToString
    End Function

    ''' <summary>
    ''' Callback registered with the cycle in `ConnectCycle`; it passes the cycle's new variable
    ''' list and id straight to the data table.
    ''' </summary>
    Public Sub UpdateBlockInformation(ByVal variables As FieldDataContainer, ByVal cycleId As String)
        _cycleDataTable.UpdateVariableTable(variables, cycleId)
    End Sub

End Class
