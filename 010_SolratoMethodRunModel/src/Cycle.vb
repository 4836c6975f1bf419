Imports Solrato.LogManagement
Imports Solrato.MethodRun.Interfaces
Imports Solrato.MethodRun.Model.MDLData
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Windows.Forms
Imports System.Text

''' <summary>
''' Encapsules the cycle which contains a group of methods to run.
''' </summary>
Public Class Cycle

#Region " Declarations "

    ' The key to the cycle section in the method.
    Friend Const _CYCLE_SECTION_NAME As String = "cycle"
    ' The id of the aprog, e.g. the cycle id.
    Private Const _CYCLE_NAME_ATTRIBUTE_NAME As String = "name"
    Private Const _CYCLE_COMMENT_ATTRIBUTE_NAME As String = "comment"
    Friend Const _CYCLE_ID_ATTRIBUTE_NAME As String = "cycleid"

    ' The list containing the commands in the cycle, executed in serie
    Private Const _COMMAND_SEQUENCE_SECTION_NAME As String = "commandSequence"
    Private Const _COMMAND_ELEMENT_NAME As String = "command"
    Private Const _COMMAND_TYPE_ATTRIBUTE_NAME As String = "type"
    Private Const _COMMAND_DLL_ATTRIBUTE_NAME As String = "dll"
    Private Const _COMMAND_VERSION_ATTRIBUTE_NAME As String = "version"
    Private Const _COMMAND_ID_ATTRIBUTE_NAME As String = "id"
    Private Const _COMMAND_CLASS_ATTRIBUTE_NAME As String = "class"

    ' All variables in cycle seen from a MDL point of view are 
    ' outermost variables (called KEYWORDS) to the application file
    Private Const _MDL_PARAM_COMMAND As String = "PARAM "

    '_idGenerator give command Ids, Don't want to reload the
    'same Id if delete is made later in the program
    Private _idGenerator As IdGenerator
    Private _Id As String
    Private _name As String
    Private _comment As String


    ' The list of commands in the cycle.
    Private _commandList As Commands

    ''' List used to contain the report points defined in the cycle
    Private _reportPointList As ReportPoints

    ''' List of the delegate of the blocks connected to this cycle
    Private _blockDelegates As ArrayList

    Private Shared _log As log4net.ILog

#End Region
#Region "Enums"

    ''' <summary>
    ''' verifyAll checks the name, the commands and the report points. The other two values
    ''' check one part only.
    ''' </summary>
    Friend Enum VerificationType
        verifyAll
        verifyCommands
        verifyReportPoints
    End Enum

#End Region
#Region "Events"

    Friend Event CycleNameChanged()
    ''' <summary>
    ''' Raised through CommandUpdated with the id of the changed command.
    ''' </summary>
    Friend Event CommandChanged(ByVal commandId As String)

#End Region

#Region " Constructors "

    '	<summary>
    '		Constructor for creating a new cycle
    '	</summary>
    Friend Sub New(ByVal cycleId As String)
        ' Initiate variables
        _Id = cycleId
        _idGenerator = New IdGenerator("Command", 1)
        _commandList = New Commands
        ' MethodManager.Instance and its configuration must be available when a cycle is
        ' constructed.
        _reportPointList = New ReportPoints(Me, MethodManager.Instance.Configuration.reportPointModel)
        ' The logger is shared by all instances and is assigned again on every construction.
        _log = LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType)
    End Sub

#End Region

#Region " Properties "

    ' --------------  Properties -------------- '

    ''' <summary>
    ''' The id of the cycle.
    ''' </summary>
    Public ReadOnly Property Id() As String
        Get
            Return _Id
        End Get
    End Property

    '	<summary>
    '		The name of the cycle. The name is verified by the model
    '       before it is set and a CycleNameChanged event is raised.
    '	</summary>
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            ' The value is stored and the event raised only when the name passes the pattern
            ' check. On failure the old name is kept and ModelException is thrown.
            If VerifyCycleName(Value) Then
                _name = Value
                RaiseEvent CycleNameChanged()
            Else
                Throw New ModelException("Cycle name may not exceed 20 characters and may not contain ! or """"")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property. Comment for the cycle. Included in cycle.ame
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property comment() As String
        Get
            Return _comment
        End Get
        Set(ByVal Value As String)
            _comment = Value
        End Set
    End Property

#End Region

#Region " Public methods, called from outside Model "

    ' -------------- Public methods, called from outside Model --------------


    '************************************************************
    '*******     method Load   Method is completed
    '************************************************************
    ''' <summary>
    ''' Loads the cycle from the method.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks>
    ''' </remarks>
    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)
        ' Get cycle data from file
        _name = node.Attributes(_CYCLE_NAME_ATTRIBUTE_NAME).Value
        _comment = node.Attributes(_CYCLE_COMMENT_ATTRIBUTE_NAME).Value
        ' Get command data from file
        _idGenerator.Load(node, version)
        ' The command list is not cleared first, so a load adds to any commands already in the
        ' cycle. Only the report points are emptied.
        LoadCommands(node, version)
        ' Get report points data from file 
        _reportPointList.RemoveAllReportPoints()
        LoadReportPoints(node, version)
    End Sub


    '************************************************************
    '*******     method Save
    '************************************************************
    ''' 	<summary>
    ''' 		Save the cycle to the method.
    ''' 	</summary>
    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        ' The xml structure:
        '   cycle:              Name, id, comment
        '       commandSequence: (Inherits element)
        '           <command id="ID" type="command.dotNetType" version="1.00.00.000">
        '           <command id="ID" type="command.dotNetType" version="1.00.00.000">
        '               ....
        '       reportPoints:
        '           <reportpoint />
        '           <reportpoint />
        '   next <cycle>
        ' Initiate
        Dim cycleElement As XmlElement
        ' Create the cycle element. 
        cycleElement = method.CreateElement(_CYCLE_SECTION_NAME)
        ' Append the cycle xml element.
        AppendAttribute(method, cycleElement, _CYCLE_NAME_ATTRIBUTE_NAME, _name)
        ' The attributes are written in the order name, cycleid, comment. Load reads name and
        ' comment by name.
        AppendAttribute(method, cycleElement, _CYCLE_ID_ATTRIBUTE_NAME, _Id)
        AppendAttribute(method, cycleElement, _CYCLE_COMMENT_ATTRIBUTE_NAME, _comment)
        node.AppendChild(cycleElement)

        ' Save the commands
        Dim workNode As XmlNode = cycleElement

        ' Save the other properties which should be first
        _idGenerator.Save(method, workNode)

        'Save command sequence
        SaveCommandSequence(method, workNode)

        ' Save the report points
        SaveReportPoints(method, workNode)

    End Sub

#Region "Add commands"

    ''' <summary>
    ''' Internal method to give the command to be inserted the a valid command id. Method called in the
    ''' process of adding new commands both from menu and when loading from file. Method is only called inside
    ''' this model.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function GetNextFreeCommandId() As String
        ' Ids come only from the generator, so an id freed by a removal is not handed out
        ' again.
        Return _idGenerator.GetNextId
    End Function

    ' --------------- Insert commands

    ''' <summary>
    ''' Internal method to insert a new command in the command list. Method called from menu.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function InsertNewCommand(ByVal commandClassName As String, ByVal position As String, ByVal subSet As String) As String
        ' The id is taken from the generator before the insert, so a failed insert still uses
        ' up that id. The caller receives "" on failure.
        Dim nextId As String = GetNextFreeCommandId()
        Dim insertedCommand As BaseCommand = InsertNewCommand(commandClassName, nextId, position, subSet, False)

        If insertedCommand Is Nothing Then
            Return ""
        Else
            Return insertedCommand.Id
        End If
    End Function

    ''' <summary>
    ''' Internal method to insert a new command in the list at the tail. Method called from menu.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function InsertNewCommand(ByVal commandClassName As String) As String
        Dim nextId As String = GetNextFreeCommandId()
        Dim insertedCommand As BaseCommand = InsertNewCommand(commandClassName, nextId, "", "", False)

        If insertedCommand Is Nothing Then
            Return ""
        Else
            Return insertedCommand.Id
        End If

    End Function

    ''' <summary>
    ''' Protected method called from the methodManaager to insert a new command in the list at the tail. 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function InsertNewCommand(ByVal commandClassName As String, ByVal commandId As String) As BaseCommand
        ' LoadCommands uses this overload to insert a command under the id read from the file,
        ' appended at the tail.
        Return InsertNewCommand(commandClassName, commandId, "", "", False)
    End Function


    '************************************************************
    '*******     function RemoveCommand
    '************************************************************
    ''' 	<summary>
    ''' 		Remove a command from the list by calling the collection
    ''' 	</summary>
    '''     <remarks>If the command is referenced from a reportpoint e.g. is Refereable 
    '''     the report points which referes to the command will be removed.</remarks>
    ''' 	<param name="commandId">The id of the command to be removed.</param>
    ''' 	<returns>True if command removed</returns>
    Friend Function RemoveCommand(ByVal commandId As String) As Boolean
        Dim command As BaseCommand = _commandList.GetCommand(commandId)

        ' Verify that the command exist
        If command Is Nothing Then
            _log.Info("RemoveCommand: The command " + commandId + "did not exist in the list and could not be removed")
            Return False
        End If

        ' If the command is of type condition the commandlist needs to be removed from the condition command. because the commands itself might be refereable by a 
        'reportpoint so this has to be done before the command it self is removed from the list
        If TypeOf command Is ConditionCommand Then
            CType(command, ConditionCommand).RemoveAllCommands()
        End If

        ' Get the report points which referes to the command and remove them 
        If command.Refereable Then
            ' Only commands marked Refereable have report points removed. Each removal result
            ' is ignored.
            Dim reportPointList As ArrayList = _reportPointList.GetReportPointForCommand(command.Id)

            If reportPointList IsNot Nothing Then
                For i As Integer = 0 To reportPointList.Count - 1
                    _reportPointList.Remove(CType(reportPointList(i), ReportPoint).id)
                Next
            End If
        End If

        ' Remove the command 
        If (_commandList.Remove(commandId) = False) Then
            _log.Info("RemoveCommand: The command " + commandId + " could not be removed")
            Return False
        Else
            ' Blocks are refreshed only after the command is actually gone from the list.
            UpdateBlock()
            ' Return succes
            Return True
        End If

    End Function

