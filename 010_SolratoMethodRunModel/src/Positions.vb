''' <summary>
''' This class stores a list of positions which used in a method
''' </summary>
Public Class Positions
    ''' <summary>
    ''' Holds the PositionItem objects built by CreatePosition, in insertion order. Keys start as
    ''' "instanceIndex:fieldId" for cycle fields and "Run list:fieldId" for run-list fields. After
    ''' ListOrderedAsEntered they become the running numbers "1", "2" and so on.
    ''' </summary>
    Private _positionlist As Solrato.MethodRun.Util.KeyValueList

#Region " Enums "

    ''' <summary>
    ''' Tells FindPositionItems which container to query again for the fields that belong with a
    ''' position. That is the cycle code's variable fields, the instance's code-between-cycles
    ''' fields, or the run list's method variable fields.
    ''' </summary>
    Private Enum variableMember
        memberOfCycleCode
        memberOfCycleInstance
        memberOfCycleRunList
    End Enum

#End Region

#Region " CONSTRUCTOR "

    ''' <summary>
    ''' The list starts empty. Items only arrive through AddNewPositionItem, which CreatePosition
    ''' calls.
    ''' </summary>
    Friend Sub New()
        _positionlist = New Solrato.MethodRun.Util.KeyValueList()
    End Sub

#End Region

#Region " PUBLIC METHOD "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method will add a position item to the list
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Sub AddNewPositionItem(ByVal key As String, ByVal value As PositionItem)
        ' The key must be unique in practice, because later lookups on this list go by index
        ' rather than by key.
        _positionlist.Add(key, value)
    End Sub

    ''' <summary>
    ''' This method creates the position items of all cycle instances and of the run list
    ''' </summary>
    Friend Sub CreatePosition(ByVal method As CycleRunList, ByVal asEnteredOrder As Boolean)
        ' These locals are reused for every field in every pass. FindPositionItems fills most of
        ' them through ByRef parameters before each PositionItem is built, so one field's values
        ' are never read for another field.
        Dim tmpCycleInstanceList As ArrayList = Nothing
        Dim tmpCycleInstance As CycleInstance = Nothing
        Dim tmpCycleVariables As Util.KeyValueList
        Dim tmpCodeBetweenCyclesVariables As Util.KeyValueList
        Dim tmpRunListVariables As Util.KeyValueList = Nothing
        Dim tmpCycleCode As CycleCode = Nothing
        Dim tmpContainer As FieldDataContainer
        Dim tmpDataClassifierBase As DataClassifierBase
        Dim tmpPositionFieldId As String = Nothing
        Dim tmpPosition As String = Nothing
        Dim tmpSolutionFieldId As String = Nothing
        Dim tmpVolume As Integer
        Dim tmpOverfill As Integer
        Dim tmpMixVialVolume As Integer
        Dim tmpMixVialOverfill As Integer
        Dim tmpConcentration As String = Nothing
        Dim tmpDilution As String = Nothing
        Dim tmpMoleculeWeight As String = Nothing
        Dim tmpPositionItem As PositionItem
        Dim tmpSolution As String = Nothing
        Dim tmpCycleInstanceNumber As Integer
        Dim tmpCycleId As String = Nothing
        Dim tmpBlockId As String = Nothing
        Dim tmpBlockType As String = Nothing
        Dim tmpSolutionType As Model.SolutionType
        Dim tmpSolutionNameForRackEditor As String = Nothing
        Dim positionSolutionNamesList As Util.KeyValueList
        Dim tmpGroupId As Integer
        Dim tmpCommandId As String = Nothing
        Dim tmporginalCycleInstanceNumber As Integer
        Dim modelFields As Util.KeyValueList
        Dim userDefinedColumns As Util.KeyValueList = Nothing

        ' Add positions for all cycle instance
        tmpCycleInstanceList = method.cycleInstanceList
        ' The loop index, not OriginalInstanceNumber, is stored as the item's cycleInstanceNumber.
        ' The Update methods later use it to index method.cycleInstanceList, so that list must
        ' keep its order between CreatePosition and those calls.
        For i As Integer = 0 To tmpCycleInstanceList.Count - 1
            tmpCycleInstanceNumber = i
            tmpCycleInstance = CType(tmpCycleInstanceList(i), CycleInstance)
            ' The same list entry is cast a second time to get the CycleCode this instance refers
            ' to. That code supplies the cycle id and the field definitions.
            tmpCycleCode = CType(tmpCycleInstanceList(i), CycleInstance).cycleCodeReference
            tmpCycleId = tmpCycleCode.cycleId
            tmporginalCycleInstanceNumber = tmpCycleInstance.OriginalInstanceNumber
            tmpBlockId = tmpCycleInstance.blockId

            ' The block type comes from the block adapter registered with MethodManager for this
            ' instance's block id. It is copied into every position item of the instance.
            tmpBlockType = MethodManager.Instance.FetchBlockAdapter(tmpBlockId).BlockType

            ' Cycle-code fields get their variable values from the instance's variableList.
            ' Code-between-cycles fields use their own value list, so each pass passes the
            ' matching list to FindPositionItems.
            tmpCycleVariables = tmpCycleInstance.variableList
            tmpCodeBetweenCyclesVariables = tmpCycleInstance.codeBetweenCyclesVariables
            tmpRunListVariables = method.methodVariableValues
            ' The field definitions live on the shared CycleCode, while the values live on the
            ' instance. As a result, every instance of the same cycle code yields the same set of
            ' position fields.
            tmpContainer = tmpCycleCode.variableFields

            'check if variableFields has PositionValue
            modelFields = tmpContainer.CreateFieldList()

            'Get positions of the CycleCode
            'If the fielddata has positon value then create the position object 
            'so we can populate it later.
            positionSolutionNamesList = tmpCycleInstance.PositionSolutionNamesList

            ' Each field whose value is a PositionValue produces exactly one PositionItem. All
            ' other fields are only read indirectly, as the solution or companion fields of a
            ' position.
            For j As Integer = 0 To modelFields.Count - 1
                tmpDataClassifierBase = CType(modelFields.Item(j).Value, DataClassifierBase)
                ' Skips any field whose value is not a PositionValue, so volume, solution and
                ' similar fields do not become items of their own.
                If Not TypeOf (tmpDataClassifierBase.Value) Is PositionValue = True Then
                    Continue For
                End If
                ' memberOfCycleCode makes FindPositionItems take the companion fields from
                ' cycleCode.variableFields. Values are resolved against the instance's
                ' variableList.
                FindPositionItems(modelFields, tmpDataClassifierBase, tmpCycleInstance, tmpPositionFieldId, positionSolutionNamesList, tmpSolutionNameForRackEditor, tmpPosition, tmpCycleVariables, tmpSolutionFieldId, tmpContainer, tmpSolution, tmpSolutionType, tmpCycleCode, tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpConcentration, tmpDilution, tmpMoleculeWeight, variableMember.memberOfCycleCode, method, tmpGroupId, tmpCommandId, userDefinedColumns)
                tmpPositionItem = New PositionItem(tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpSolution, tmpConcentration, tmpDilution, tmpMoleculeWeight, tmpPosition, tmpPositionFieldId, tmpCycleInstanceNumber, tmpBlockType, tmpSolutionType, tmpBlockId, tmpCycleId, tmpSolutionNameForRackEditor, tmpGroupId, tmpCommandId, tmporginalCycleInstanceNumber, userDefinedColumns)
                ' For example, instance index 2 with field id "P1" is stored under the key "2:P1".
                Me.AddNewPositionItem(CStr(tmpCycleInstanceNumber) & ":" & tmpDataClassifierBase.Id, tmpPositionItem)
            Next
            'Now check if the Codebetween cycles field has value.
            tmpContainer = tmpCycleInstance.codeBetweenCyclesFields
            ' Instances without code-between-cycles fields have nothing more to add. This Continue
            ' For moves on to the next cycle instance.
            If tmpContainer Is Nothing Then
                Continue For
            End If
            modelFields = tmpContainer.CreateFieldList()
            For j As Integer = 0 To modelFields.Count - 1
                tmpDataClassifierBase = CType(modelFields.Item(j).Value, DataClassifierBase)
                If Not TypeOf (tmpDataClassifierBase.Value) Is PositionValue = True Then
                    Continue For
                End If
                ' The same extraction runs again, this time against the code-between-cycles fields
                ' and their own variable values. memberOfCycleInstance makes the companion-field
                ' lookup use the instance's container.
                FindPositionItems(modelFields, tmpDataClassifierBase, tmpCycleInstance, tmpPositionFieldId, positionSolutionNamesList, tmpSolutionNameForRackEditor, tmpPosition, tmpCodeBetweenCyclesVariables, tmpSolutionFieldId, tmpContainer, tmpSolution, tmpSolutionType, tmpCycleCode, tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpConcentration, tmpDilution, tmpMoleculeWeight, variableMember.memberOfCycleInstance, method, tmpGroupId, tmpCommandId, userDefinedColumns)
                tmpPositionItem = New PositionItem(tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpSolution, tmpConcentration, tmpDilution, tmpMoleculeWeight, tmpPosition, tmpPositionFieldId, tmpCycleInstanceNumber, tmpBlockType, tmpSolutionType, tmpBlockId, tmpCycleId, tmpSolutionNameForRackEditor, tmpGroupId, tmpCommandId, tmporginalCycleInstanceNumber, userDefinedColumns)
                ' These items share the "instanceIndex:fieldId" key form with the cycle-code items
                ' of the same instance.
                Me.AddNewPositionItem(CStr(tmpCycleInstanceNumber) & ":" & tmpDataClassifierBase.Id, tmpPositionItem)
            Next
        Next

        'Check if the Runlist variables has positionvalues
        tmpContainer = method.methodVariableFields
        ' Run-list positions take their rack-editor solution names and their values from the
        ' method itself, not from any cycle instance.
        positionSolutionNamesList = method.PositionSolutionNamesList
        tmpRunListVariables = method.methodVariableValues
        If Not tmpContainer Is Nothing Then
            modelFields = tmpContainer.CreateFieldList()
            For j As Integer = 0 To modelFields.Count - 1
                tmpDataClassifierBase = CType(modelFields.Item(j).Value, DataClassifierBase)
                If Not TypeOf (tmpDataClassifierBase.Value) Is PositionValue = True Then
                    Continue For
                End If
                ' tmpCycleInstance and tmpCycleCode still hold the last instance processed by the
                ' loop above, or Nothing if there were none. FindPositionItems uses
                ' cycleCodeItem.cycleId to look up command names for concentration, dilution and
                ' similar columns.
                FindPositionItems(modelFields, tmpDataClassifierBase, tmpCycleInstance, tmpPositionFieldId, positionSolutionNamesList, tmpSolutionNameForRackEditor, tmpPosition, tmpRunListVariables, tmpSolutionFieldId, tmpContainer, tmpSolution, tmpSolutionType, tmpCycleCode, tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpConcentration, tmpDilution, tmpMoleculeWeight, variableMember.memberOfCycleRunList, method, tmpGroupId, tmpCommandId, userDefinedColumns)
                ' An instance number of -1, and "RunList" as block type, block id and cycle id,
                ' mark a run-list item. The Update methods route any item with a negative instance
                ' number to the method instead of to a cycle instance.
                tmpPositionItem = New PositionItem(tmpVolume, tmpOverfill, tmpMixVialVolume, tmpMixVialOverfill, tmpSolution, tmpConcentration, tmpDilution, tmpMoleculeWeight, tmpPosition, tmpPositionFieldId, -1, "RunList", tmpSolutionType, "RunList", "RunList", tmpSolutionNameForRackEditor, tmpGroupId, tmpCommandId, -1, userDefinedColumns)
                'strip out runlist header
                Me.AddNewPositionItem("Run list:" & tmpDataClassifierBase.Id, tmpPositionItem)
            Next
        End If

        ' Reordering is optional. Without it the list keeps creation order: all instances in list
        ' order, each with its cycle-code positions first, then its code-between-cycles positions,
        ' then the run-list positions.
        If asEnteredOrder = True Then
            ListOrderedAsEntered()
        End If
    End Sub

    ''' <summary>
    ''' Copies each item's solutionNameForRackEditor back to its owner, keyed by the position field
    ''' id. This lets a later CreatePosition read the names again through PositionSolutionNamesList.
    ''' </summary>
    Friend Sub UpdateCycleInstancesWithSolutionNames(ByVal method As CycleRunList)

        Dim position As PositionItem = Nothing
        Dim tmpCycleInstanceList As ArrayList = method.cycleInstanceList

        'reset the PositionSolutionNamesList in all CycleInstance and CycleInstance
        For i As Integer = 0 To tmpCycleInstanceList.Count - 1
            ' Every owner's name list is cleared first, so names for positions that no longer
            ' exist do not survive. Only names present in this list are added back.
            CType(tmpCycleInstanceList(i), CycleInstance).ResetPositionSolutionNamesList()
        Next

        method.ResetPositionSolutionNamesList()

        'Iterate through each position value in the positions list and if the 
        'Positon coorrosponds to a cycle instance load the updated value for the solutionnameforrackeditor
        For i As Integer = 0 To _positionlist.Count - 1
            position = CType(_positionlist.Item(i).Value, PositionItem)
            ' A non-negative instance number is an index into cycleInstanceList as it was when
            ' CreatePosition ran. A value of -1 means a run-list position.
            If position.cycleInstanceNumber > -1 Then
                CType(tmpCycleInstanceList(position.cycleInstanceNumber), CycleInstance).AddPositionSolutionsNames(position.positionField, position.solutionNameForRackEditor)
            Else
                method.AddPositionSolutionsNames(position.positionField, position.solutionNameForRackEditor)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes each item's current position value back into the owning cycle instance or into the
    ''' method, keyed by the position field id. It also marks cycles that must be skipped.
    ''' </summary>
    Friend Sub UpdateCycleInstancesWithPosition(ByVal method As CycleRunList)

        Dim position As PositionItem = Nothing
        Dim tmpCycleInstanceList As ArrayList = method.cycleInstanceList
        Dim tmpCycleInstance As CycleInstance = Nothing

        'Iterate through each position value in the positions list and if the 
        'Positon coorrosponds to a cycle instance load the updated value for the position
        For i As Integer = 0 To _positionlist.Count - 1
            position = CType(_positionlist.Item(i).Value, PositionItem)
            If position.cycleInstanceNumber > -1 Then
                tmpCycleInstance = CType(tmpCycleInstanceList(position.cycleInstanceNumber), CycleInstance)
                ' The instance receives the position under the same field id that CreatePosition
                ' read it from.
                tmpCycleInstance.UpdateWithPositions(position.positionField, position.position)
                ' A skip flag on any one position of an instance is enough to stop that cycle from
                ' running. This method only ever sets DoNotRunCycle to True and never clears it.
                If position.SkipCycleUsingThisPosition Then
                    tmpCycleInstance.DoNotRunCycle = True
                End If
            Else
                ' Run-list positions have no cycle instance, so their values go to the method's
                ' own variable store.
                method.UpdateWithPositions(position.positionField, position.position)
            End If
        Next

    End Sub

    ''' <summary>
    ''' This method return the size of the list
    ''' </summary>
    Public Function Count() As Integer
        ' The count is read through to the underlying list, so it reflects any reordering done by
        ' ListOrderedAsEntered.
        Return _positionlist.Count
    End Function

    ''' <summary>
    ''' This method return the positionItem object based on the index value.
    ''' </summary>
    Public Function GetPositionItem(ByVal index As Integer) As PositionItem
        ' The index is a position in the current order, not a key. After ListOrderedAsEntered,
        ' index 0 is the first item of the first block in the reordered list.
        Return CType(_positionlist.Item(index).Value, PositionItem)
    End Function

