' Defines the abstract base that every method command derives from, with the shared parts of
' reading and writing a command in the method XML. Load reads the version attribute and the
' user-defined columns, then calls the subclass's LoadCommand. Save builds the command element in
' the reverse direction and lets SaveCommand fill the rest. The data items live in one
' KeyValueList, and subclasses register them through the protected add and remove methods, which
' also attach and detach the change relay. Protected helpers write and read those items as a
' "dataItems" element.
Imports System.Xml
Imports System.Text
Imports System.Collections.Specialized
Imports Solrato.MethodRun.Util

''' <summary>
''' Base of every method command. It keeps the command's data items (DataClassifierBase objects
''' keyed by name, enumerated as DictionaryEntry) and its user-defined columns, and writes the
''' "command" element of the method file: id, class and version attributes, the user-defined
''' columns, then whatever SaveCommand adds.
''' </summary>
Public MustInherit Class BaseCommand
    Implements IEnumerable

    ''' <summary>
    ''' Load and Save both use these element and attribute names. Changing one makes method files
    ''' saved before the change unreadable.
    ''' </summary>
    Private Const _COMMAND_ELEMENT_NAME As String = "command"
    Private Const _COMMAND_ID_ATTRIBUTE_NAME As String = "id"
    Private Const _COMMAND_CLASS_ATTRIBUTE_NAME As String = "class"
    Private Const _COMMAND_VERSION_ATTRIBUTE_NAME As String = "version"
    Private Const _DATA_ITEMS_ELEMENT_NAME As String = "dataItems"
    Private Const _USER_DEFINED_COLUMNS_ELEMENT_NAME As String = "userDefinedColumns"
    Private Const _USER_DEFINED_COLUMN_ELEMENT_NAME As String = "column"

    ''' <summary>
    ''' One logger is shared by all commands. AddToLog puts GuiName in front of each message so
    ''' entries of different commands can be told apart.
    ''' </summary>
    Private Shared _log As log4net.ILog = LogManagement.LogManager.GetLogger(GetType(BaseCommand))

    Private _id As String
    Private _name As String
    Private _nameIdentifier As Integer
    Private _cycleReference As Cycle
    Private _increasedSampleThorughput As Boolean
    Private _commandRuleType As String
    ''' <summary>
    ''' Holds data items keyed by name. Each registered item's VariableStateChangedEvent is handled
    ''' by OnVariableStateChanged for as long as it is in this list.
    ''' </summary>
    Private _dataClassifierObjects As New KeyValueList
    Private _userDefinedColumns As New KeyValueList

    Public Enum verificationMode
        templateMode
        runMode
    End Enum

    Public Enum logType
        commandInfo
        commandError
    End Enum

    ''' <summary>
    ''' Added and Removed fire only when the list actually changed; Changed relays an item's
    ''' VariableStateChangedEvent with this command as sender.
    ''' </summary>
    Public Event DataClassifierObjectAddedEvent(ByVal sender As BaseCommand, ByVal data As DataClassifierBase)
    Public Event DataClassifierObjectRemovedEvent(ByVal sender As BaseCommand, ByVal data As DataClassifierBase)
    Public Event DataClassifierObjectChangedEvent(ByVal sender As BaseCommand, ByVal data As DataClassifierBase)

#Region "Properties"
    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property NameIdentifier() As Integer
        Get
            Return _nameIdentifier
        End Get
        Set(ByVal value As Integer)
            _nameIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Name and number as shown to the user, e.g. "Sample 2".
    ''' </summary>
    Public ReadOnly Property GuiName() As String
        Get
            ' VB's & turns the integer into text and treats a Nothing name as empty, so an unnamed
            ' command with identifier 3 shows " 3".
            Return _name & " " & _nameIdentifier
        End Get
    End Property

    Public Property CycleReference() As Cycle
        Get
            Return _cycleReference
        End Get
        Set(ByVal value As Cycle)
            _cycleReference = value
        End Set
    End Property

    Public Property IncreasedSampleThorughput() As Boolean
        Get
            Return _increasedSampleThorughput
        End Get
        Set(ByVal value As Boolean)
            _increasedSampleThorughput = value
        End Set
    End Property

    Public Property CommandRuleType() As String
        Get
            Return _commandRuleType
        End Get
        Set(ByVal value As String)
            _commandRuleType = value
        End Set
    End Property

    ''' <summary>
    ''' Column name to UserDefinedValues.
    ''' </summary>
    Public ReadOnly Property UserDefinedColumns() As KeyValueList
        Get
            Return _userDefinedColumns
        End Get
    End Property

    Public MustOverride ReadOnly Property Refereable() As Boolean
    Public MustOverride ReadOnly Property RequiredDataCollectionRate() As Integer
