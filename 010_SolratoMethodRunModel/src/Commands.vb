' Keeps an ordered list of commands, keyed by command Id, and treats it as one level of a tree in
' which condition commands hold further commands. Most methods walk the list by index and test
' each entry's type. A ConditionCommand entry is handled at this level and also handed the same
' request, so it can search or collect within its own commands. A plain BaseCommand entry is
' handled only here. Any other entry is logged and raises ModelException. Collection results are
' appended in list order, so a condition command's contributions appear where that command sits.
Imports Solrato.MethodRun.Util
Imports Solrato.LogManagement
''' <summary>
''' Commands are stored under their own Id, so Id lookups, removals and duplicate checks all depend
''' on each command's Id being unique in the list.
''' </summary>
Friend Class Commands

#Region "Members"
    ''' <summary>
    ''' Order matters: it is the order commands are listed, searched and asked for data. Reset sets
    ''' this reference to Nothing instead of emptying the list.
    ''' </summary>
    Private _commandList As New KeyValueList

    Private Shared _log As log4net.ILog = _
       LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

#Region "Insert"
    ''' <summary>
    ''' An empty position appends to the end. Otherwise it places the command next to the entry
    ''' whose Id equals position, before or after it. If that entry is a condition command and
    ''' subSet is given, it passes an empty position and the subset name to that condition command
    ''' instead. Entries that do not match are searched through their own commands. Example: list
    ''' [A, B], position "B", before False: the command goes in at index 2, giving [A, B, C]. It
    ''' returns False when no entry matches.
    ''' </summary>
    Friend Function Insert(ByVal command As BaseCommand, ByVal position As String, ByVal subSet As String, ByVal before As Boolean) As Boolean
        Dim inserted As Boolean

        Dim i As Integer = 0
        If position = "" Then
            Return Me.Insert(command)
        End If

        ' The scan stops after the first successful insertion, so a later entry with the same Id
        ' is never used.
        Do While i < _commandList.Count And inserted = False
            ' ConditionCommand is tested before BaseCommand so that condition entries take the
            ' branch that can look into their own commands.
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim condCommand As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                If String.Compare(condCommand.Id, position) = 0 And (subSet Is Nothing) Then
                    If before = True Then
                        ' Inserting at i shifts the matched entry to i + 1, and the loop then ends
                        ' because inserted is True.
                        inserted = _commandList.Insert(i, command.Id, command)
                    Else
                        inserted = _commandList.Insert(i + 1, command.Id, command)
                    End If
                ElseIf String.Compare(condCommand.Id, position) = 0 And (Not subSet Is Nothing) Then
                    inserted = condCommand.Insert(command, "", subSet, before)
                Else
                    ' The same position and subset are passed down unchanged, so the match can be
                    ' at any depth.
                    inserted = condCommand.Insert(command, position, subSet, before)
                End If
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim baseCommand As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                If String.Compare(baseCommand.Id, position) = 0 Then
                    If before = True Then
                        inserted = _commandList.Insert(i, command.Id, command)
                    Else
                        inserted = _commandList.Insert(i + 1, command.Id, command)
                    End If

                    ' A failed insertion next to a matching plain command ends the search at once.
                    ' A failure inside a condition command lets the scan go on to the next entry.
                    If inserted = False Then
                        Exit Do
                    End If
                End If
            Else
                _log.Error("Insert: There is a command in the list that not is a condition command, neither a baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
            i += 1
        Loop

        Return inserted
    End Function
#End Region

#Region "Remove"
    ''' <summary>
    ''' Depth first: the first command found with this Id, at any depth, is removed. The result is
    ''' False only if no level finds it.
    ''' </summary>
    Friend Function Remove(ByVal commandId As String) As Boolean

        Dim i As Integer = 0

        Do While i < _commandList.Count
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim condCommand As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                If String.Compare(condCommand.Id, commandId) = 0 Then
                    ' The removal is by key, so it takes out the entry stored under commandId,
                    ' which is the matched entry itself.
                    Return _commandList.Remove(commandId)
                ElseIf condCommand.Remove(commandId) = True Then
                    Return True
                End If
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim baseCommand As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                If String.Compare(baseCommand.Id, commandId) = 0 Then
                    Return _commandList.Remove(commandId)
                End If
            Else
                _log.Error("Remove: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
            i += 1
        Loop

        Return False
    End Function
#End Region

#Region "GetBeforeCommandPosition"
    ''' <summary>
    ''' Finds the command that comes just before commandId and puts its Id in positionId. For
    ''' example, with [A, B, C] and commandId "C", positionId becomes "A", then "B", and the result
    ''' is True with "B". If the target is first at this level, positionId keeps the value it came
    ''' in with, so a nested call reports its condition command's Id. subSet is only passed on to
    ''' nested calls.
    ''' </summary>
    Friend Function GetBeforeCommandPosition(ByVal commandId As String, ByRef positionId As String, ByRef subSet As String) As Boolean

        Dim i As Integer = 0

        Do While i < _commandList.Count
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim condCommand As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                If String.Compare(condCommand.Id, commandId) = 0 Then
                    Return True
                Else
                    ' The condition command's Id is stored before searching inside it, and the
                    ' nested call may overwrite positionId with one of its own command Ids.
                    positionId = condCommand.Id
                    If condCommand.GetBeforeCommandPosition(commandId, positionId, subSet) = True Then
                        Return True
                    End If
                End If
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim baseCommand As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                If String.Compare(baseCommand.Id, commandId) = 0 Then
                    Return True
                End If
                ' Set only after the comparison fails, so the matching entry never records itself
                ' as its own predecessor.
                positionId = baseCommand.Id
            Else
                _log.Error("GetBeforeCommandPosition: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
            i += 1
        Loop

        Return False
    End Function
#End Region

#Region "GetCommand"
    ''' <summary>
    ''' Depth-first search in list order. It returns the first command whose Id matches, whether it
    ''' is a condition command or a nested one, or Nothing if none does.
    ''' </summary>
    Friend Function GetCommand(ByVal commandId As String) As BaseCommand

        Dim i As Integer = 0

        Do While i < _commandList.Count
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim condCommand As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                If String.Compare(condCommand.Id, commandId) = 0 Then
                    Return condCommand
                Else
                    Dim tempCommand As BaseCommand
                    tempCommand = condCommand.GetCommand(commandId)

                    If Not tempCommand Is Nothing Then
                        Return tempCommand
                    End If
                End If
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim baseCommand As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                If String.Compare(baseCommand.Id, commandId) = 0 Then
                    Return baseCommand
                End If
            Else
                _log.Error("GetCommand: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
            i += 1
        Loop

        Return Nothing

    End Function
#End Region

#Region "GetCommands"
    ''' <summary>
    ''' Returns only this level's entries, in order, in a new ArrayList. Commands inside condition
    ''' commands are not expanded.
    ''' </summary>
    Friend Function GetCommands() As ArrayList
        Dim commands As New ArrayList
        Dim i As Integer
        For i = 0 To _commandList.Count - 1
            commands.Add(_commandList(i).Value)
        Next i
        Return commands

    End Function
#End Region

#Region "GetListOfVariables"

#Region "GetInjectionOrderNumber"
    ''' <summary>
    ''' Adds to InjectionList and returns it. Each plain command's Id is mapped to an ArrayList of
    ''' the keys from its GetRefereableParts result, or to Nothing if that result is Nothing.
    ''' Condition commands get the list, add their own entries and hand it back, so entries follow
    ''' the depth-first order of the commands.
    ''' </summary>
    Friend Function GetInjectionOrderNumber(ByVal InjectionList As KeyValueList) As KeyValueList

        Dim i As Integer
        Dim _partIDList As KeyValueList = Nothing
        Dim _partlist As ArrayList = Nothing

        For i = 0 To _commandList.Count - 1
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                InjectionList = (CType(_commandList(i).Value, ConditionCommand)).GetInjectionOrderNumber(InjectionList)
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim baseCommand As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                _partIDList = baseCommand.GetRefereableParts()
                If Not _partIDList Is Nothing Then
                    Dim k As Integer
                    _partlist = New ArrayList
                    For k = 0 To _partIDList.Count - 1
                        _partlist.Add(_partIDList(k).Key)
                    Next k
                End If
                ' A return of -1 means the Id is already in the list, and it is raised as a
                ' CollectionException.
                If InjectionList.Add(baseCommand.Id, _partlist) = -1 Then
                    _log.Error("FetchVariables: The key: " & baseCommand.Id & " already exist in the list")
                    Throw New CollectionException(CollectionExceptionType.insertFailed, "Duplicate keys")
                End If
                ' Cleared so that a later command with no referable parts gets Nothing instead of
                ' the previous command's key list.
                _partlist = Nothing
            Else
                _log.Error("GetInjectionOrderNumber: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
        Next i

        Return InjectionList
    End Function
#End Region

#Region "GetFields"
    ''' <summary>
    ''' Every entry is converted with CType and no type test. An entry that is not a BaseCommand
    ''' raises an InvalidCastException here rather than ModelException. Each command's fields are
    ''' concatenated in list order.
    ''' </summary>
    Friend Function GetFields() As FieldDataContainer
        Dim fieldData As New FieldDataContainer
        Dim commandFields As FieldDataContainer
        Dim i As Integer

        For i = 0 To _commandList.Count - 1
            commandFields = (CType(_commandList(i).Value, BaseCommand)).GetFields()
            fieldData.Concatenate(commandFields)
        Next i

        Return fieldData
    End Function
#End Region

#Region "GetAllFields"
    ''' <summary>
    ''' Same walk as GetFields, but it collects each command's GetAllFields result.
    ''' </summary>
    Friend Function GetAllFields() As FieldDataContainer
        Dim fieldData As New FieldDataContainer
        Dim commandFields As FieldDataContainer
        Dim i As Integer

        For i = 0 To _commandList.Count - 1
            commandFields = (CType(_commandList(i).Value, BaseCommand)).GetAllFields()
            fieldData.Concatenate(commandFields)
        Next i

        Return fieldData
    End Function
#End Region

#Region "GetVariables"
    ''' <summary>
    ''' Same walk as GetFields, but it collects each command's GetVariables result.
    ''' </summary>
    Friend Function GetVariables() As FieldDataContainer
        Dim fieldData As New FieldDataContainer
        Dim commandFields As FieldDataContainer
        Dim i As Integer

        For i = 0 To _commandList.Count - 1
            commandFields = (CType(_commandList(i).Value, BaseCommand)).GetVariables()
            fieldData.Concatenate(commandFields)
        Next i

        Return fieldData
    End Function
#End Region

#End Region

#Region "GetListOfCommands"
    ''' <summary>
    ''' Appends one CommandInformation row per entry to listOfcommand, which must already exist. A
    ''' condition command's row comes before the rows its own GetListOfCommands adds. The current
    ''' depth is passed on unchanged, so any change in nesting depth comes from the condition
    ''' command.
    ''' </summary>
    Friend Sub GetListOfCommands(ByRef listOfcommand As ArrayList, ByVal depth As Integer, ByVal subSet As String)

        Dim i As Integer

        For i = 0 To _commandList.Count - 1
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim cCom As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                ' Condition commands are shown by SpecificGuiName. Plain commands are shown by
                ' Name, a space, and NameIdentifier.
                Dim name As String = cCom.SpecificGuiName
                Dim comInfo As New CommandInformation(cCom.Id, cCom.Name, subSet, depth, name, cCom.GetCommandSummary(), cCom.GetCommandDetails())
                listOfcommand.Add(comInfo)
                comInfo = Nothing
                ' Called after the condition's own row is added, so that command's rows directly
                ' follow it.
                cCom.GetListOfCommands(listOfcommand, depth)
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                Dim com As BaseCommand = CType(_commandList(i).Value, BaseCommand)
                Dim name As String = com.Name & " " & com.NameIdentifier
                Dim comInfo As New CommandInformation(com.Id, com.Name, subSet, depth, name, com.GetCommandSummary(), com.GetCommandDetails())
                listOfcommand.Add(comInfo)
                comInfo = Nothing
            Else
                _log.Error("GetListOfCommands: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
        Next i
    End Sub
#End Region

#Region "GetCalculatedSystemData"
    ''' <summary>
    ''' Merges each command's calculated system data values into a new list, in command order, with
    ''' keys converted by CStr. The result of Add is not checked here, unlike in
    ''' GetInjectionOrderNumber, where -1 is treated as a duplicate key.
    ''' </summary>
    Friend Function GetCalculatedSystemData(ByVal variableValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList
        Dim sysValueList As KeyValueList
        Dim tempList As KeyValueList
        Dim i As Integer

        sysValueList = New KeyValueList
        For i = 0 To _commandList.Count - 1
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                tempList = (CType(_commandList(i).Value, ConditionCommand)).GetCalculatedSystemDataValues(variableValues, methodValues)
                Dim j As Integer
                For j = 0 To tempList.Count - 1
                    sysValueList.Add(CStr(tempList.Item(j).Key), tempList.Item(j).Value)
                Next
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                tempList = (CType(_commandList(i).Value, BaseCommand)).GetCalculatedSystemDataValues(variableValues, methodValues)
                ' A plain command may return Nothing, which adds nothing.
                If Not IsNothing(tempList) Then
                    Dim j As Integer
                    For j = 0 To tempList.Count - 1
                        sysValueList.Add(CStr(tempList.Item(j).Key), tempList.Item(j).Value)
                    Next
                End If
            Else
                _log.Error("GetListOfCommands: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
        Next i

        Return sysValueList

    End Function
#End Region

#Region "GetCommandDataForCycle"
    ''' <summary>
    ''' Merges each command's cycle data into one list, with keys converted to String and values
    ''' cast to String. Any command may return Nothing, which adds nothing.
    ''' </summary>
    Friend Function GetCommandDataForCycle(ByVal variableValues As KeyValueList) As KeyValueList

        Dim dataValueList As KeyValueList
        Dim tempList As KeyValueList
        Dim i As Integer

        'to enable reversed keys
        dataValueList = New KeyValueList(True)
        For i = 0 To _commandList.Count - 1
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                tempList = (CType(_commandList(i).Value, ConditionCommand)).GetCommandDataForCycle(variableValues)
                If Not IsNothing(tempList) Then
                    Dim j As Integer
                    For j = 0 To tempList.Count - 1
                        dataValueList.Add(CStr(tempList.Item(j).Key), CType(tempList.Item(j).Value, String))
                    Next
                End If
            ElseIf TypeOf _commandList(i).Value Is BaseCommand Then
                tempList = (CType(_commandList(i).Value, BaseCommand)).GetCommandDataForCycle(variableValues)
                If Not IsNothing(tempList) Then
                    Dim j As Integer
                    For j = 0 To tempList.Count - 1
                        dataValueList.Add(CStr(tempList.Item(j).Key), CType(tempList.Item(j).Value, String))
                    Next
                End If
            Else
                _log.Error("GetListOfCommands: There is a command in the list that does not inherit from baseCommand")
                Throw New ModelException("There is a command in the list that not is a condition command, neither a baseCommand")
            End If
        Next i

        Return dataValueList

    End Function
#End Region

#Region "GetReportPointsInConditionCommand"
    ''' <summary>
    ''' Only condition commands at this level add report points; plain commands add none. For each
    ''' one, its own nested report points come first, then the report points it refers to. Repeats
    ''' are kept, because a plain ArrayList is used.
    ''' </summary>
    Friend Function GetReportPointsInConditionCommand() As ArrayList
        Dim reportPoints As New ArrayList
        Dim i As Integer


        For i = 0 To _commandList.Count - 1
            If TypeOf _commandList(i).Value Is ConditionCommand Then
                Dim conCom As ConditionCommand = CType(_commandList(i).Value, ConditionCommand)
                Dim conComReportPointsList As ArrayList = conCom.GetReportPointsInConditionCommand()
                Dim j As Integer
                If Not conComReportPointsList Is Nothing Then
                    For j = 0 To conComReportPointsList.Count - 1
                        reportPoints.Add(CType(conComReportPointsList(j), String))
                    Next j
                End If
                conComReportPointsList = conCom.GetReferedReportPoints()
                If Not conComReportPointsList Is Nothing Then
                    For j = 0 To conComReportPointsList.Count - 1
                        reportPoints.Add(CType(conComReportPointsList(j), String))
                    Next j
                End If
            End If
        Next i

        Return reportPoints

    End Function
#End Region

#Region "Reset"
    ''' <summary>
    ''' After this the list reference is Nothing, so every other member that reads _commandList
    ''' would raise a NullReferenceException until a new list is assigned.
    ''' </summary>
    Friend Sub Reset()
        _commandList = Nothing
    End Sub
#End Region

#Region "Private Insert"
    ''' <summary>
    ''' Used by the public Insert when position is empty. Inserting at index Count puts the command
    ''' at the end of the list.
    ''' </summary>
    Private Function Insert(ByVal command As BaseCommand) As Boolean

        Dim i As Integer
        'insert next to last makes it a lot faster to build a method, at least for a big one
        i = _commandList.Count
        Return _commandList.Insert(i, command.Id, command)

    End Function
#End Region

End Class
