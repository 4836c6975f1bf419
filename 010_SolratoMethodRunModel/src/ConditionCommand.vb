' Implements a command that holds two branches of child commands, one for when a condition holds
' and one for when it fails, and passes most BaseCommand operations on to those branches. Each
' branch has a status: commandStructure means its Commands list is live, while cycleEnd, methodEnd
' and extraStabilizationPeriod replace the list with a single end action. Initialize must run
' first, since it creates both lists. LoadCommand then runs the derived-class hook before child
' commands are created through CommandFactory and loaded, and SaveCommand writes them back under
' the same section names. Queries for fields, variables, rates and referable parts walk the true
' list and then the false list, recursing into nested conditions, and the Friend GenerateMDLCode
' overload turns the tree into custom-command registrations on a CycleCode object.
Imports System.Xml
Imports Solrato.MethodRun.Util
Imports System.Text

''' <summary>
''' The condition-specific parts are overridable hooks that do nothing or return Nothing here:
''' LoadConditon, SaveCondition, EvaluateCondition, the two stabilization-period code getters and
''' GetConditionCommandSpecificInformation. A working condition therefore needs a derived class that
''' overrides them, while this class manages the two branches.
''' </summary>
Public Class ConditionCommand
    Inherits BaseCommand
    ''' <summary>
    ''' GetRefereableParts depends on this being False. Nested conditions would be skipped by its
    ''' Refereable test, so that method handles them in a separate branch and still collects what
    ''' they contain.
    ''' </summary>
    Public Overrides ReadOnly Property Refereable() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Delegates to GetRequiredDataCollectionRate, so a condition asks for the highest rate that
    ''' any command inside either live branch needs, or 0 if there is none.
    ''' </summary>
    Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
        Get
            Return GetRequiredDataCollectionRate()
        End Get
    End Property
    ''' <summary>
    ''' Read-only. The status changes only through ChangeConditionTrueStatus, which refuses to leave
    ''' commandStructure while the branch still holds commands.
    ''' </summary>
    Public ReadOnly Property conditionTrueStatus() As commandType
        Get
            Return _conditionTrueStatus
        End Get
    End Property
    ''' <summary>
    ''' Read-only for the same reason; ChangeConditionFalseStatus guards the change.
    ''' </summary>
    Public ReadOnly Property conditionFalseStatus() As commandType
        Get
            Return _conditionFalseStatus
        End Get
    End Property
    Public Overridable ReadOnly Property SpecificGuiName() As String
        Get
            'It is possible that we do not need SpecificGuiName for condition commands.
            Return Nothing
        End Get
    End Property
    Public Overrides Sub HideCommand()
        'No gui, nothing to do here
    End Sub
    Public Overrides Sub PrintTemplate()
    End Sub
    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        'No gui, nothing to do here
    End Sub
    ''' <summary>
    ''' Reads one condition node and rebuilds both branches from the child sections that SaveCommand
    ''' writes.
    ''' </summary>
    Public Overrides Sub LoadCommand(ByVal commandVersion As String, ByVal node As XmlNode, ByVal methodRunVersion As String)
        ' The hook runs before either status is read below. The status fields are private, so a
        ' derived loader must set them through ChangeConditionTrueStatus or
        ' ChangeConditionFalseStatus inside this hook for the right sections to be read.
        LoadConditon(commandVersion, node, methodRunVersion)

        'Handling true part
        If _conditionTrueStatus = commandType.commandStructure Then
            Dim commandTrueSeq As XmlNode = node.SelectSingleNode(_COMMAND_TRUE_SEQUENCE_SECTION_NAME)
            If commandTrueSeq Is Nothing Then
                Throw New ModelException("Command true sequence section does not exist.")
            End If
            Dim element As XmlNode
            ' Only child elements named "command" are loaded, and other nodes in the section are
            ' skipped. If the id or class attribute is missing, the attribute lookup gives Nothing
            ' and reading .Value throws.
            For Each element In commandTrueSeq
                If element.Name.Equals(_COMMAND_ELEMENT_NAME) Then
                    Dim cmdId As String = element.Attributes(_COMMAND_ID_ATTRIBUTE_NAME).Value
                    Dim clss As String = element.Attributes(_COMMAND_CLASS_ATTRIBUTE_NAME).Value
                    Dim cmd As BaseCommand = CommandFactory.Instance.CreateCmdInstance(clss, cmdId)
                    ' The cycle reference is set before Load so the child already has it while it
                    ' loads. Nested conditions pass it on to their own children the same way.
                    cmd.CycleReference = Me.CycleReference
                    cmd.Load(element, methodRunVersion)
                    ' Each child is handed over in document order with an empty position and
                    ' "True" as the subset, which is the same empty-position form the public
                    ' Insert forwards for branch-level insertion.
                    _conditionTrue.Insert(cmd, "", "True", False)
                End If
            Next
        End If

        'Handling false part
        If _conditionFalseStatus = commandType.commandStructure Then
            ' Mirrors the true part: a missing false section is an error only when the false
            ' branch is commandStructure.
            Dim commandFalseSeq As XmlNode = node.SelectSingleNode(_COMMAND_FALSE_SEQUENCE_SECTION_NAME)
            If commandFalseSeq Is Nothing Then
                Throw New ModelException("Command false sequence section does not exist.")
            End If
            Dim element As XmlNode
            For Each element In commandFalseSeq
                If element.Name.Equals(_COMMAND_ELEMENT_NAME) Then
                    Dim cmdId As String = element.Attributes(_COMMAND_ID_ATTRIBUTE_NAME).Value
                    Dim clss As String = element.Attributes(_COMMAND_CLASS_ATTRIBUTE_NAME).Value
                    Dim cmd As BaseCommand = CommandFactory.Instance.CreateCmdInstance(clss, cmdId)
                    cmd.CycleReference = Me.CycleReference
                    cmd.Load(element, methodRunVersion)
                    _conditionFalse.Insert(cmd, "", "False", False)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the condition hook data first, then one section per commandStructure branch, using
    ''' the same constant names LoadCommand looks for, so loading the result gives back the same
    ''' structure. An empty command branch still writes an empty section, which LoadCommand accepts
    ''' because its loop then visits nothing.
    ''' </summary>
    Public Overrides Sub SaveCommand(ByVal method As XmlDocument, ByVal node As XmlNode)
        'Save the condiion specific elements
        SaveCondition(method, node)

        'Save the true part
        If _conditionTrueStatus = commandType.commandStructure Then
            Dim truePartSection As XmlElement = method.CreateElement(_COMMAND_TRUE_SEQUENCE_SECTION_NAME)
            node.AppendChild(truePartSection)
            Dim truePart As XmlNode = truePartSection
            ' Each child writes itself into the section through its own Save, so nested conditions
            ' produce their own nested sections recursively.
            Dim commandList As ArrayList = _conditionTrue.GetCommands()
            For Each cmd As BaseCommand In commandList
                cmd.Save(method, truePart)
            Next
        End If

        'Save the false part
        If _conditionFalseStatus = commandType.commandStructure Then
            Dim falsePartSection As XmlElement = method.CreateElement(_COMMAND_FALSE_SEQUENCE_SECTION_NAME)
            node.AppendChild(falsePartSection)
            Dim falsePart As XmlNode = falsePartSection
            Dim commandList As ArrayList = _conditionFalse.GetCommands()
            For Each cmd As BaseCommand In commandList
                cmd.Save(method, falsePart)
            Next
        End If
    End Sub
    Public Overrides Function GetKeyWords() As String
        Return Nothing
    End Function
    Public Overrides Function GetParamCode() As String
        Return Nothing
    End Function
    Public Overrides Function GetTemplateCode() As String
        Return Nothing
    End Function
    Public Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As System.Collections.Specialized.StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        'No gui, nothing to verify
        Return False
    End Function
    Public Overrides Function Verify(ByRef message As System.Text.StringBuilder) As Boolean
        'No gui, nothing to verify
        Return False
    End Function
    ''' <summary>
    ''' Both arguments are ignored, and the result comes only from the overridable hook, which
    ''' returns Nothing here.
    ''' </summary>
    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
        Return GetConditionCommandSpecificInformation()
    End Function
    Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
        Dim message As New System.Collections.Specialized.StringCollection
        message.Add("No command details in condition command.")
        Return message
    End Function
    Public Overrides Function GetCommandSummary() As String
        Return ""
    End Function
    ''' <summary>
    ''' Merges the cycle data of both live branches, true branch first, and converts keys and values
    ''' with CStr. Branches with an end status add nothing. The result of Add is not checked, so a
    ''' key that appears in both branches is handled however KeyValueList.Add handles duplicates.
    ''' </summary>
    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList
        Dim commandData As New KeyValueList(True)
        Dim kvList As KeyValueList
        If _conditionTrueStatus = commandType.commandStructure Then
            kvList = _conditionTrue.GetCommandDataForCycle(commandValues)
            For index As Integer = 0 To kvList.Count - 1
                commandData.Add(CStr(kvList.Item(index).Key), CStr(kvList.Item(index).Value))
            Next
        End If

        If _conditionFalseStatus = commandType.commandStructure Then
            kvList = _conditionFalse.GetCommandDataForCycle(commandValues)
            For index As Integer = 0 To kvList.Count - 1
                commandData.Add(CStr(kvList.Item(index).Key), CStr(kvList.Item(index).Value))
            Next
        End If
        Return commandData
    End Function
    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)
        'No gui, nothing to set. Contents of condiiton parts are set somewhere else.
    End Sub
    Public Overrides Sub SetVariableValues(ByVal variableValuesList As KeyValueList)
        'No gui, nothing to set. Contents of condiiton parts are set somewhere else.
    End Sub
    ''' <summary>
    ''' Has two modes. With an empty position, subSet picks the branch. With a non-empty position,
    ''' the command is placed relative to an existing command, wherever that command lives.
    ''' </summary>
    Public Function Insert(ByVal command As BaseCommand, ByVal position As String, ByVal subSet As String, ByVal before As Boolean) As Boolean
        If String.Compare(position, "") = 0 Then
            ' Both subset tests ignore case, one through ToUpper and one through the ignoreCase
            ' flag. For example, "then", "THEN" and "Then" all select the true branch. The call
            ' passes the lowercase name on and ignores before.
            If String.Compare(subSet.ToUpper, _TRUE_PART_GUI_TEXT.ToUpper) = 0 Then
                If _conditionTrueStatus = commandType.commandStructure Then
                    Return _conditionTrue.Insert(command, position, "true", False)
                Else
                    ' A branch with an end status holds no list to insert into, so insertion into
                    ' it fails.
                    Return False
                End If
            ElseIf String.Compare(subSet, _FALSE_PART_GUI_TEXT, True) = 0 Then
                If _conditionFalseStatus = commandType.commandStructure Then
                    Return _conditionFalse.Insert(command, position, "false", False)
                Else
                    Return False
                End If
            End If
        Else
            ' The true branch is tried first with the arguments unchanged, and the false branch
            ' only if that fails, so the branch that holds the position command decides where the
            ' new command goes. The statuses are not consulted here.
            If _conditionTrue.Insert(command, position, subSet, before) Then
                Return True
            Else
                Return _conditionFalse.Insert(command, position, subSet, before)
            End If
        End If
    End Function
    ''' <summary>
    ''' Searches the true branch and then the false branch, stopping at the first removal. It
    ''' returns False when neither holds the id, whatever the branch statuses are.
    ''' </summary>
    Public Function Remove(ByVal commandId As String) As Boolean
        If _conditionTrue.Remove(commandId) Then
            Return True
        ElseIf _conditionFalse.Remove(commandId) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Each child's id goes to CycleReference.RemoveCommand rather than being taken out of the
    ''' branch lists directly. Both lists are walked whatever the statuses. A failed removal does
    ''' not stop the loop; it only turns the result False.
    ''' </summary>
    Public Function RemoveAllCommands() As Boolean
        Dim result As Boolean = True
        Dim cmd As BaseCommand
        ' Counting down and fetching GetCommands again on each pass means that, if a removal
        ' shrinks the list during the loop, the next lower index still points at a command not yet
        ' visited.
        For i As Integer = _conditionTrue.GetCommands.Count - 1 To 0 Step -1
            If TypeOf _conditionTrue.GetCommands.Item(i) Is BaseCommand Then
                cmd = CType(_conditionTrue.GetCommands.Item(i), BaseCommand)
                If CycleReference.RemoveCommand(cmd.Id) = False Then
                    result = False
                End If
            End If
        Next
        For i As Integer = _conditionFalse.GetCommands.Count - 1 To 0 Step -1
            If TypeOf _conditionFalse.GetCommands.Item(i) Is BaseCommand Then
                cmd = CType(_conditionFalse.GetCommands.Item(i), BaseCommand)
                If CycleReference.RemoveCommand(cmd.Id) = False Then
                    result = False
                End If
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Searches the true branch, then the false branch. Each search starts with an empty positionId
    ''' and the branch's lowercase subset name. For example, if the caller passes "A" and "x" and
    ''' the command is found in the false branch with positionId left empty, the result is "A" with
    ''' whatever subset that branch search left. If the command is found nowhere, both ByRef values
    ''' are restored to "A" and "x" and the result is False.
    ''' </summary>
    Public Function GetBeforeCommandPosition(ByVal commandId As String, ByRef positionId As String, ByRef subSet As String) As Boolean
        Dim originalPositionId As String = positionId
        Dim originalSubSet As String = subSet
        positionId = ""
        subSet = "true"

        ' An empty positionId after a successful search means the branch supplied no position, so
        ' the caller's original position is kept.
        If _conditionTrue.GetBeforeCommandPosition(commandId, positionId, subSet) Then
            If String.Compare(positionId, "") = 0 Then
                positionId = originalPositionId
            End If
            Return True
        Else
            positionId = ""
            subSet = "false"
            If _conditionFalse.GetBeforeCommandPosition(commandId, positionId, subSet) Then
                If String.Compare(positionId, "") = 0 Then
                    positionId = originalPositionId
                End If
                Return True
            Else
                positionId = originalPositionId
                subSet = originalSubSet
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the first match, true branch before false branch, or Nothing. The statuses are not
    ''' checked, so commands left in a list still count here.
    ''' </summary>
    Public Function GetCommand(ByVal commandId As String) As BaseCommand
        Dim command As BaseCommand
        command = _conditionTrue.GetCommand(commandId)
        If Not command Is Nothing Then
            Return command
        End If
        command = _conditionFalse.GetCommand(commandId)
        If Not command Is Nothing Then
            Return command
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The same list is passed through the true branch and then the false branch, each returning
    ''' its updated version, so the order numbers from the false branch follow those from the true
    ''' branch.
    ''' </summary>
    Public Function GetInjectionOrderNumber(ByVal injectionList As KeyValueList) As KeyValueList
        injectionList = _conditionTrue.GetInjectionOrderNumber(injectionList)
        injectionList = _conditionFalse.GetInjectionOrderNumber(injectionList)
        Return injectionList
    End Function
    ''' <summary>
    ''' Adds one "Then" header row and one "Else" header row at depth + 1, each followed by its
    ''' branch at depth + 2. For example, a call with depth 0 puts the headers at 1 and the branch
    ''' contents at 2. Header rows have no id and no subset.
    ''' </summary>
    Public Sub GetListOfCommands(ByRef listOfCommand As ArrayList, ByVal depth As Integer)
        depth += 1
        'Add the prefix text
        Dim listItem As New model.CommandInformation(Nothing, _TRUE_PART_GUI_TEXT, Nothing, depth, _TRUE_PART_GUI_TEXT, "", New System.Collections.Specialized.StringCollection)
        listOfCommand.Add(listItem)
        listItem = Nothing

        'Handling true part
        Select Case _conditionTrueStatus
            ' A live branch lists its own commands, and nested conditions inside it keep adding
            ' rows deeper down.
            Case commandType.commandStructure
                _conditionTrue.GetListOfCommands(listOfCommand, depth + 1, "true")
            ' An end status is shown as a single placeholder row with no id, tagged with the
            ' subset "true" so it is drawn under the Then header.
            Case commandType.cycleEnd
                listItem = New model.CommandInformation(Nothing, "CycleEnd", "true", depth + 1, "CycleEnd", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing

            Case commandType.methodEnd
                listItem = New model.CommandInformation(Nothing, "MethodEnd", "true", depth + 1, "MethodEnd", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing

            Case commandType.extraStabilizationPeriod
                listItem = New model.CommandInformation(Nothing, "StabilizationPeriod", "true", depth + 1, "Stabilization period", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing

        End Select

        'Add the prefix text
        listItem = New model.CommandInformation(Nothing, _FALSE_PART_GUI_TEXT, Nothing, depth, _FALSE_PART_GUI_TEXT, "", New System.Collections.Specialized.StringCollection)
        listOfCommand.Add(listItem)
        listItem = Nothing

        'Handling false part
        Select Case _conditionFalseStatus
            ' Same layout for the false branch: a live branch lists its commands, and an end
            ' status adds one placeholder row tagged "false".
            Case commandType.commandStructure
                _conditionFalse.GetListOfCommands(listOfCommand, depth + 1, "false")
            Case commandType.cycleEnd
                listItem = New model.CommandInformation(Nothing, "CycleEnd", "false", depth + 1, "CycleEnd", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing
            Case commandType.methodEnd
                listItem = New model.CommandInformation(Nothing, "MethodEnd", "false", depth + 1, "MethodEnd", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing
            Case commandType.extraStabilizationPeriod
                listItem = New model.CommandInformation(Nothing, "StabilizationPeriod", "false", depth + 1, "Stabilization period", "", New System.Collections.Specialized.StringCollection)
                listOfCommand.Add(listItem)
                listItem = Nothing

        End Select
    End Sub
    ''' <summary>
    ''' Must run before any other member, because both branch lists are created here and almost
    ''' every other method reads them. The statuses are not set here, so they keep the enum default
    ''' commandStructure. The shared logger is reassigned by every instance.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        Me.Id = id
        _conditionTrue = New Commands
        _conditionFalse = New Commands
        _log = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    'GenerateMDLCode() excludes the ending statement. 
    'CYCEND is removed; MethodEnd and StablilizationPeriod is added as CustomCommand
    Friend Overloads Function GenerateMDLCode(ByVal rptList As ReportPoints, ByRef cycleCodeObj As CycleCode) As String
        ' Each end status maps to the CustomCommandBranch type of the same meaning. cycleEnd and
        ' methodEnd carry no code. The stabilization branch takes its code from the overridable
        ' getter, which returns Nothing here.
        Dim trueCmdBranch As CustomCommandBranch
        Dim falseCmdBranch As CustomCommandBranch

        'Generating the true part
        If _conditionTrueStatus = commandType.cycleEnd Then
            trueCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.cycleEnd)
        ElseIf _conditionTrueStatus = commandType.methodEnd Then
            trueCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.methodEnd)
        ElseIf _conditionTrueStatus = commandType.extraStabilizationPeriod Then
            trueCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.stabilizationPeriod)
            trueCmdBranch.mdlCode = GetMDLCodeTrueStabilizationPeriod()
        Else
            Dim truePart As New StringBuilder
            Dim mdlCmd As String
            ' Builds the code for a live branch by joining the code of each child, one line per
            ' child, in list order.
            For index As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                If TypeOf _conditionTrue.GetCommands.Item(index) Is ConditionCommand Then
                    ' Nested conditions use this Friend overload rather than the parameterless
                    ' override, which returns Nothing for conditions. Each nested condition
                    ' therefore registers its own custom command on the same cycleCodeObj, and
                    ' only its "CUSTCMD CONDITION <id>" line goes into this branch.
                    mdlCmd = DirectCast(_conditionTrue.GetCommands.Item(index), ConditionCommand).GenerateMDLCode(rptList, cycleCodeObj)
                    truePart.Append(mdlCmd)
                    truePart.Append(Environment.NewLine)
                Else
                    ' Ordinary commands produce their code through the parameterless
                    ' GenerateMDLCode, so rptList and cycleCodeObj are not passed to them.
                    mdlCmd = DirectCast(_conditionTrue.GetCommands.Item(index), BaseCommand).GenerateMDLCode
                    truePart.Append(mdlCmd)
                    truePart.Append(Environment.NewLine)
                End If
            Next
            ' A branch made of commands is registered with type commandStructure and carries the joined
            ' code. Each command is followed by a newline, and an empty branch gives empty code.
            trueCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.commandStructure)
            trueCmdBranch.mdlCode = truePart.ToString
        End If

        'Generating the false part
        If _conditionFalseStatus = commandType.cycleEnd Then
            falseCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.cycleEnd)
        ElseIf _conditionFalseStatus = commandType.methodEnd Then
            falseCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.methodEnd)
        ElseIf _conditionFalseStatus = commandType.extraStabilizationPeriod Then
            falseCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.stabilizationPeriod)
            falseCmdBranch.mdlCode = GetMDLCodeFalseStabilizationPeriod()
        Else
            ' The false branch is built the same way as the true branch: end statuses map to typed
            ' branches, and a live branch joins its children's code line by line.
            Dim falsePart As New StringBuilder
            Dim mdlCmd As String
            For index As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                If TypeOf _conditionFalse.GetCommands.Item(index) Is ConditionCommand Then
                    mdlCmd = DirectCast(_conditionFalse.GetCommands.Item(index), ConditionCommand).GenerateMDLCode(rptList, cycleCodeObj)
                    falsePart.Append(mdlCmd)
                    falsePart.Append(Environment.NewLine)
                Else
                    mdlCmd = DirectCast(_conditionFalse.GetCommands.Item(index), BaseCommand).GenerateMDLCode
                    falsePart.Append(mdlCmd)
                    falsePart.Append(Environment.NewLine)
                End If
            Next
            falseCmdBranch = New CustomCommandBranch(CustomCommandBranch.commandType.commandStructure)
            falseCmdBranch.mdlCode = falsePart.ToString
        End If

        ' For example, Id "12" registers the name "CONDITION 12", and the line returned to the
        ' parent is "CUSTCMD CONDITION 12".
        Dim condCmdName As String = "CONDITION " & Id
        ' Nested conditions were registered during the branch loops above, so every inner custom
        ' command is added before the condition that calls it.
        cycleCodeObj.AddCustomCommand(condCmdName, Me, trueCmdBranch, falseCmdBranch)
        Return "CUSTCMD " & condCmdName
    End Function
    ''' <summary>
    ''' Walks both lists whatever the branch statuses are, and skips items that are not a
    ''' BaseCommand. Nothing is added for a child that returns Nothing. A key already present makes
    ''' Add return -1, which is logged and then thrown as CollectionException. For example, two
    ''' children that both report "R1" stop the whole collection at the second one.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As KeyValueList
        Dim refCmdList As New KeyValueList
        Dim kvList As KeyValueList
        Dim cmd As BaseCommand
        For index As Integer = 0 To _conditionTrue.GetCommands.Count - 1
            If TypeOf _conditionTrue.GetCommands.Item(index) Is BaseCommand Then
                cmd = CType(_conditionTrue.GetCommands.Item(index), BaseCommand)
                ' A nested condition is not Refereable, so it is handled here, without that test,
                ' and its contents are still gathered recursively.
                If TypeOf cmd Is ConditionCommand Then
                    kvList = DirectCast(cmd, ConditionCommand).GetRefereableParts
                    If Not kvList Is Nothing Then
                        For indexKvList As Integer = 0 To kvList.Count - 1
                            If refCmdList.Add(CStr(kvList.Item(indexKvList).Key), kvList.Item(indexKvList).Value) = -1 Then
                                _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                            End If
                        Next
                    End If
                Else
                    ' Ordinary commands add their parts only when they are Refereable.
                    If cmd.Refereable Then
                        kvList = cmd.GetRefereableParts
                        If Not kvList Is Nothing Then
                            For indexKvList As Integer = 0 To kvList.Count - 1
                                If refCmdList.Add(CStr(kvList.Item(indexKvList).Key), kvList.Item(indexKvList).Value) = -1 Then
                                    _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                    Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                                End If
                            Next
                        End If
                    End If
                End If
            End If 'Else Not supported
        Next
        ' Same walk over the false list, adding to the same refCmdList. A key from the true branch
        ' that appears again here also throws.
        For index As Integer = 0 To _conditionFalse.GetCommands.Count - 1
            If TypeOf _conditionFalse.GetCommands.Item(index) Is BaseCommand Then
                cmd = CType(_conditionFalse.GetCommands.Item(index), BaseCommand)
                If TypeOf cmd Is ConditionCommand Then
                    kvList = DirectCast(cmd, ConditionCommand).GetRefereableParts
                    If Not kvList Is Nothing Then
                        For indexKvList As Integer = 0 To kvList.Count - 1
                            If refCmdList.Add(CStr(kvList.Item(indexKvList).Key), kvList.Item(indexKvList).Value) = -1 Then
                                _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                            End If
                        Next
                    End If
                Else
                    If cmd.Refereable Then
                        kvList = cmd.GetRefereableParts
                        If Not kvList Is Nothing Then
                            For indexKvList As Integer = 0 To kvList.Count - 1
                                If refCmdList.Add(CStr(kvList.Item(indexKvList).Key), kvList.Item(indexKvList).Value) = -1 Then
                                    _log.Error("GetRefereableCommandParts: It is not possible to create the list of refereableCommandParts, duplicate key in keyValueList")
                                    Throw New CollectionException(CollectionExceptionType.insertFailed, "Not possible to create the list of RefereableCommands")
                                End If
                            Next
                        End If
                    End If
                End If
            End If 'Else Not supported
        Next
        Return refCmdList
    End Function

    Public Overridable Function EvaluateCondition(ByVal currentCycle As Integer) As evaluationStatus
    End Function
    Public Overridable Function GetReferedReportPoints() As ArrayList
        Return Nothing
    End Function
    ''' <summary>
    ''' Called by the Friend GenerateMDLCode only when the true status is extraStabilizationPeriod.
    ''' Its result becomes that branch's code.
    ''' </summary>
    Public Overridable Function GetMDLCodeTrueStabilizationPeriod() As String
        Return Nothing
    End Function
    ''' <summary>
    ''' The counterpart for the false branch with the extraStabilizationPeriod status.
    ''' </summary>
    Public Overridable Function GetMDLCodeFalseStabilizationPeriod() As String
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects report points from live branches, true first. The list is created only when the
    ''' first item arrives, so when no point is found the result is Nothing rather than an empty
    ''' list, and callers must test for that.
    ''' </summary>
    Public Overridable Function GetReportPointsInConditionCommand() As ArrayList
        Dim conditionPart As ArrayList
        Dim rptList As ArrayList = Nothing
        If _conditionTrueStatus = commandType.commandStructure Then
            conditionPart = _conditionTrue.GetReportPointsInConditionCommand
            For indexCmd As Integer = 0 To conditionPart.Count - 1
                If rptList Is Nothing Then
                    rptList = New ArrayList
                End If
                rptList.Add(conditionPart.Item(indexCmd))
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            conditionPart = _conditionFalse.GetReportPointsInConditionCommand
            For indexCmd As Integer = 0 To conditionPart.Count - 1
                If rptList Is Nothing Then
                    rptList = New ArrayList
                End If
                rptList.Add(conditionPart.Item(indexCmd))
            Next
        End If
        Return rptList
    End Function
    ''' <summary>
    ''' Switching to commandStructure is always allowed. Leaving it is refused while the branch
    ''' holds commands. For example, moving from commandStructure with 2 commands to cycleEnd
    ''' returns False and changes nothing, while the same move with 0 commands returns True.
    ''' </summary>
    Public Function ChangeConditionTrueStatus(ByVal newConditionTrueStatus As commandType) As Boolean
        If newConditionTrueStatus <> commandType.commandStructure AndAlso _
           (_conditionTrueStatus = commandType.commandStructure And _conditionTrue.GetCommands.Count > 0) Then
            Return False
        Else
            _conditionTrueStatus = newConditionTrueStatus
            Return True
        End If
    End Function
    ''' <summary>
    ''' Same guard for the false branch: commands must be removed before the branch can become an
    ''' end action.
    ''' </summary>
    Public Function ChangeConditionFalseStatus(ByVal newConditionFalseStatus As commandType) As Boolean
        If newConditionFalseStatus <> commandType.commandStructure AndAlso _
           (_conditionFalseStatus = commandType.commandStructure And _conditionFalse.GetCommands.Count > 0) Then
            Return False
        Else
            _conditionFalseStatus = newConditionFalseStatus
            Return True
        End If
    End Function
    ''' <summary>
    ''' Concatenates the variables of every command in the live branches, true branch first,
    ''' recursing into nested conditions. A branch with an end status adds nothing.
    ''' </summary>
    Public Overrides Function GetVariables() As FieldDataContainer
        Dim dataContainer As New FieldDataContainer
        Dim fieldData As FieldDataContainer
        If _conditionTrueStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                If TypeOf _conditionTrue.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), ConditionCommand).GetVariables
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), BaseCommand).GetVariables
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                If TypeOf _conditionFalse.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), ConditionCommand).GetVariables
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), BaseCommand).GetVariables
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        Return dataContainer
    End Function
    ''' <summary>
    ''' Same traversal and order as GetVariables, but collecting each child's GetFields.
    ''' </summary>
    Public Overrides Function GetFields() As FieldDataContainer
        Dim dataContainer As New FieldDataContainer
        Dim fieldData As FieldDataContainer
        If _conditionTrueStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                If TypeOf _conditionTrue.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), ConditionCommand).GetFields
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), BaseCommand).GetFields
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                If TypeOf _conditionFalse.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), ConditionCommand).GetFields
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), BaseCommand).GetFields
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        Return dataContainer
    End Function
    ''' <summary>
    ''' Gathers calculated system data from the live branches, true first. The Add results are not
    ''' checked here.
    ''' </summary>
    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, _
                                                            ByVal methodValues As KeyValueList) As KeyValueList

        Dim calculatedSystemDataList As New KeyValueList
        Dim kvList As KeyValueList
        If _conditionTrueStatus = commandType.commandStructure Then
            kvList = _conditionTrue.GetCalculatedSystemData(commandValues, methodValues)
            For index As Integer = 0 To kvList.Count - 1
                calculatedSystemDataList.Add(CStr(kvList.Item(index).Key), kvList.Item(index).Value)
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            kvList = _conditionFalse.GetCalculatedSystemData(commandValues, methodValues)
            For index As Integer = 0 To kvList.Count - 1
                calculatedSystemDataList.Add(CStr(kvList.Item(index).Key), kvList.Item(index).Value)
            Next
        End If
        Return calculatedSystemDataList
    End Function
    ''' <summary>
    ''' Returns Nothing because a condition generates its code only through the Friend overload,
    ''' which needs the report points and the CycleCode object to register itself.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String
        Return Nothing
    End Function
    ''' <summary>
    ''' Same traversal as GetFields, collecting each child's GetAllFields result.
    ''' </summary>
    Public Overrides Function GetAllFields() As FieldDataContainer
        Dim dataContainer As New FieldDataContainer
        Dim fieldData As FieldDataContainer
        If _conditionTrueStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                If TypeOf _conditionTrue.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), ConditionCommand).GetAllFields
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), BaseCommand).GetAllFields
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                If TypeOf _conditionFalse.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), ConditionCommand).GetAllFields
                    dataContainer.Concatenate(fieldData)
                Else
                    fieldData = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), BaseCommand).GetAllFields
                    dataContainer.Concatenate(fieldData)
                End If
            Next
        End If
        Return dataContainer
    End Function

    'For internal use
    Private Function GetRequiredDataCollectionRate() As Integer
        Dim rate As Integer = 0
        Dim requiredRate As Integer
        If _conditionTrueStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                If TypeOf _conditionTrue.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    requiredRate = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), ConditionCommand).RequiredDataCollectionRate
                    If requiredRate > rate Then
                        rate = requiredRate
                    End If
                Else
                    requiredRate = DirectCast(_conditionTrue.GetCommands.Item(indexCmd), BaseCommand).RequiredDataCollectionRate
                    If requiredRate > rate Then
                        rate = requiredRate
                    End If
                End If
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            For indexCmd As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                If TypeOf _conditionFalse.GetCommands.Item(indexCmd) Is ConditionCommand Then
                    requiredRate = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), ConditionCommand).RequiredDataCollectionRate
                    If requiredRate > rate Then
                        rate = requiredRate
                    End If
                Else
                    requiredRate = DirectCast(_conditionFalse.GetCommands.Item(indexCmd), BaseCommand).RequiredDataCollectionRate
                    If requiredRate > rate Then
                        rate = requiredRate
                    End If
                End If
            Next
        End If
        Return rate
    End Function
    ''' <summary>
    ''' Calls Verify on each direct child of a live branch. A failure does not stop the loop, so
    ''' every child can add its text to the shared message builder. Nested conditions are then
    ''' descended into with the same arguments.
    ''' </summary>
    Friend Function VerifyCommandsInCondition(ByVal commandFields As KeyValueList, _
                                              ByVal methodValues As KeyValueList, _
                                              ByVal userDefinedVariables As System.Collections.Specialized.StringCollection, _
                                              ByVal message As StringBuilder, _
                                              ByVal verifyMode As BaseCommand.verificationMode) _
                                               As Boolean
        Dim result As Boolean = True
        Dim cmd As BaseCommand
        If _conditionTrueStatus = commandType.commandStructure Then
            For index As Integer = 0 To _conditionTrue.GetCommands.Count - 1
                ' DirectCast throws if an item is not a BaseCommand, whereas GetRefereableParts
                ' silently skips such items.
                cmd = DirectCast(_conditionTrue.GetCommands.Item(index), BaseCommand)
                If cmd.Verify(commandFields, methodValues, userDefinedVariables, message, verifyMode) = False Then
                    result = False
                End If
                'No gui, nothing to be set. Use the contents in default and variable values
                If TypeOf cmd Is ConditionCommand Then
                    DirectCast(cmd, ConditionCommand).VerifyCommandsInCondition(commandFields, _
                                                                                methodValues, _
                                                                                userDefinedVariables, _
                                                                                message, _
                                                                                verifyMode)
                End If
            Next
        End If
        If _conditionFalseStatus = commandType.commandStructure Then
            For index As Integer = 0 To _conditionFalse.GetCommands.Count - 1
                cmd = DirectCast(_conditionFalse.GetCommands.Item(index), BaseCommand)
                If cmd.Verify(commandFields, methodValues, userDefinedVariables, message, verifyMode) = False Then
                    result = False
                End If
                'No gui, nothing to be set. Use the contents in default and variable values
                If TypeOf cmd Is ConditionCommand Then
                    DirectCast(cmd, ConditionCommand).VerifyCommandsInCondition(commandFields, _
                                                                                methodValues, _
                                                                                userDefinedVariables, _
                                                                                message, _
                                                                                verifyMode)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' commandStructure is 0 and therefore the default value, so a new instance starts with both
    ''' branches as live command lists.
    ''' </summary>
    Public Enum commandType
        commandStructure = 0
        cycleEnd = 1
        methodEnd = 2
        extraStabilizationPeriod = 3
    End Enum
    ''' <summary>
    ''' The possible outcomes of EvaluateCondition: the condition held, it failed, or a report point
    ''' it needs is missing or invalid.
    ''' </summary>
    Public Enum evaluationStatus
        conditionTrue = 0
        conditionFalse = 1
        missingReportPoint = 2
        inValidReportPoint = 3
    End Enum

    ''' <summary>
    ''' Hook called at the start of SaveCommand, before the branch sections are appended to the same
    ''' node.
    ''' </summary>
    Public Overridable Sub SaveCondition(ByVal method As XmlDocument, ByVal node As XmlNode)
    End Sub
    ''' <summary>
    ''' Hook called at the start of LoadCommand. A derived class reads its condition data here and
    ''' sets the branch statuses before the sections are read.
    ''' </summary>
    Public Overridable Sub LoadConditon(ByVal commandVersion As String, ByVal node As XmlNode, ByVal methodRunVersion As String)
    End Sub
    Public Overridable Function GetConditionCommandSpecificInformation() As Object
        Return Nothing
    End Function
    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
        Return Nothing
    End Function

    ''' <summary>
    ''' Shared by all instances and assigned again in each Initialize. Here it is used only to log
    ''' duplicate keys in GetRefereableParts.
    ''' </summary>
    Private Shared _log As log4net.ILog
    ''' <summary>
    ''' Both lists are created in Initialize and are never replaced. A status change only decides
    ''' whether a list is used; it does not clear the list.
    ''' </summary>
    Private _conditionTrue As Commands
    Private _conditionFalse As Commands
    ''' <summary>
    ''' These decide which branches are live for loading, saving, code generation and queries. They
    ''' change only through ChangeConditionTrueStatus and ChangeConditionFalseStatus.
    ''' </summary>
    Private _conditionTrueStatus As commandType
    Private _conditionFalseStatus As commandType

    ''' <summary>
    ''' LoadCommand and SaveCommand both use these names, so changing one changes the file format in
    ''' both directions.
    ''' </summary>
    Private Const _COMMAND_TRUE_SEQUENCE_SECTION_NAME As String = "commandTrueSequence"
    Private Const _COMMAND_FALSE_SEQUENCE_SECTION_NAME As String = "commandFalseSequence"
    Private Const _COMMAND_ELEMENT_NAME As String = "command"
    Private Const _COMMAND_TYPE_ATTRIBUTE_NAME As String = "type"
    Private Const _COMMAND_DLL_ATTRIBUTE_NAME As String = "dll"
    Private Const _COMMAND_VERSION_ATTRIBUTE_NAME As String = "version"
    Private Const _COMMAND_ID_ATTRIBUTE_NAME As String = "id"
    Private Const _COMMAND_CLASS_ATTRIBUTE_NAME As String = "class"
    ''' <summary>
    ''' Used as the header text in GetListOfCommands and as the subset key that Insert matches
    ''' without regard to case.
    ''' </summary>
    Private Const _TRUE_PART_GUI_TEXT As String = "Then"
    Private Const _FALSE_PART_GUI_TEXT As String = "Else"
End Class