#End Region

#Region "Command contract"
    Public MustOverride Sub Initialize(ByVal id As String)
    Public MustOverride Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
    Public MustOverride Sub HideCommand()
    Public MustOverride Sub PrintTemplate()
    Public MustOverride Sub LoadCommand(ByVal commandVersion As String, ByVal node As XmlNode, ByVal methodRunVersion As String)
    Public MustOverride Sub SaveCommand(ByVal method As XmlDocument, ByVal node As XmlNode)
    Public MustOverride Function GetKeyWords() As String
    Public MustOverride Function GetParamCode() As String
    Public MustOverride Function GetTemplateCode() As String
    Public MustOverride Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder, ByVal verifyMode As verificationMode) As Boolean
    Public MustOverride Function Verify(ByRef message As StringBuilder) As Boolean
    Public MustOverride Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
    Public MustOverride Function GetCommandDetails() As StringCollection
    Public MustOverride Function GetCommandSummary() As String
    Public MustOverride Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList
    Public MustOverride Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)
    Public MustOverride Sub SetVariableValues(ByVal variableValuesList As KeyValueList)
    Public MustOverride Function GetRefereableParts() As KeyValueList
    Public MustOverride Function GetVariables() As FieldDataContainer
    Public MustOverride Function GetFields() As FieldDataContainer
    Public MustOverride Function GetAllFields() As FieldDataContainer
    Public MustOverride Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList
    Public MustOverride Function GenerateMDLCode() As String
    Public MustOverride Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase

    ''' <summary>
    ''' Does nothing unless a subclass overrides it.
    ''' </summary>
    Public Overridable Sub CreatePredefinedReportPoints()
    End Sub

    ''' <summary>
    ''' Commands with position-bound user-defined columns add the column to the position's
    ''' variable properties; others have none and return False.
    ''' </summary>
    Public Overridable Function AddUserDefinedColumnToPositionVariableProperties(ByVal posItem As PositionItem, ByVal userdefinedColumn As DictionaryEntry) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The default Nothing goes with the default False of
    ''' AddUserDefinedColumnToPositionVariableProperties: commands without position-bound columns
    ''' give no key.
    ''' </summary>
    Public Overridable Function GetUserdefinedColumnKeyForPositionVariableProperties(ByVal posItem As PositionItem, ByVal userdefinedColumn As DictionaryEntry) As String
        Return Nothing
    End Function
#End Region