#End Region

#Region " PRIVATE METHOD "

    ''' <summary>
    ''' This method will find all the position values within the fieldList 
    ''' and load all other assocaited command values related to each position command.
    ''' </summary>
    Private Shared Sub FindPositionItems(ByVal fieldList As Util.KeyValueList, ByVal fieldSystemData As DataClassifierBase, ByVal cycleInstanceItem As CycleInstance, ByRef positionFieldId As String, ByVal positionSolutionNames As Util.KeyValueList, ByRef rackEditorSolutionName As String, ByRef position As String, ByVal variableList As Util.KeyValueList, ByRef solutionFieldId As String, ByVal container As FieldDataContainer, ByRef solution As String, ByRef solutionTypeValue As Model.SolutionType, ByVal cycleCodeItem As CycleCode, ByRef volume As Integer, ByRef overfill As Integer, ByRef mixVialVolume As Integer, ByRef mixVialOverfill As Integer, ByRef concentration As String, ByRef dilution As String, ByRef moleculeWeight As String, ByVal variableMemberOf As variableMember, ByVal method As CycleRunList, ByRef groupId As Integer, ByRef commandId As String, ByRef userDefinedColumns As Util.KeyValueList)
        ' Every result is returned through ByRef parameters. The caller passes the same variables
        ' for each field and builds a PositionItem from them right after this call.
        Dim tmpFieldList As Util.KeyValueList = Nothing
        Dim rangeMarker As String
        Dim commandName As String

        ' A new column list is created on each call, so every PositionItem gets its own set of
        ' user-defined columns.
        userDefinedColumns = New Util.KeyValueList()
        positionFieldId = fieldSystemData.Id
        ' The owner id identifies the command that defines the position. It is used below to find
        ' that command's companion fields and its display name.
        commandId = fieldSystemData.DynamicDataDescriptor.OwnerId
        groupId = fieldSystemData.DynamicDataDescriptor.GroupId

        ' When no name list exists the rack-editor name is an empty string. When one exists, the
        ' name is looked up under the position field id.
        If Not positionSolutionNames Is Nothing Then
            rackEditorSolutionName = CStr(positionSolutionNames.ItemValue(positionFieldId))
        Else
            rackEditorSolutionName = ""
        End If
        ' The position value is always read from the variable list, whether or not the position
        ' field itself is marked as variable.
        position = CStr(variableList.ItemValue(positionFieldId))
        ' The position field's DependsOn holds the id of its solution field. That field must be
        ' present in the same fieldList, or the lookups below have nothing to cast.
        solutionFieldId = fieldSystemData.DynamicDataDescriptor.DependsOn
        ' A variable solution takes its value from the variable list. A fixed one takes the text
        ' of the field's own value.
        If CType(fieldList.ItemValue(solutionFieldId), DataClassifierBase).IsVariable = True Then
            solution = CStr(variableList.ItemValue(solutionFieldId))
        Else
            solution = CType(fieldList.ItemValue(solutionFieldId), DataClassifierBase).Value.ToString()
        End If
        ' The solution type is written to the ByRef output before the type check below, so it is
        ' already set if the check throws.
        solutionTypeValue = CType(fieldList.ItemValue(solutionFieldId), DataClassifierBase).DynamicDataDescriptor.Solution
        ' Only a field of type Solution is accepted as the solution of a position.
        If CType(fieldList.ItemValue(solutionFieldId), DataClassifierBase).DynamicDataDescriptor.TypeOfData <> DynamicDataType.Solution Then
            ' Any position whose DependsOn points to a non-Solution field stops the whole
            ' CreatePosition call with a ModelException. No item is added for it.
            Throw New ModelException("The position does not reference to a valid solution!")
        End If

        ' Selects the container that matches the field list being scanned. The companion fields
        ' are then requested using the owning command id and the solution field id.
        If variableMemberOf = variableMember.memberOfCycleCode Then
            tmpFieldList = cycleCodeItem.variableFields.CreateFieldList(fieldSystemData.DynamicDataDescriptor.OwnerId, solutionFieldId)
        ElseIf variableMemberOf = variableMember.memberOfCycleInstance Then
            tmpFieldList = cycleInstanceItem.codeBetweenCyclesFields.CreateFieldList(fieldSystemData.DynamicDataDescriptor.OwnerId, solutionFieldId)
        ElseIf variableMemberOf = variableMember.memberOfCycleRunList Then
            tmpFieldList = method.methodVariableFields.CreateFieldList(fieldSystemData.DynamicDataDescriptor.OwnerId, solutionFieldId)
        End If

        ' Assigning Nothing to an Integer gives 0. A position without volume, overfill or mix-vial
        ' fields therefore gets 0 for them, and the text outputs get empty strings.
        volume = Nothing
        overfill = Nothing
        mixVialVolume = Nothing
        mixVialOverfill = Nothing
        concentration = ""
        dilution = ""
        moleculeWeight = ""

        ' Each companion field is sorted by its TypeOfData. If two fields share a type, the later
        ' one overwrites the earlier one for the scalar outputs, but both still add columns.
        For i As Integer = 0 To tmpFieldList.Count - 1
            If CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.Volume Then
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    ' A variable value is stored as text and converted with CInt. "250" becomes
                    ' 250, and "12.5" becomes 12 by VB's round-to-even rule. Non-numeric text
                    ' throws an InvalidCastException.
                    volume = CInt(CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    ' A fixed value goes through its ToString text before CInt, so the same
                    ' conversion rules apply as for variables.
                    volume = CInt(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.MixVialVolume Then
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    mixVialVolume = CInt(CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    mixVialVolume = CInt(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.MixVialOverfill Then
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    mixVialOverfill = CInt(CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    mixVialOverfill = CInt(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.Overfill Then
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    overfill = CInt(CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    overfill = CInt(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.Concentration Then
                ' Range values get a "#" at the start of their column name. Single values get no
                ' marker, so the same column text can appear with or without it.
                If TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is FloatRangeValue Then
                    rangeMarker = "#"
                ElseIf TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is IntegerRangeValue Then
                    rangeMarker = "#"
                Else
                    rangeMarker = ""
                End If
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    ' The concentration shown on the item is the raw value, a space, and the
                    ' configured ConcentrationUnit. The column value added below stays without the
                    ' unit.
                    concentration = CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)) & " " & MethodManager.Instance.MethodSettingsItem.ConcentrationUnit
                    ' The command name comes from the cycle adapter of cycleCodeItem's cycle,
                    ' using the field's owner id. The cast to FieldData means these companion
                    ' fields must be FieldData for OwnerUiText and UiText to be read.
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    ' The column key is marker, OwnerUiText, command name, UiText and the unit in
                    ' brackets, joined by spaces. For example, "#", "Step", "Add", "Conc" with
                    ' unit "mM" gives "#Step Add Conc (mM)".
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText & " (" & MethodManager.Instance.MethodSettingsItem.ConcentrationUnit & ")", CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    concentration = CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString() & " " & MethodManager.Instance.MethodSettingsItem.ConcentrationUnit
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText & " (" & MethodManager.Instance.MethodSettingsItem.ConcentrationUnit & ")", CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.Dilution Then
                If TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is FloatRangeValue Then
                    rangeMarker = "#"
                ElseIf TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is IntegerRangeValue Then
                    rangeMarker = "#"
                Else
                    rangeMarker = ""
                End If
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    ' Dilution gets no unit, either on the item or in its column name.
                    dilution = CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id))
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    ' The key has the same shape as the concentration column but without the
                    ' bracketed unit, for example "Step Add Dil".
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText, CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    dilution = CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString()
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText, CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.MoleculeWeight Then
                If TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is FloatRangeValue Then
                    rangeMarker = "#"
                ElseIf TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is IntegerRangeValue Then
                    rangeMarker = "#"
                Else
                    rangeMarker = ""
                End If
                If CType(tmpFieldList.Item(i).Value, DataClassifierBase).IsVariable = True Then
                    ' Molecule weight follows the concentration pattern but uses
                    ' MoleculeWeightUnit for both the item text and the column suffix.
                    moleculeWeight = CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)) & " " & MethodManager.Instance.MethodSettingsItem.MoleculeWeightUnit
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText & " (" & MethodManager.Instance.MethodSettingsItem.MoleculeWeightUnit & ")", CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
                Else
                    moleculeWeight = CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString() & " " & MethodManager.Instance.MethodSettingsItem.MoleculeWeightUnit
                    commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                    userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText & " (" & MethodManager.Instance.MethodSettingsItem.MoleculeWeightUnit & ")", CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value.ToString())
                End If
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.GenericConcentration Then
                If TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is FloatRangeValue Then
                    rangeMarker = "#"
                ElseIf TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is IntegerRangeValue Then
                    rangeMarker = "#"
                Else
                    rangeMarker = ""
                End If

                ' A generic concentration adds only a column, with the concentration unit in its
                ' name. Its value is always read from the variable list, whatever IsVariable says.
                commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText & " (" & MethodManager.Instance.MethodSettingsItem.ConcentrationUnit & ")", CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))
            ElseIf CType(tmpFieldList.Item(i).Value, DataClassifierBase).DynamicDataDescriptor.TypeOfData = DynamicDataType.UserDefinedColumn Then
                If TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is FloatRangeValue Then
                    rangeMarker = "#"
                ElseIf TypeOf CType(tmpFieldList.Item(i).Value, DataClassifierBase).Value Is IntegerRangeValue Then
                    rangeMarker = "#"
                Else
                    rangeMarker = ""
                End If

                ' A user-defined column, like a generic concentration, only adds a column and
                ' reads its value from the variable list. Its name carries no unit.
                commandName = MethodManager.Instance.FetchCycleAdapter(cycleCodeItem.cycleId).GetCommand((CType(tmpFieldList.Item(i).Value, FieldData).DynamicDataDescriptor.OwnerId)).NameIdentifier.ToString()
                userDefinedColumns.Add(rangeMarker & CType(tmpFieldList.Item(i).Value, FieldData).OwnerUiText & " " & commandName & " " & CType(tmpFieldList.Item(i).Value, FieldData).UiText, CStr(variableList.ItemValue(CType(tmpFieldList.Item(i).Value, DataClassifierBase).Id)))

            End If
        Next

    End Sub

    ''' <summary>
    ''' This method lists all the position as the rows were ordered in creation of the method
    ''' </summary>
    Private Sub ListOrderedAsEntered()

        ' Blocks keep the order in which their first position appears in the current list.
        ' Run-list items share block id "RunList" and so form one group of their own.
        Dim listBlocksOfPositions As New Util.KeyValueList() ' Sublists of positions organised together by blockid
        Dim tmpSublist As ArrayList ' Each sublist contains positions listed as entered but split up into a different list for each block
        Dim tmpPositionItem As PositionItem
        Dim tmpOrderedPositionList As Util.KeyValueList

        Dim sortList As Util.KeyValueList = New Util.KeyValueList() ' Final list with all positions sorted by blockid and ordered as enteredinto the grid
        Dim inserted As Boolean

        ' Create a lists for all positions in a block with the same blockid
        For i As Integer = 0 To _positionlist.Count - 1
            tmpPositionItem = CType(_positionlist.Item(i).Value, PositionItem)
            ' The first position seen for a block id starts a new sublist. Later positions of that
            ' block are added to the end of that sublist.
            If listBlocksOfPositions.IndexOf(tmpPositionItem.BlockId) < 0 Then
                tmpSublist = New ArrayList
                tmpSublist.Add(tmpPositionItem)
                listBlocksOfPositions.Add(tmpPositionItem.BlockId, tmpSublist)
            Else
                CType(listBlocksOfPositions.ItemValue(tmpPositionItem.BlockId), ArrayList).Add(tmpPositionItem)
            End If
        Next

        ' Now Sort each list in order as entered
        For i As Integer = 0 To listBlocksOfPositions.Count - 1
            tmpSublist = CType(listBlocksOfPositions.Item(i).Value, ArrayList)
            ' Within one block, items are kept sorted by OriginalInstanceNumber. The key is that
            ' number as text.
            tmpOrderedPositionList = New Util.KeyValueList(True)
            For j As Integer = 0 To tmpSublist.Count - 1
                tmpPositionItem = CType(tmpSublist(j), PositionItem)
                If tmpOrderedPositionList.Count > 0 Then
                    inserted = False
                    For k As Integer = 0 To tmpOrderedPositionList.Count - 1
                        ' The key text is converted back to Integer for the comparison. A new item
                        ' goes in front of the first strictly larger key, so equal numbers keep
                        ' their arrival order.
                        If tmpPositionItem.OriginalInstanceNumber < CType(tmpOrderedPositionList.Item(k).Key, Integer) Then
                            ' Worked example: arrivals 3, 1, 3, 2 give [3], then [1,3], then
                            ' [1,3,3] (the second 3 is appended), then [1,2,3,3] (2 goes before
                            ' the first 3).
                            tmpOrderedPositionList.Insert(k, CStr(tmpPositionItem.OriginalInstanceNumber), tmpPositionItem)
                            inserted = True
                            Exit For
                        End If
                    Next k
                    ' An item whose number is not below any existing key belongs at the end.
                    If Not inserted Then
                        tmpOrderedPositionList.Add(CStr(tmpPositionItem.OriginalInstanceNumber), tmpPositionItem)
                    End If
                Else
                    tmpOrderedPositionList.Add(CStr(tmpPositionItem.OriginalInstanceNumber), tmpPositionItem)
                End If
            Next j
            'concatenate all the lists together to give the ordered positions list.
            For l As Integer = 0 To tmpOrderedPositionList.Count - 1
                ' Blocks are appended one after another. Keys are renumbered "1", "2" and so on,
                ' so the earlier "instanceIndex:fieldId" keys are gone after reordering.
                sortList.Add(CStr(sortList.Count + 1), tmpOrderedPositionList.Item(l).Value)
            Next
        Next i
        ' The whole list is replaced. The Update methods still work afterwards because each item
        ' carries its own cycleInstanceNumber.
        _positionlist = sortList
    End Sub

#End Region

End Class