#End Region


    '************************************************************
    '*******     function ShowCommand
    '************************************************************
    ''' <summary>
    ''' Displays the command in the given parent control.
    ''' </summary>
    ''' <param name="commandId">The command Id.</param>
    ''' <remarks>
    ''' Calls the ShowCommand method in the baseCommand class.
    ''' </remarks>
    Friend Sub ShowCommand(ByVal commandId As String, ByVal parentControl As Control)

        ' Call the collection to displays the commands by calling the commmand.Show

        _commandList.GetCommand(commandId).ShowCommand(parentControl)

    End Sub


    '************************************************************
    '*******     method MoveCommand
    '************************************************************
    ''' 	<summary>
    ''' 		Move the given command to after/before the reference command. Asks the commandList to reinsert it and assosiate iterators with it correctly
    ''' </summary>
    ''' <returns>Boolean True if command moved. False if command could not be moved</returns>
    Friend Function MoveCommand(ByVal commandId As String, _
    ByVal IdOfNewPosition As String, ByVal Subset As String, ByVal before As Boolean) As Boolean

        Dim commandBeforeId As String = Nothing
        Dim commandBeforeSubSet As String = Nothing
        ' Find the command to move
        Dim command As BaseCommand = _commandList.GetCommand(commandId)

        ' Verify that the command exist
        If command Is Nothing Then
            _log.Info("MoveCommand: The command " + commandId + "did not exist in the list and can not be moved")
            Return False
        End If

        ' Moving the command have to pairs of steps. First take it out of current place in collection
        ' then put it in the right place
        '
        ' The command have to be put back in the same position as it were taken from should the 
        ' move fail at any time so save that position to be able to put the command back 
        _commandList.GetBeforeCommandPosition(commandId, commandBeforeId, commandBeforeSubSet)

        ' Remove the command to move
        If (_commandList.Remove(commandId) = False) Then
            _log.Info("MoveCommand: The command " + commandId + "can not be removed")
            Return False
        Else
            ' command removed
            ' Check if the command that should be used as new reference still are in the commandlist.
            If (_commandList.GetCommand(IdOfNewPosition) Is Nothing) Then
                ' The command that should be used as reference command does no longer exist
                ' Put the command back to it original position to avoid that it is lost
                If (_commandList.Insert(command, commandBeforeId, commandBeforeSubSet, False) = False) Then
                    ' Error, The command that was moved did not get back to it original position 
                    _log.Error("MoveCommand (InsertOldPosition1): The command " + command.Id + "could not be placed in it's original position")
                    ' When the restore fails, the command has already been removed and is no
                    ' longer in the list when this exception is thrown.
                    Throw New CollectionException(CollectionExceptionType.moveFailed, "The command could not be moved.")
                End If
                _log.Info("MoveCommand: The command that should be referenced as position does not exist. ")
                Return False

            End If

            ' Insert the command in the new possition
            If (_commandList.Insert(command, IdOfNewPosition, Subset, before) = False) Then

                ' The command could not be inserted at the new position.
                ' Insert it to it's original position to avoid that the command is lost
                If (_commandList.Insert(command, commandBeforeId, commandBeforeSubSet, False) = False) Then
                    ' Error, The command that was moved did not get back to it original position 
                    _log.Error("MoveCommand (InsertOldPosition2): The command " + command.Id + "could not be placed in it's original position")
                    Throw New CollectionException(CollectionExceptionType.moveFailed, "The command could not be moved.")
                End If
                _log.Info("MoveCommand: The command could not be inserted at the new position.")
                Return False

            End If
        End If

        ' Remove all report points and add them again in the right order
        _reportPointList.SortReportPointList()

        UpdateBlock()

        ' Command succesfully moved
        Return True

    End Function

    '	<summary>
    '		Give full reference (via commandId) to a command ouside of cycle.
    '		Abuse is not allowed i.e. intented to read data only in the command but not the command itself!
    '	</summary>
    '	<param name="commandId">Id of the command to get</param>
    '	<returns>
    '		A Base class reference to the id of the command sent in
    '	</returns>
    Public Function GetCommand(ByVal commandId As String) As BaseCommand
        ' The returned command is the instance stored in the list, not a copy.
        Return _commandList.GetCommand(commandId)
    End Function

    ''' <summary>Request to add a reference to an instance of the block in this cycle. The cycle keeps this reference in a cyclic
    '''  arrayList.</summary>
    ''' <param name="blockRef">Reference to an instance of the block in method run</param>
    Friend Sub ConnectedBlock(ByVal blockRef As Block.blockDelegate)
        ' The list is created on first use. The same delegate can be added more than once, and
        ' is then called once for each time it was added.
        If _blockDelegates Is Nothing Then
            _blockDelegates = New ArrayList()
        End If
        _blockDelegates.Add(blockRef)
    End Sub

    ''' <summary>Request to remove a reference to an instance of the block in this cycle. The cycle keeps this reference in
    ''' a cyclic arrayList.</summary>
    ''' <param name="blockRef">Reference to an instance of the block in method run</param>
    Friend Sub DisconnectedBlock(ByVal blockRef As Block.blockDelegate)
        ' The list must already exist, which means ConnectedBlock must have been called at
        ' least once. ArrayList.Remove drops only the first matching entry.
        _blockDelegates.Remove(blockRef)
    End Sub

    '************************************************************
    '*******     method UpdateBlock
    '************************************************************
    '	<summary>
    '		Ask the commandList to get all ContextFree classes with data
    '       and call the connected blocks with data
    ''' </summary>
    ''' <description>This method shall be called from the model when a command has been added too a cycle</description>
    Public Sub UpdateBlock()

        ' Does nothing when no block has ever connected. All connected blocks receive the same
        ' variable container, together with this cycle's id.
        If Not (_blockDelegates Is Nothing) Then
            ' Ask the commandList to give all context free data
            Dim commandVariables As FieldDataContainer = _commandList.getVariables

            ' call all blocks connected to the cycle
            For Each blockRef As Block.blockDelegate In _blockDelegates
                blockRef(commandVariables, Me.Id)
            Next
        End If

    End Sub


    '************************************************************
    '*******     method GetCycleDataVariables
    '************************************************************
    '	<summary>
    '       Returns the variables for all commands in the cycle
    '       which can be edited from the command, either by the developer
    '       or by the user depending on how the variable is defined in the command.
    '	</summary>
    '   <returns></returns>
    '   <remarks>
    '       Sends a request to the _commandList to return the variables.
    ''' <see cref="FieldDataContainer">See fieldContainer</see>
    '   </remarks>
    Public Function GetCycleDataVariables() As FieldDataContainer

        Return _commandList.getVariables

    End Function


    ''' <summary>
    ''' 	Calls the Commandlist and returns the fields of the commands.
    ''' </summary>
    ''' <returns>
    ''' 	All data which can be edited by the user in the cycle.
    ''' </returns>
    Public Function GetFields() As FieldDataContainer
        Return _commandList.getFields()
    End Function

    ''' <summary>
    ''' 	 Calls the Commandlist and returns all data in all commands
    ''' </summary>
    ''' <returns>
    ''' 	All data which can be edited by a user or a developer.
    ''' </returns>
    Public Function GetAllFields() As FieldDataContainer
        Return _commandList.GetAllFields()
    End Function


    '************************************************************
    '*******     method IsCycleConnectedToBlock
    '************************************************************
    ''' 	<summary>
    ''' 		Return True if the cycle is connected to a block.
    ''' </summary>
    '''   <remarks>If the blockdelegate Is Nothing is the cycle not connected to a block.</remarks>
    Friend Function IsCycleConnectedToBlock() As Boolean
        If _blockDelegates Is Nothing Then
            Return False
        ElseIf _blockDelegates.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    '************************************************************
    '*******     method GetCalculatedSystemData
    '************************************************************
    ''' 	<summary>
    ''' 		Read through commands and find out all values which only can be given when the injection list is set.
    '''     </summary>
    '''     <param name="variableValues">A list with developer and user entered values.</param>
    '''     <param name="methodValues">A list with the values must change in this method call.</param>
    ''' 		<returns>KeyValueList with values which can be used to display parts of the injection list.</returns>
    Friend Function GetCalculatedSystemData(ByVal variableValues As KeyValueList, _
    ByVal methodValues As KeyValueList) As KeyValueList
        Return _commandList.GetCalculatedSystemData(variableValues, methodValues)
    End Function

    '************************************************************
    '*******     method GetCommandDataForCycle
    '************************************************************
    ''' 	<summary>
    ''' 		Return first values only from the commands. metod is used during injection listcreation
    ''' </summary>
    '''     <param name="variableValues">A list with data used to adjust the values in the commmands.</param>
    '''     <returns>KeyValueList with first values in the injections.</returns>
    Friend Function GetCommandDataForCycle(ByVal variableValues As KeyValueList) As KeyValueList
        Return _commandList.GetCommandDataForCycle(variableValues)
    End Function


    '************************************************************
    '*******     method GenerateMdlCode
    '************************************************************
    ''' <summary>
    ''' Ask the command list to generate the Code
    ''' for this MdlProgram. 
    ''' </summary>
    ''' <remarks>A CycleCode structure is returned. The structure also contains the 
    ''' variables for the APROG.
    ''' </remarks>
    Friend Function GenerateMdlCode() As CycleCode
        Dim returnStructure As CycleCode
        Dim loopCounter As Integer
        Dim commands As ArrayList
        Dim command As BaseCommand
        ' Initiate the string used to collect code (codeString), variables (Params) 
        ' and the complete aprog (ParamDefinitionCode)
        Dim ParamDefinitionCode As StringBuilder
        Dim Params As StringBuilder
        Dim paramCode As String
        Dim schedulerNumberKeyWords As String
        Dim codeString As StringBuilder
        Dim commandMdlCode As String
        Dim templateCode As StringBuilder
        Dim ParamNamesAndValues As StringBuilder
        Dim commandTemplateCode As String
        Dim conditionCommand As ConditionCommand
        Dim tempfield As New FieldDataContainer
        Dim headerString As String
        Dim includedKeywords As ArrayList
        ' The highest data collection rate required by the commands
        Dim tempDataCollectionRate As Integer = 0

        ' Create the strings
        ParamDefinitionCode = New StringBuilder
        codeString = New StringBuilder
        Params = New StringBuilder
        ParamNamesAndValues = New StringBuilder
        templateCode = New StringBuilder

        Dim baselineFlowDescriptor As DynamicDataDescriptor = New _
          DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Cycle, "_BaseLineFlow", _
                                DynamicDataVaries.MayNotVary, _
                                DynamicDataScope.internal, _
                                DynamicDataType.Generic, _
                                False, _
                                Nothing, _
                                1, _
                                "BlockBaselineFlow", True, Nothing, SolutionType.NotASolution)
        Dim baselineSpanRange As ValueBase = New IntegerRangeValue()
        Dim baselineFlowVariable As New SystemData(baselineFlowDescriptor, baselineSpanRange)
        Dim cycleVariableBaselineflow As New ArrayList
        cycleVariableBaselineflow.Add(baselineFlowVariable)

        returnStructure = New CycleCode(Id)


        'Create a header string
        headerString = "! APROG created for cycle: " & Me.name & " with cycle id: " & _
        Me.Id

        ' The displayed variables
        ParamNamesAndValues.Append("APROG " & Id & " ")

        ' Create the params
        Params.Append(_MDL_PARAM_COMMAND)

        ' Generate KEYWORDS for all objects which not is system defined variables
        ' and the numbers representing this in the MDL-code
        codeString.Append("KEYWORD CycleType """ & name & """" & Environment.NewLine)

        ' Ask the configuration for a list of variables which uniquely define all
        ' keywords (according a schedulers defintion) used in the method
        includedKeywords = MethodManager.Instance.GetKeyWords

        Dim commandExpandedThroughput As Boolean = False

        ' For each unique keywords create a new KEYWORD in the application file
        ' but remove the # char. The keywordname has the # char, to make it easier to find it.
        Dim Keyword As String
        Dim strippedKeyWord As String

        For loopCounter = 0 To includedKeywords.Count - 1
            ' For all keywords, define the keyword in the application file
            Keyword = CStr(includedKeywords(loopCounter))
            ' Remove #. Always ensure that a Keywordname
            ' has the # since this simplifies finding it later
            strippedKeyWord = Keyword.Replace("#", "")

            ' Add keyword and params to the string containing all keywords
            codeString.Append("KEYWORD " & Keyword & " %" & strippedKeyWord & Environment.NewLine)

            ' Add %KeywordName and keywordname to the strings containing params and
            ' the list of paramnames and values(paramNamesAndValues)
            Params.Append(" %" & strippedKeyWord & " ")
            ParamNamesAndValues.Append("$(" & Keyword & ") ")
        Next

        ' The baseline flow system variable always comes after the keywords and before any
        ' command parameters, in both the parameter line and the calling template.
        Params.Append(baselineFlowVariable.ParameterIdentifier & " ")
        ParamNamesAndValues.Append(baselineFlowVariable.VariableIdentifier & " ")

        ' Create the code call with the detaileded properties
        commands = _commandList.GetCommands()
        For loopCounter = 0 To commands.Count - 1
            ' Condition commands add only their MDL code and data collection rate. Keywords,
            ' parameter code, calling template and the throughput flag come only from other
            ' commands.
            If (TypeOf commands(loopCounter) Is ConditionCommand) Then
                ' create MdlCode for this conditionCommand type
                ' Note that the commandList for the condition child commands can control
                ' the code for the reportPoint. That is why an reference to the _reportPointList
                ' is sent in
                conditionCommand = CType(commands(loopCounter), ConditionCommand)
                ' The rate starts at 0 and keeps the highest rate any top-level command
                ' requires. It follows the same rule as GetHighestDataCollectionRate.
                If conditionCommand.RequiredDataCollectionRate > tempDataCollectionRate Then
                    tempDataCollectionRate = conditionCommand.RequiredDataCollectionRate
                End If

                ' The report point list is passed in because report point code for child
                ' commands is produced inside the condition command.
                commandMdlCode = conditionCommand.GenerateMDLCode(_reportPointList, returnStructure)
                ' Add the new code to the stringbuilder which collect the complete code
                ' for the application file
                templateCode.Append(commandMdlCode & Environment.NewLine)
            Else
                ' Read the data from all other types of commands
                command = CType(commands(loopCounter), BaseCommand)

                If command.RequiredDataCollectionRate > tempDataCollectionRate Then
                    tempDataCollectionRate = command.RequiredDataCollectionRate
                End If

                ' Get the apost code
                commandMdlCode = command.GenerateMDLCode()

                ' Add the new code to the stringbuilder which collect the complete code
                ' for the application file
                templateCode.Append(commandMdlCode & Environment.NewLine)

                ' Get the keywords
                schedulerNumberKeyWords = command.GetKeyWords()

                ' Add the keywordString returned to stringbuilder which collect all keywords
                ' and the numbers they represents.
                codeString.Append(schedulerNumberKeyWords & Environment.NewLine)

                ' Add to stringbuilder wich collect param string
                paramCode = command.GetParamCode()
                Params.Append(paramCode)

                ' add to stringbuilder which collect template string
                commandTemplateCode = command.GetTemplateCode()
                ParamNamesAndValues.Append(commandTemplateCode)

                If command.IncreasedSampleThorughput Then
                    commandExpandedThroughput = True
                End If
            End If
        Next

        ' Get the fields used by the commands, they are the same as used in the addCommand form
        tempfield = Me.GetAllFields()

        ' Long parameter lines must be split before the APROG text is assembled, because PARAM
        ' calls are limited to 127 characters.
        Params = SplitParams(Params)

        ' Create the aprog
        ' Add the header to the app
        ParamDefinitionCode.Append(headerString & Environment.NewLine)

        ParamDefinitionCode.Append("DEFINE APROG " & Id & Environment.NewLine)

        ' Params definitions in the appfile
        ParamDefinitionCode.Append(Params.ToString & Environment.NewLine)

        ' Caption definitions in the appfile
        ParamDefinitionCode.Append("CAPTION %AssayStep" & Environment.NewLine)

        ' Keyword definitions in the appfile
        ParamDefinitionCode.Append(codeString.ToString())

        ' Add the headers and data collect definitions into the input part of the file
        ParamDefinitionCode.Append(MethodManager.Instance.InstrumentSpecificMdlDll.GenerateAprogModeCode(tempDataCollectionRate, commandExpandedThroughput))

        ' Add all Commands into the file
        ParamDefinitionCode.Append(templateCode.ToString())

        ' End the aprog-file
        ParamDefinitionCode.Append(MethodManager.Instance.InstrumentSpecificMdlDll.GenerateAPROGEndCode())

        ' add end to the file
        ParamDefinitionCode.Append("END" & Environment.NewLine & Environment.NewLine)

        ' Adding all code to the return structure
        returnStructure.APROGCode = ParamDefinitionCode.ToString
        returnStructure.callingCodeTemplate = ParamNamesAndValues.ToString


        ' tempfield holds the same fields as GetAllFields returns. The empty container created
        ' with the declaration is replaced before use.
        returnStructure.variableFields = tempfield

        ' The only cycle-level variable returned is the baseline flow system variable built
        ' above.
        returnStructure.cycleVariableFields = cycleVariableBaselineflow
        Return returnStructure
    End Function


#Region "ReportPoint"
    ' -------------- Query and update the report point list using the property reportPointsList --------------
    '************************************************************
    '*******     method ReportPointNameExist
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points if the provided name collide with other names. 
    ''' 		Name collision is not allowed.
    '''     </summary>
    '''     <param name="reportPointName">The name of the reportPoint</param>
    ''' 	<param name="reportPointId">The Id of the reportPoint</param>
    ''' 	<return>True if a commandName collide with other names, otherwise False</return>
    Friend Function ReportPointNameExist(ByVal reportPointName As String, ByVal reportPointId As String) As Boolean
        Return _reportPointList.NameExists(reportPointName, reportPointId)
    End Function

    '************************************************************
    '*******     method ReportPointNameExist
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points if the provided name collide with other names. 
    ''' 		Name collision is not allowed. Only used for tests
    '''     </summary>
    '''     <param name="reportPointName">The name of the reportPoint</param>
    ''' 	<return>True if a commandName collide with other names, otherwise False</return>
    Friend Function ReportPointNameExist(ByVal reportPointName As String) As Boolean
        Return _reportPointList.NameExists(reportPointName)
    End Function


    Public Function GetInjectionOrderNumber(ByVal commandId As String, _
    ByVal commandSubSet As String) As Integer
        Dim injectionOrderNumber As New KeyValueList
        Dim subSetIds As ArrayList
        Dim i, j As Integer
        Dim count As Integer = 0

        injectionOrderNumber = _commandList.GetInjectionOrderNumber(injectionOrderNumber)

        ' Counts positions from 1. A command without subsets takes one position, and each
        ' subset entry takes one. For A (no subsets), B (subsets "B:1" and "B:2") and C, the
        ' position of B with subset 2 is 3, and C is 4.
        For i = 0 To injectionOrderNumber.Count - 1
            subSetIds = CType(injectionOrderNumber.Item(i).Value, ArrayList)

            If subSetIds Is Nothing Then
                count = count + 1
                If String.Compare(commandId, CStr(injectionOrderNumber.Item(i).Key)) = 0 Then
                    Return count
                End If
            Else
                ' Loop the subsets
                For j = 0 To subSetIds.Count - 1
                    count = count + 1
                    ' A command with subsets is found only through its "commandId:subSet" key,
                    ' never by its id alone. Both comparisons are case-sensitive.
                    If String.Compare(commandId & ":" & commandSubSet, CStr(subSetIds(j))) = 0 Then
                        Return count
                    End If
                Next
            End If

        Next

        ' -1 means the command, or that subset of it, is not in the injection order.
        count = -1

        Return count
    End Function
#End Region


    '************************************************************
    '*******     method getListOfCommandInformation
    '************************************************************
    ''' 	<summary>
    ''' 		Get information about all commands
    '''     </summary>
    '''		<return>Reference to a ArrayList containing the command information</return>
    Friend Function GetListOfCommandInformation() As Arraylist


        Dim listOfCommandInformation As New Arraylist
        _commandList.GetListOfCommands(listOfCommandInformation, 0, Nothing)

        Return listOfCommandInformation

    End Function

    '************************************************************
    '*******     method GetCommandOrder
    '************************************************************
    ''' 	<summary>
    ''' 		Get the commands in the cycle
    '''     </summary>
    '''		<return>Reference to a ArrayList containing command references</return>
    Friend Function GetCommandOrder() As ArrayList
        Return _commandList.GetCommands
    End Function

#Region "Insert, remove and update reportPoints"

    '************************************************************
    '*******     function AddReportPoint
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points to add a report point.
    '''     </summary>
    ''' 	<param name="reportPointItem">Reference to a the reportListItem to be added to the list</param>
    ''' 	<returns>ReportPointId or empty string if a command can not be added with provided name</returns>
    Friend Function AddReportPoint(ByVal reportPointItem As ReportPoint) As String

        ' An add call to the ReportPointlist!
        Return _reportPointList.Add(reportPointItem)

    End Function

    '	<summary>
    '       Gets the report point with the given id
    '	</summary>
    Friend Function GetReportPoint(ByVal reportPointId As String) As ReportPoint
        Return _reportPointList.GetReportPoint(reportPointId)
    End Function

    '************************************************************
    '*******     method GetReportPoints
    '************************************************************
    ''' <summary>
    ''' Gets the reportpoints list.
    ''' Must be public since it is used in the blockAccessInterface and used by the BindingHandler
    ''' </summary>
    ''' <remarks></remarks>
    ''' <returns></returns>
    Public Function GetReportPoints() As Arraylist
        Return _reportPointList.GetReportPoints
    End Function

    '************************************************************
    '*******     method IsReportPointBaseLine
    '************************************************************
    ''' <summary>
    ''' Returns true if the reportPoint is BaseLine
    ''' </summary>
    ''' <remarks></remarks>
    ''' <returns></returns>
    Public Function IsReportPointBaseLine(ByVal reportPointId As String) As Boolean
        Return _reportPointList.IsReportPointBaseline(reportPointId)
    End Function

    '************************************************************
    '*******     method GetReportPointsNames
    '************************************************************
    ''' <summary>
    ''' Gets the reportpoints list.
    ''' Must be public since it is used in the blockAccessInterface and used by the BindingHandler
    ''' </summary>
    ''' <param name="commandId">Id of the command for with the reportPoint names shall be fetched</param>
    ''' <remarks></remarks>
    ''' <returns>KeyValueList containing id and name of the reportPoints. The list can be empty</returns>
    Public Function GetReportPointsNames(ByVal commandId As String) As KeyValueList
        Return _reportPointList.GetReportPointsName(commandId)
    End Function



    '************************************************************
    '*******     method RemoveReportPoint
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points to remove the given report point
    '''     </summary>
    ''' 	<param name="reportPointId">Id of the reportPoint to remove from list</param>
    ''' 	<returns>True if the reportPoint is removed</returns>
    Friend Function RemoveReportPoint(ByVal reportPointId As String) As Boolean
        Dim reportPointToRemove As ReportPoint = _reportPointList.GetReportPoint(reportPointId)
        Dim reportPointItem As ReportPoint

        ' Check if the reportPoint to remove is related to a reportPoint
        ' in other commands, If so, then return false and not remove the reportPoint
        For Each reportPointItem In _reportPointList.GetReportPoints()
            ' The report point being removed is skipped here, so it is not compared with
            ' itself.
            If (String.Compare(reportPointId, reportPointItem.id) <> 0) Then
                ' A check of other reportpoints is necessary
                If ReportPoints.RelatesToGivenReportPoint(reportPointItem, reportPointToRemove) Then
                    _log.Info("RemoveReportPoint: The report point can't be removed because another reportPoint relates to this report point")
                    Return False
                End If
            End If
        Next

        ' When a reportPoint is removed the condition command - end command logic is changed
        ' which might cause the end command to be removed. This is not allowed
        Dim listOfReportPoints As ArrayList = _commandList.GetReportPointsInConditionCommand
        ' A report point used by a condition command is never removed. This returns False
        ' without logging.
        If Not (listOfReportPoints Is Nothing) Then
            If listOfReportPoints.Contains(reportPointId) Then
                Return False
            End If
        End If

        ' Remove the report point
        If (_reportPointList.Remove(reportPointId) = False) Then
            _log.Info("RemoveReportPoint: It was not possible to remove report point")
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Remove report points for given command
    ''' Should only be called when a command is going to be removed from cycle,
    ''' Since there is a restricted range for reportpoints all reportpoints must
    ''' be removed for a command.
    ''' </summary>
    ''' <param name="commandId">The command for which report points shall be removed</param>
    ''' <returns>True if ok</returns>
    Friend Function RemoveAllReportPointsForCommand(ByVal commandId As String) As Boolean
        Return _reportPointList.RemoveAllReportPointsForCommand(commandId)
    End Function

    '************************************************************
    '*******     method UpdateReportPoint
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points to update the given reportPoint.
    '''     </summary>
    ''' 	<param name="reportPointItem">A reportPoint item to be updated in the list</param>
    ''' 	<returns>True if the report point is updated</returns>
    Friend Function UpdateReportPoint(ByVal reportPointItem As ReportPoint) As Boolean
        ' Return True if the update succeded, false if not
        Return _reportPointList.Update(reportPointItem)
    End Function

    '************************************************************
    '*******     method VerifyReportPoint
    '************************************************************
    ''' 	<summary>
    ''' 		Ask the Report points to verify the report point
    '''     </summary>
    ''' 	<param name="reportPointId">Id of the reportPoint to verify</param>
    ''' 	<returns>True if the reportPoint is ok</returns>
    Friend Function VerifyReportPoint(ByVal reportPointId As String) As Boolean
        ' Calls _reportPointList.VerifyReportPoint(ReportpointId) which calls the reportPoint Verify
        Return _reportPointList.VerifyReportPoint(reportPointId)
    End Function

    '	<summary>
    '       Verifies the name of a report point
    '	</summary>
    Friend Shared Function VerifyReportPointName(ByVal reportPointName As String) As Boolean
        Return ReportPoints.VerifyReportPointName(reportPointName)
    End Function

    Public Function GenerateReportPointMDLCode(ByVal commandId As String,
    ByVal commandSubSet As String, ByVal StartTime As String, ByVal EndTime As String) As String
        Dim StringBuilder As New Text.StringBuilder
        Dim strReportPointCode As String
        Dim listofReportPoints As ArrayList
        Dim i As Integer

        'asking reportpointlist for the reportpoints related to a given command
        'cannot be used for reportpoints generated by condition command as the code is diferent.

        listofReportPoints = _reportPointList.GetReportPointForCommandAndGivenSubSet(commandId, _
                                                                                    commandSubSet)


        ' Each report point's code is preceded by a line break, so a non-empty result starts
        ' with a new line. With no matching report points the result is an empty string.
        If Not (listofReportPoints Is Nothing) Then
            For i = 0 To listofReportPoints.Count - 1
                ' The report point is looked up again by id so the code is generated from the
                ' entry stored in _reportPointList.
                strReportPointCode = ReportPoints.GetReportPointMDLCode(_reportPointList.GetReportPoint _
                (CType(listofReportPoints(i), ReportPoint).id), StartTime, EndTime)

                StringBuilder.Append(Environment.NewLine)
                StringBuilder.Append(strReportPointCode)
            Next i
        End If
        Return StringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns all command parts used by model only to verify the report points and if 
    ''' they are removed from the box and still relates to a report point.
    ''' </summary>
    ''' <returns>A KeyValueList containing key=commandId:subsetId, value=fieldDescriptor</returns>
    Friend Function GetRefereableCommandParts() As KeyValueList
        Dim _returnList As New KeyValueList
        Dim i As Integer
        Dim command As BaseCommand
        Dim j As Integer
        Dim refereableCommandParts As KeyValueList
        Dim conditionCommand As ConditionCommand
        ' Loop thorugh all commands in the list
        For i = 0 To _commandList.GetCommands.Count - 1
            ' Check if it is of a type which is refereable
            If TypeOf _commandList.GetCommands()(i) Is BaseCommand Then

                ' If so create a reference to the command
                command = CType(_commandList.GetCommands()(i), BaseCommand)

                ' If the command is of type condition assign the command 
                ' to a ConditionCommand type and call the condition GetRefereableParts 
                ' method and add all items to the list.
                If TypeOf command Is ConditionCommand Then
                    conditionCommand = CType(command, ConditionCommand)

                    ' A condition command adds its parts whatever its own Refereable flag is.
                    ' Other commands add theirs only when Refereable is True.
                    refereableCommandParts = conditionCommand.GetRefereableParts

                    ' If not nothing 
                    If Not (refereableCommandParts Is Nothing) Then
                        ' Add all commands from the ConditionCommand.GetRefereableParts to the
                        ' list which returned commands from _commandList

                        For j = 0 To refereableCommandParts.Count - 1
                            ' The key is a combination of commandId and subset id
                            If _returnList.Add(CType(refereableCommandParts.Item(j).Key, String), refereableCommandParts.Item(j).Value) = -1 Then
                                _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                            End If
                        Next
                    End If
                ElseIf command.Refereable Then
                    ' If not a condition and refereable add the command to the list
                    refereableCommandParts = command.GetRefereableParts

                    ' If not nothing 
                    If Not (refereableCommandParts Is Nothing) Then
                        ' Add all commands to the list which returned commands from _commandList
                        For j = 0 To refereableCommandParts.Count - 1
                            ' The key is a combination of commandId and subset id
                            If _returnList.Add(CType(refereableCommandParts.Item(j).Key, String), refereableCommandParts.Item(j).Value) = -1 Then
                                _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                            End If
                        Next
                    End If

                End If
            End If
        Next
        ' Return the list with commands
        Return _returnList
    End Function
#End Region ' Insert, remove and update reportPoints

    '************************************************************
    '*******     method verify
    '************************************************************
    ''' <summary>
    ''' Verify the whole cycle.
    ''' Checks if the commands in the cycle contains all
    ''' mandatory fileds and if the reportpoints are ok.
    ''' </summary>
    ''' <param name="userDefinedVariables">The cycle variables as entered from user, for run time validation only</param>
    ''' <param name="developerDefinedVariables">The cycle variables which are defined by the developer. will be used in ModelRunMode as done-flag</param>
    ''' <returns>True if all mandatory fields have values, and if report points is ok</returns>
    Friend Function Verify(ByVal fieldsList As ArrayList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.specialized.StringCollection, _
    ByVal developerDefinedVariables As Collections.Specialized.StringCollection, ByRef message As StringBuilder, ByVal verifyPart As VerificationType, ByVal verifyMode As VerificationMode, ByVal requiresDeveloperDefinedData As Boolean) As Boolean
        Dim returnValue As Boolean = True
        Dim reportPointMessage As StringBuilder
        ' Every check in the chosen part runs even after an earlier one fails, so message
        ' collects all problems in one pass.
        Select Case verifyPart

            Case VerificationType.verifyAll

                ' Verify the name
                If Not Me.VerifyCycleName(message) Then
                    returnValue = False
                End If

                ' Verify the commands and the code entered
                If Not VerifyCommandsInCycle(fieldsList, methodValues,
                userDefinedVariables, developerDefinedVariables, message, verifyMode, requiresDeveloperDefinedData) Then
                    returnValue = False
                End If

                ' verify the reportPoints
                reportPointMessage = New StringBuilder
                ' Report point problems are gathered separately, then written after the cycle
                ' name so the message shows which cycle they belong to.
                If Not _reportPointList.Verify(reportPointMessage) Then
                    message.Append(name & " " & Environment.NewLine _
                    & reportPointMessage.ToString & Environment.NewLine)
                    returnValue = False
                End If

            Case VerificationType.verifyCommands
                ' Verify the commands and the code entered
                If Not VerifyCommandsInCycle(fieldsList, methodValues,
            userDefinedVariables, developerDefinedVariables, message, verifyMode, requiresDeveloperDefinedData) Then
                    returnValue = False
                End If

            Case VerificationType.verifyReportPoints
                ' verify the reportPoints
                reportPointMessage = New StringBuilder
                If Not _reportPointList.Verify(reportPointMessage) Then
                    message.Append(name & " " & reportPointMessage.ToString & Environment.NewLine)
                    returnValue = False
                End If

        End Select
        Return returnValue

    End Function
    '************************************************************
    '*******     method verify
    '************************************************************
    '	<summary>
    '		Verify the command with the given id
    '	</summary>
    Friend Function Verify(ByRef message As StringBuilder, ByVal commandId As String) As Boolean
        ' The id must exist in the list, because the command is used without a Nothing check.
        Return _commandList.GetCommand(commandId).Verify(message)
    End Function


    '************************************************************
    '*******     method SetReportPointList
    '************************************************************
    ''' 	<summary>
    ''' 		Only used for testing
    '''     </summary>
    Friend Sub SetReportPointList(ByVal reportPointList As ReportPoints)
        _reportPointList = reportPointList
    End Sub

    '************************************************************
    '*******     method SetCommandsList
    '************************************************************
    ''' 	<summary>
    ''' 		Used for testing only and When the cycle should be reset
    '''     </summary>
    Friend Sub SetCommandsList(ByVal commandList As Commands)
        ' The list is replaced without updating blocks or raising any event.
        _commandList = commandList
    End Sub

    Public Function GetReportPointName(ByVal reportPointId As String) As String
        Return _reportPointList.GetReportPointName(reportPointId)
    End Function

    '************************************************************
    '*******     method CommandUpdated
    '************************************************************
    ''' 	<summary>
    ''' 		Raises the CommandChanged event for the given command.
    '''     </summary>
    Public Sub CommandUpdated(ByVal commandId As String)
        RaiseEvent CommandChanged(commandId)
    End Sub


    '************************************************************
    '*******     method GetCommandSpecificValues
    '************************************************************
    ''' 	<summary>
    ''' 		Get the spesific information from a command. Loop through commandList from a starting point and search backwards.
    '''     </summary>
    ''' <param name="searchOption">Enum. Define how to move.</param>
    ''' <param name="className">Name of class to find information in.</param>
    ''' <param name="questionCommandId">Command Id of command to start the searching from.</param>
    ''' <param name="commandValues">Keyvaluelist with given data. Can contain some data.</param>
    ''' <returns>The command specific information if a matching command was found.</returns>
    Public Function GetCommandSpecificValues(ByVal searchOption As searchOrder, ByVal className As String, ByVal questionCommandId As String, ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
        Dim tempCommand As BaseCommand
        Dim candidateCommandsList As ArrayList = Nothing  ' Build a list with the commands before the given command
        Dim i As Integer


        ' searchNearestBefore is the only search order handled. Any other value returns
        ' Nothing.
        If searchOption = searchOrder.searchNearestBefore Then
            ' create list with command before the one
            For i = 0 To GetCommandOrder.Count - 1
                tempCommand = CType(GetCommandOrder()(i), BaseCommand)
                If String.Compare(tempCommand.Id, questionCommandId, False) = 0 Then
                    Exit For
                Else
                    If candidateCommandsList Is Nothing Then
                        candidateCommandsList = New ArrayList()
                    End If
                    candidateCommandsList.Add(tempCommand)
                End If
            Next

            ' Do the search
            If Not (candidateCommandsList Is Nothing) Then
                ' Backwards loop the search commands
                For i = candidateCommandsList.Count - 1 To 0 Step -1
                    ' The candidates are a prefix of the command order, so index i points to
                    ' the same command in both lists.
                    tempCommand = CType(GetCommandOrder()(i), BaseCommand)
                    ' Get the name
                    If String.Compare(tempCommand.GetType.Name, className, True) = 0 Then
                        Return tempCommand.GetCommandSpecificInformation(commandValues, methodValues)
                    End If
                Next
            End If

        End If

        Return Nothing
    End Function


    '************************************************************
    '*******     method GetHighestDataCollectionRate
    '************************************************************
    ''' <summary>
    ''' Find the highest datacollectionrate
    ''' </summary>
    ''' <returns>
    ''' 	Integer with higest number of data collects sec
    ''' </returns>
    Friend Function GetHighestDataCollectionRate() As Integer
        Dim commands As ArrayList = _commandList.GetCommands
        Dim tempDataCollectionRate As Integer = 0
        Dim conditionCommand As ConditionCommand
        Dim command As BaseCommand
        Dim loopcounter As Integer

        ' Find the highest datacollectionrate
        For loopcounter = 0 To commands.Count - 1

            ' Condition commands are tested before the base command cast. The result is 0 when
            ' the cycle has no commands.
            If TypeOf commands(loopcounter) Is ConditionCommand Then
                conditionCommand = CType(commands(loopcounter), ConditionCommand)

                If conditionCommand.RequiredDataCollectionRate > tempDataCollectionRate Then
                    tempDataCollectionRate = conditionCommand.RequiredDataCollectionRate
                End If
            Else
                command = CType(commands(loopcounter), BaseCommand)

                If command.RequiredDataCollectionRate > tempDataCollectionRate Then
                    tempDataCollectionRate = command.RequiredDataCollectionRate
                End If
            End If

        Next   ' loopcounter

        Return tempDataCollectionRate

    End Function

    '************************************************************
    '*******     method Reset
    '************************************************************
    ''' 	<summary>
    ''' 		Set all variables to nothing. Is called when a new mehod is created.
    ''' </summary>
    Friend Sub Reset()
        ' After Reset both lists and the id generator are Nothing. Most other members
        ' dereference them and fail on this instance.
        _Id = ""
        _name = ""
        _comment = ""
        _idGenerator = Nothing
        ' The lists are reset before they are dropped, so anything still holding them sees
        ' them empty.
        _commandList.Reset()
        _commandList = Nothing
        _reportPointList.Reset()
        _reportPointList = Nothing
        _blockDelegates = Nothing
    End Sub 'Reset

#End Region

#Region " Private methods, normally called from outside "

    ' ------------ Private methods, normally called from outside -------------

    '************************************************************
    '*******     function LoadCommands
    '************************************************************
    '	<summary>
    '		Open the commandSequence node in the provided xml node.
    '       Iterate through the command elements, insert a command for the
    '       class attribute and load it
    '	</summary>
    Private Sub LoadCommands(ByVal node As XmlNode, ByVal version As String)
        ' Create a temporary node
        Dim commandListNode As XmlNode
        Dim tempNode As XmlNode
        Dim tempId As String
        Dim tempClass As String
        Dim tempCommand As BaseCommand
        ' Get the commands sequence
        commandListNode = node.SelectSingleNode(_COMMAND_SEQUENCE_SECTION_NAME)

        ' Check that the command node exist
        If commandListNode Is Nothing Then
            ' Command sequence section does not exist causing application exception
            Throw New ModelException("Command sequence section does not exist.")
        End If

        For Each tempNode In commandListNode
            ' The element name test is case-sensitive. Other child elements and non-element
            ' nodes in the command sequence are ignored.
            If tempNode.Name.Equals(_COMMAND_ELEMENT_NAME) Then
                ' Read values from node
                tempId = tempNode.Attributes(_COMMAND_ID_ATTRIBUTE_NAME).Value
                tempClass = tempNode.Attributes(_COMMAND_CLASS_ATTRIBUTE_NAME).Value

                ' Commands keep the id stored in the file instead of taking one from the id
                ' generator. They are appended in file order, because the position and subset
                ' are empty.
                tempCommand = InsertNewCommand(tempClass, tempId)
                ' If the command list refuses a command, InsertNewCommand returns Nothing and
                ' this call throws, which ends the whole Load.
                tempCommand.Load(tempNode, version)
            End If

        Next

    End Sub


    '************************************************************
    '*******     function LoadReportPoints
    '************************************************************
    '	<summary>
    '		Get the report point elements and call the ReportPoint to load the data
    '	</summary>
    Private Sub LoadReportPoints(ByVal node As XmlNode, ByVal version As String)
        _reportPointList.Load(node, version)
    End Sub

    '************************************************************
    '*******     function SaveCommandSequence
    '************************************************************
    '	<summary>
    '		Create the commandSequence element, append to the provided XmlNode
    '       iterate through the commands and call their save methods
    '	</summary>
    Private Sub SaveCommandSequence(ByVal method As XmlDocument, ByVal node As XmlNode)

        ' Create the command sequence element, must keep the order in the file, created in sequence
        Dim commandSequenceElement As XmlElement = method.CreateElement(_COMMAND_SEQUENCE_SECTION_NAME)
        ' The element is appended before the commands are saved into it, so the commands are
        ' written in list order inside it.
        node.AppendChild(commandSequenceElement)

        ' Iterate through the commands and add them 
        Dim workNode As XmlNode = commandSequenceElement
        Dim tempListOfCommands As ArrayList = _commandList.GetCommands()

        ' Every entry in the list must be a BaseCommand, or this loop throws
        ' InvalidCastException.
        For Each command As BaseCommand In tempListOfCommands
            command.Save(method, workNode)
        Next
        ' all commands saved

    End Sub

    Private Sub SaveReportPoints(ByVal method As XmlDocument, ByVal node As XmlNode)
        '	<summary>
        '		Save the reportPoints as xml elements
        '	</summary>
        '   <remarks>
        '       The method calls the report point collection
        '   </remarks>

        ' Save the report points by calling the reportPointCollection
        _reportPointList.Save(method, node)

    End Sub

    '************************************************************
    '*******     function AppendAttribute
    '************************************************************
    '	<summary>
    '		make the creation of xmlattributes with values easier and
    '       avoid making code look bad this function is used to create attributes for all elements
    '		The workElement parameter represents the element to add an attribute to
    '		attributeName parameter is the name of arguments
    '		value parameter specifies the value of the attribute
    '	</summary>
    '   <param name = "document">(XmlDocument) Specifies the owenr document</param>
    '   <param name = "workElement">(XmlElement) Specifies the owenr xmlElement</param>
    '   <param name = "attributeName">(String) Specifies the attributeName</param>
    '   <param name = "value">(String) Specifies the value</param>
    '   <returns>(None)</returns>
    Private Shared Sub AppendAttribute(ByVal document As XmlDocument, ByVal workElement As XmlElement, _
    ByVal attributeName As String, ByVal value As String)
        Dim tempAttribute As XmlAttribute

        ' Create the attribute
        tempAttribute = document.CreateAttribute(attributeName)

        ' Assign the value
        tempAttribute.Value = value

        ' Add the attribute to the element
        workElement.Attributes.Append(tempAttribute)
    End Sub

    '************************************************************
    '*******     function SplitParams
    '************************************************************
    '	<summary>
    '		Split the part of the code for the params into several PARAM
    '	</summary>
    '   <remarks>
    '		PARAM calls are limited to 127 chars in length. The length
    '		is determined by mdl and this function splits the string into
    '		more PARAM calls if needed by adding extra PARAM at the end
    '		of the complete PARAM string
    '   </remarks>
    Public Function SplitParams(ByVal paramsCode As Stringbuilder) As StringBuilder

        ' split the code into substrings of less then 128 chars
        Dim paramsRegEx As New Regex("PARAM.*")
        Dim tempString As String

        Dim matchList As MatchCollection

        Dim lastParamString As String
        Dim returnParams As New StringBuilder
        Dim workPosition As Integer
        tempString = paramsCode.ToString.Trim
        matchList = paramsRegEx.Matches(tempString)

        If matchList.Count > 1 Then
            Dim matchIndex As Integer

            For matchIndex = 0 To matchList.Count - 2
                returnParams.Append(matchList(matchIndex).ToString.Trim & Environment.NewLine)
            Next
        End If

        ' There must be at least one PARAM match, or this index is -1 and throws.
        ' GenerateMdlCode always starts the builder with "PARAM ", so its input has one.
        lastParamString = matchList(matchList.Count - 1).ToString

        ' Only the last PARAM line is measured; lines before it were already split and pass
        ' through trimmed. A last line of up to 127 characters is kept whole, so 127 is the
        ' longest line this produces.
        If lastParamString.Length > 127 Then
            Dim tempSubString As String = lastParamString.Substring(0, 127)
            Dim tempVariableString As String = lastParamString.Substring(127)
            Dim charIndex As Integer

            ' Loop through the substring and detect the first word that can be removed
            ' and moved to next substringg
            For charIndex = 0 To (127 - 1)
                ' If we got a white char set the new endOfString (workposition)
                If Char.IsWhiteSpace(tempSubString(charIndex)) Then
                    ' Store the last find
                    workPosition = charIndex
                End If
            Next

            If workPosition < 254 Then
                ' There is a point in the string where we can remove
                ' something and move it to the next substring
                Dim tempMoveString As String = tempSubString.Substring(workPosition + 1)
                tempSubString = tempSubString.Substring(0, workPosition + 1)
                tempVariableString = tempMoveString + tempVariableString
            End If

            ' Add the current substring to the return stringBuilder
            returnParams.Append(tempSubString & Environment.NewLine)

            ' Add a new PARAM to the final substring and load the substring from the last param
            returnParams.Append(_MDL_PARAM_COMMAND & tempVariableString)

            ' Add the changed part to the existingstring
            returnParams = SplitParams(returnParams)

        Else
            ' Variable length is less than 127 chars and does not get a new PARAM line
            returnParams.Append(lastParamString)
        End If

        Return returnParams

    End Function
    Private Function GetNameIdentifier(ByVal commandItem As BaseCommand) As Integer
        ' Get all commands of the provided type

        Dim candidateIdList As New ArrayList
        Dim listofCommandInformation As ArrayList = GetListOfCommandInformation()
        Dim i As Integer
        Dim workingCommand As BaseCommand
        ' Filter the commands so only those with the same type as the provided BaseCommand
        ' are added
        For i = 0 To listofCommandInformation.Count - 1
            workingCommand = GetCommand(CType(listofCommandInformation.Item(i), CommandInformation).CommandId)
            If Not (workingCommand Is Nothing) Then
                ' Only the exact runtime type counts, so a derived command class has its own
                ' numbering. Entries whose id GetCommand does not return are skipped.
                If workingCommand.GetType Is commandItem.GetType Then
                    ' Same type add
                    candidateIdList.Add(workingCommand.NameIdentifier)
                End If
            End If
        Next

        ' The command list is filtered on command type
        ' Sort the nameIdentifiers
        candidateIdList.Sort()

        ' Loop through the IDs
        Dim CurrentId As Integer = 0
        For i = 0 To candidateIdList.Count - 1

            ' Returns the smallest positive number not used by a command of the same type,
            ' filling gaps. For used identifiers 1, 2, 4 it returns 3; for 2, 3 it returns 1;
            ' with no such commands it returns 1.
            If CInt(candidateIdList(i)) <> (CurrentId + 1) Then
                Exit For
            End If
            CurrentId = CInt(candidateIdList(i))

        Next
        ' Return the first free number in the sequence starting with 1
        Return CurrentId + 1

    End Function

    '************************************************************
    '*******     function InsertNewCommand
    '************************************************************
    '	<summary>
    '		Creates a new command of the given class and inserts it in the command list
    '	</summary>
    '	<returns>The inserted command, Nothing if no command added</returns>
    Private Function InsertNewCommand(ByVal commandClassName As String, ByVal commandId As String, _
    ByVal position As String, ByVal subSet As String, ByVal before As Boolean) As BaseCommand
        Dim insertedCommand As BaseCommand

        ' Create a new command with a new commandId
        insertedCommand = CommandFactory.Instance.CreateCmdInstance(commandClassName, commandId)

        ' Find the next unique nameIdentifier in the Cycle
        insertedCommand.NameIdentifier = GetNameIdentifier(insertedCommand)

        insertedCommand.CycleReference = Me

        ' Insert the commandId in the comandList
        If (_commandList.Insert(insertedCommand, position, subSet, before) = False) Then
            _log.Error("InsertNewCommand: It was not possible to insert the command in the commands list. Command = " & insertedCommand.Name)
            Return Nothing ' The command id could not be inserted into the commandsList

        Else
            UpdateBlock()
            ' if a command is inserted automatically a block will update the variable list
            Return insertedCommand
        End If

    End Function

#End Region

    Private Function VerifyCycleName(ByVal message As StringBuilder) As Boolean
        Dim returnValue As Boolean = True

        ' The name must be 1 to 20 characters, all from the listed set. An empty name fails,
        ' and Regex.IsMatch throws ArgumentNullException for Nothing.
        If Not Regex.IsMatch(name, "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
            returnValue = False
            message.Append("Cycle name " & name & " is not valid. Cycle name may not exceed " _
    & "20 characters and may not contain the characters " & GetInvalidChars(name) & Environment.NewLine)
        Else
            returnValue = True
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Uses the same pattern as the instance check but writes no message, so a name can be
    ''' tested before it is assigned.
    ''' </summary>
    Friend Shared Function VerifyCycleName(ByVal name As String) As Boolean
        Dim returnValue As Boolean = True

        If Not Regex.IsMatch(name, "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
            returnValue = False
        End If

        Return returnValue
    End Function

    Private Shared Function GetInvalidChars(ByVal value As String) As String
        Dim invalidChars As StringBuilder = New StringBuilder
        Dim loopCounter As Integer

        For loopCounter = 0 To value.Length - 1
            ' Each character is tested on its own against the full name pattern. A single
            ' allowed character always matches {1,20}, so only disallowed characters are
            ' collected, each once, in order of first appearance. For "A!b!" the result is
            ' "!".
            If Not Regex.IsMatch(value(loopCounter), "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
                If invalidChars.ToString.IndexOf((value(loopCounter))) = -1 Then
                    invalidChars.Append((value(loopCounter)))
                End If
            End If
        Next

        Return invalidChars.ToString
    End Function

    Private Function VerifyCommandsInCycle(ByVal fieldsList As ArrayList, ByVal methodValues As KeyValueList,
            ByVal userDefinedVariables As Collections.Specialized.StringCollection,
     ByVal developerDefinedVariables As Collections.Specialized.StringCollection, ByRef message As StringBuilder, ByVal verifyMode As VerificationMode, ByVal requiresDeveloperDefinedFields As Boolean) As Boolean

        Dim returnValue As Boolean = True
        Dim variableKeyValueList As KeyValueList
        Dim loopCounter As Integer
        Dim commandVerificationMode As BaseCommand.verificationMode

        ' Maps the model-level verification mode onto the command-level enum. Every mode
        ' except TemplateMode is treated as run mode.
        If verifyMode = VerificationMode.TemplateMode Then
            commandVerificationMode = BaseCommand.verificationMode.templateMode
        Else
            commandVerificationMode = BaseCommand.verificationMode.runMode
        End If


        If Not (fieldsList Is Nothing) Then
            ' An empty field list fails here, without checking any command, when
            ' developer-defined data is required and developer variables exist.
            If (fieldsList.Count = 0 AndAlso requiresDeveloperDefinedFields = True AndAlso developerDefinedVariables IsNot Nothing AndAlso developerDefinedVariables.Count > 0) Then
                returnValue = False
                message.Append(MessageManager.Instance.GetMessageText("cycleVerificationMessages", "emptyDeveloperValues") & Environment.NewLine)
            ElseIf (commandVerificationMode = BaseCommand.verificationMode.runMode AndAlso fieldsList.Count = 0 AndAlso
            userDefinedVariables IsNot Nothing AndAlso userDefinedVariables.Count > 0) Then
                message.Append(MessageManager.Instance.GetMessageText("cycleVerificationMessages", "emptyUserValues") & Environment.NewLine)
                returnValue = False
            ElseIf (fieldsList.Count = 0) Then
                ' Set rowcount as -1. This will prevent rows to by added in errormessage.
                If Not VerifyAllCommands(Nothing, methodValues, userDefinedVariables, message, commandVerificationMode, -1) Then
                    returnValue = False
                End If
            Else

                For loopCounter = 0 To fieldsList.Count - 1
                    variableKeyValueList = CType(fieldsList(loopCounter), KeyValueList)
                    ' Rowcount + 1 because rowcount in view will be the first mdl continuation row plus index for arraylist which starts with 0.
                    If Not VerifyAllCommands(variableKeyValueList, methodValues, userDefinedVariables, message, commandVerificationMode, loopCounter + 1) Then
                        returnValue = False
                    End If
                Next
            End If
        Else
            ' Set rowcount as -1. This will prevent rows to by added in errormessage.
            If Not VerifyAllCommands(Nothing, methodValues, userDefinedVariables, message, commandVerificationMode, -1) Then
                returnValue = False
            End If
        End If


        Return returnValue
    End Function

    Private Function VerifyAllCommands(ByVal fieldsList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As StringBuilder, ByVal verifymode As BaseCommand.verificationMode, ByVal row As Integer) As Boolean

        Dim returnValue As Boolean = True
        Dim command As BaseCommand
        Dim commandMessage As StringBuilder
        Dim loopCounter As Integer


        ' A cycle without commands never passes verification.
        If (_commandList.GetCommands.Count = 0) Then
            returnValue = False
            message.Append(MessageManager.Instance.GetMessageText("cycleVerificationMessages", "noCommands") & Environment.NewLine)
        Else

            For loopCounter = 0 To _commandList.GetCommands.Count - 1

                command = CType(_commandList.GetCommands()(loopCounter), BaseCommand)

                commandMessage = New StringBuilder
                ' Each command writes into its own builder, so the row header is written once
                ' for every failing command, not once per row.
                If Not command.Verify(fieldsList, methodValues, userDefinedVariables, commandMessage, verifymode) Then
                    If row <> -1 Then
                        message.Append("--- Row " & row.ToString & " ---" & Environment.NewLine)
                    End If
                    message.Append(commandMessage.ToString & Environment.NewLine)
                    returnValue = False
                End If

                ' If condition, verify commands in condition. Condition inherits from basecommand but we need to verify all other commands as well so cast to conditionCommand.
                If (TypeOf (command) Is ConditionCommand) Then
                    commandMessage = New StringBuilder
                    If Not CType(command, ConditionCommand).VerifyCommandsInCondition(fieldsList, methodValues, userDefinedVariables, commandMessage, verifymode) Then
                        If row <> -1 Then
                            message.Append("--- Row " & row.ToString & " ---" & Environment.NewLine)
                        End If
                        message.Append(commandMessage.ToString & Environment.NewLine)
                        returnValue = False
                    End If
                End If
            Next loopCounter
        End If

        Return returnValue

    End Function
#Region "Search order"


    '************************************************************
    '*******     Enum searchOrder
    '************************************************************
    ''' <summary>Defines how to move when searching for commands.</summary>
    Public Enum searchOrder
        ''' <summary>
        ''' Search from the given command toward the start of the cycle and stop at the first
        ''' match.
        ''' </summary>
        searchNearestBefore
    End Enum


#End Region
End Class