#Region "Load and save"
    ''' <summary>
    ''' Reads the user-defined columns, then hands the element to LoadCommand with the command
    ''' version it was saved with.
    ''' </summary>
    Public Sub Load(ByVal node As XmlNode, ByVal methodRunVersion As String)
        ' Without a version attribute, LoadCommand receives "" as the command version.
        Dim versionAttribute As XmlAttribute = node.Attributes(_COMMAND_VERSION_ATTRIBUTE_NAME)
        Dim commandVersion As String = ""
        If Not versionAttribute Is Nothing Then
            commandVersion = versionAttribute.Value
        End If

        ' Cleared first, so loading into an existing command replaces its columns instead of
        ' adding to them.
        _userDefinedColumns.Clear()
        Dim columnsNode As XmlNode = node.SelectSingleNode(_USER_DEFINED_COLUMNS_ELEMENT_NAME)
        If Not columnsNode Is Nothing Then
            For Each columnNode As XmlNode In columnsNode.SelectNodes(_USER_DEFINED_COLUMN_ELEMENT_NAME)
                Dim column As New UserDefinedValues
                ' Each column element needs name, variableName, dataType and predefined
                ' attributes. A missing one makes .Value throw a NullReferenceException, and the
                ' load stops part-way with some columns already added.
                column.VariableName = columnNode.Attributes("variableName").Value
                ' Parses the enum member name that Save writes with DataTypeValue.ToString. An
                ' unknown name makes Enum.Parse throw.
                column.DataTypeValue = CType([Enum].Parse(GetType(UserDefinedValues.userDefinedDataTypes), columnNode.Attributes("dataType").Value), UserDefinedValues.userDefinedDataTypes)
                column.PredefinedColumn = Boolean.Parse(columnNode.Attributes("predefined").Value)
                _userDefinedColumns.Add(columnNode.Attributes("name").Value, column)
            Next
        End If

        ' Runs last, so the subclass already sees the loaded user-defined columns.
        LoadCommand(commandVersion, node, methodRunVersion)
    End Sub

    ''' <summary>
    ''' Appends this command's "command" element to node.
    ''' </summary>
    Public Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim commandElement As XmlElement = method.CreateElement(_COMMAND_ELEMENT_NAME)
        commandElement.SetAttribute(_COMMAND_ID_ATTRIBUTE_NAME, _id)
        ' The full runtime type name is stored. The version is that of the assembly defining the
        ' concrete command, which Load later hands to LoadCommand so a subclass can tell older
        ' saved formats apart.
        commandElement.SetAttribute(_COMMAND_CLASS_ATTRIBUTE_NAME, Me.GetType.FullName)
        commandElement.SetAttribute(_COMMAND_VERSION_ATTRIBUTE_NAME, Me.GetType.Assembly.GetName.Version.ToString)
        ' Appended to node before any children are added. Inside it, the columns element comes
        ' first, then whatever SaveCommand writes.
        node.AppendChild(commandElement)

        ' With no columns, no element is written. Load treats a missing element as no columns, so
        ' the round trip matches.
        If _userDefinedColumns.Count > 0 Then
            Dim columnsElement As XmlElement = method.CreateElement(_USER_DEFINED_COLUMNS_ELEMENT_NAME)
            commandElement.AppendChild(columnsElement)
            For Each entry As DictionaryEntry In _userDefinedColumns
                Dim column As UserDefinedValues = CType(entry.Value, UserDefinedValues)
                Dim columnElement As XmlElement = method.CreateElement(_USER_DEFINED_COLUMN_ELEMENT_NAME)
                columnElement.SetAttribute("name", CStr(entry.Key))
                columnElement.SetAttribute("variableName", column.VariableName)
                columnElement.SetAttribute("dataType", column.DataTypeValue.ToString)
                ' Boolean.ToString writes "True" or "False", which Boolean.Parse in Load reads
                ' back.
                columnElement.SetAttribute("predefined", column.PredefinedColumn.ToString)
                columnsElement.AppendChild(columnElement)
            Next
        End If

        ' SaveCommand receives the command element, not node, so its output lands inside this
        ' command's element after the columns.
        SaveCommand(method, commandElement)
    End Sub

    ''' <summary>
    ''' Fills the data items that exist now from the "dataItems" element under node.
    ''' </summary>
    Protected Sub LoadDataClassifierObjects(ByVal node As XmlNode, ByVal version As String)
        ' SelectSingleNode with a bare name finds only a direct child of node.
        Dim itemsNode As XmlNode = node.SelectSingleNode(_DATA_ITEMS_ELEMENT_NAME)
        If itemsNode Is Nothing Then
            Throw New ModelException("Section for data classifier objects missing (dataItems) in command " & _id & ".")
        End If
        ' Only items already registered are filled; each receives the same dataItems node. Nothing
        ' here creates items for entries found in the file.
        For Each entry As DictionaryEntry In _dataClassifierObjects
            CType(entry.Value, DataClassifierBase).Load(itemsNode, version)
        Next
    End Sub

    Protected Sub SaveDataClassifierObjects(ByVal method As XmlDocument, ByVal node As XmlNode)
        ' The dataItems element is written even when there are no items, so a later
        ' LoadDataClassifierObjects on that output does not throw.
        Dim itemsElement As XmlElement = method.CreateElement(_DATA_ITEMS_ELEMENT_NAME)
        node.AppendChild(itemsElement)
        For Each entry As DictionaryEntry In _dataClassifierObjects
            CType(entry.Value, DataClassifierBase).Save(method, itemsElement)
        Next
    End Sub
#End Region

#Region "Data items"
    ''' <summary>
    ''' Nothing when no item is stored under key.
    ''' </summary>
    Public Function GetDataClassifierObject(ByVal key As String) As DataClassifierBase
        Return CType(_dataClassifierObjects.ItemValue(key), DataClassifierBase)
    End Function

    Public Function DataClassifierObjectExists(ByVal key As String) As Boolean
        Return _dataClassifierObjects.Contains(key)
    End Function

    ''' <summary>
    ''' A key already in use keeps its first item. Changes of the item's variable state are passed
    ''' on as DataClassifierObjectChangedEvent.
    ''' </summary>
    Protected Sub AddDataClassifierObject(ByVal key As String, ByVal data As DataClassifierBase)
        ' Add returns a negative index when the key is taken. Adding a second item under "Volume"
        ' then attaches no handler and raises no event, and that second item's changes are never
        ' relayed.
        If _dataClassifierObjects.Add(key, data) >= 0 Then
            AddHandler data.VariableStateChangedEvent, AddressOf OnVariableStateChanged
            RaiseEvent DataClassifierObjectAddedEvent(Me, data)
        End If
    End Sub

    Protected Sub RemoveDataClassifierObject(ByVal key As String)
        ' Fetched before removal because the handler must be detached from the exact object. For
        ' an unknown key Remove returns False and nothing else happens.
        Dim data As DataClassifierBase = GetDataClassifierObject(key)
        If _dataClassifierObjects.Remove(key) Then
            RemoveHandler data.VariableStateChangedEvent, AddressOf OnVariableStateChanged
            RaiseEvent DataClassifierObjectRemovedEvent(Me, data)
        End If
    End Sub

    Private Sub OnVariableStateChanged(ByVal data As DataClassifierBase)
        RaiseEvent DataClassifierObjectChangedEvent(Me, data)
    End Sub

    ''' <summary>
    ''' Each element is a DictionaryEntry whose Value must be cast to DataClassifierBase, as Load
    ''' and Save here do.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _dataClassifierObjects.GetEnumerator
    End Function
#End Region

#Region "User-defined columns and log"
    Protected Sub AddUserDefinedColumn(ByVal columnName As String, ByVal column As UserDefinedValues)
        ' Only the column is stored. RemoveUserDefinedColumn later also drops the data item under
        ' the column's VariableName, which does nothing if no item was registered under that name.
        _userDefinedColumns.Add(columnName, column)
    End Sub

    ''' <summary>
    ''' Drops the column and the data item named by its VariableName. False when there is no such
    ''' column.
    ''' </summary>
    Protected Function RemoveUserDefinedColumn(ByVal columnName As String) As Boolean
        Dim column As UserDefinedValues = CType(_userDefinedColumns.ItemValue(columnName), UserDefinedValues)
        If column Is Nothing Then
            Return False
        End If
        ' The data item goes first, then the column; the result reflects only the column removal.
        RemoveDataClassifierObject(column.VariableName)
        Return _userDefinedColumns.Remove(columnName)
    End Function

    Protected Sub AddToLog(ByVal message As String, ByVal type As logType)
        ' Only commandError goes to the error level; any other logType is logged as info.
        If type = logType.commandError Then
            _log.Error(GuiName & ": " & message)
        Else
            _log.Info(GuiName & ": " & message)
        End If
    End Sub
#End Region
End Class
