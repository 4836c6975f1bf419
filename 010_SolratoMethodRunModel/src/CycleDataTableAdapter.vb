Option Strict On
Option Explicit On

Imports System
Imports Solrato.MethodRun.Util


#Region " CycleDataTableAdapter "
''' <summary>
'''   Adapter for one cycle data table. The adapter will not preserve cycle
'''   data in the cycle data table as strongly as ExcelAdapter in the
'''   actual cycle data table. This is only a 
'''   a view of a cycle data table, and you should look at this as a cut through
'''   the data file.
'''   Referenced to a field, it will retrieve it, but it can not retrieve
'''   a field reference to another field without storing its context.<p></p>
'''   
'''   If an Adapter is referenced to a table row, it will no longer function properly if
'''   row changes. It also works the same way when it is referenced to
'''   a table column.   
''' </summary>
''' <remarks></remarks>
Public Class CycleDataTableAdapter

    Private _cycleDataTable As CycleDataTable

    ''' <summary>
    ''' The adapter keeps the given table itself, not a copy. Edits made through it change that
    ''' table, and later changes to the table show through it. Every member dereferences it, so the
    ''' table must not be Nothing.
    ''' </summary>
    Friend Sub New(ByVal cycleDataTableItem As CycleDataTable)
        _cycleDataTable = cycleDataTableItem
    End Sub


    ''' <summary>
    '''   Returns the Id of the current cycle data table.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property CycleId() As String
        Get
            Return _cycleDataTable.CycleId
        End Get
    End Property


    ''' <summary>
    '''   All variable cells in the data file will be removed from the
    '''   cycle data table. That means that all items inside the variable
    '''   cells will be removed, but the structure of the file will remain
    '''   the same. This means all cells will still be there but they will
    '''   be empty cells.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAllVariableValues()
        _cycleDataTable.ClearVariableValues()
    End Sub

    ''' <summary>
    '''    Updates the value of a field in the variable cell that this field is connected to.
    ''' </summary>
    ''' <param name="row">Row number of the variable cell values.</param>
    ''' <param name="fieldId">Id of the field.</param>
    ''' <param name="value">Valid value of the variable.</param>
    ''' <remarks></remarks>
    Public Sub UpdateVariableValue(ByVal row As Integer, ByVal fieldId As String, ByVal value As Object)
        _cycleDataTable.UpdateVariableValue(row, fieldId, value)
    End Sub

    ''' <summary>
    ''' Returns the value of the field that is connected to a variable cell
    ''' at the specified row, if it exists. If fieldId can not be found in the
    ''' CycleDataTable, then the function will generate an exception.
    ''' </summary>
    ''' <param name="fieldId">Id of the field.</param>
    ''' <param name="row">Indicates row number in the variable cell list.</param>
    ''' <returns>Value of the variable.</returns>
    ''' <remarks></remarks>
    Public Function GetVariableValue(ByVal fieldId As String, ByVal row As Integer) As Object
        ' The argument order here is field id then row, the reverse of UpdateVariableValue. Both
        ' pass their arguments through unchanged, so swapping them compiles but addresses the
        ' wrong cell.
        Return _cycleDataTable.GetVariableValue(fieldId, row)
    End Function

    ''' <summary>
    ''' Returns all variable values that are refering to the field as
    ''' an ArrayList. 
    ''' </summary>
    ''' <param name="fieldId">Id of the variable.</param>
    ''' <returns>ArrayList of values</returns>
    ''' <remarks></remarks>
    Public Function GetVariableValues(ByVal fieldId As String) As ArrayList
        Return _cycleDataTable.GetVariableValues(fieldId)
    End Function

    ''' <summary>
    ''' Returns an ArrayList with the commands that exist in the current cycle data table.
    ''' </summary>
    ''' <returns>ArrayList of command Ids in correct command order.</returns>
    ''' <remarks></remarks>
    Public Function GetCommandList() As ArrayList
        ' ArrayList.Clone makes a shallow copy. Callers may add, remove or reorder entries in the
        ' returned list without changing the table's command order.
        Return CType(_cycleDataTable.Fields.OrderedCommandIdList.Clone, ArrayList)
    End Function

    ''' <summary>
    ''' Returns the field object for the fieldId specified as input.
    ''' The field object is a reference to the original field object. If
    ''' one of its value changes, its changes are reflected in the original
    ''' object (the object in the cycle data file). If you change its Id, or for any
    ''' other reason re-connects the object internally, the object will no longer
    ''' be connected to the original object.
    ''' Get field return a copy of the original object. This means that once the object
    ''' is acquired, it will not be updated if the value in the cycle data file is
    ''' changed. 
    ''' </summary>
    ''' <param name="fieldId">Id of requested field</param>
    ''' <returns>FieldData object</returns>
    ''' <remarks></remarks>
    Public Function GetField(ByVal fieldId As String) As FieldData
        ' A complete field list is built on every call just to look up one id. Calling this in a
        ' loop over many fields builds the list once per field.
        Dim field As DataClassifierBase = CType(CreateFields.ItemValue(fieldId), DataClassifierBase)
        Try
            Return CType(field, FieldData)
        Catch ex As InvalidCastException
            Throw New ModelException("Retrieved field is not of type FieldData object. FieldId=" & fieldId & " Type=" & field.GetType.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns all the fields and field values that exists in a cycle data table.
    ''' The field values are references to the original field values and the changes
    ''' that are done in the KeyValueList object are reflected in the cycle data table.
    ''' By deleting a key or a value, only the KeyValueList object is reflecting this
    ''' behaviour.
    ''' </summary>
    ''' <returns>KeyValueList holding fields and field values.</returns>
    ''' <remarks>KeyValueList object is cloned before returning.</remarks>
    Public Function CreateFields() As KeyValueList
        Return _cycleDataTable.Fields.CreateFieldList
    End Function

    ''' <summary>
    ''' Same CreateFields but in the form of a Hashtable.<p></p>
    ''' This is the method that should be used instead of CreateFields, however,
    ''' to keep backwards compatibility, this new method is created.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateFieldsTable() As Hashtable
        ' A Hashtable keeps no order, so use CreateFields where the order of fields matters.
        Return _cycleDataTable.Fields.CreateFieldHashTable
    End Function

    ''' <summary>
    ''' Returns a list of the fields and values connected to the command.
    ''' </summary>
    ''' <param name="commandId">Id of the internal group</param>
    ''' <returns>KeyValueList of field objects</returns>
    ''' <remarks>
    ''' Returns a list of the fields and values connected to the command.<p></p>
    ''' Undefined, not implemented yet. Dependent upon the tree data for fields.<p></p>
    ''' This method is not implemented yet. When implemented, a clone of the
    ''' list will be used to avoid changing values without reflecting it in the
    ''' actual cycle data file.
    ''' </remarks>
    Public Shared Function GetFields(ByVal commandId As String) As KeyValueList
        Throw New ModelException("'GetFields(commandId As String) As KeyValueList' is not implemented yet!")
    End Function

    ''' <summary>
    '''  Returns a list of the fields and values connected to the command.
    ''' </summary>
    ''' <param name="commandId">Id of the Command</param>
    ''' <param name="internalGroupId">IGnumber of the internal group</param>
    ''' <returns>KeyValueList of field objects</returns>
    ''' <remarks>
    ''' Undefined, not implemented yet. Dependent upon the tree data for fields.<p></p>
    ''' This method is not implemented yet. When implemented, a clone of the
    ''' list will be used to avoid changing values without reflecting it in the
    ''' actual cycle data file.
    ''' </remarks>
    Public Shared Function GetFields(ByVal commandId As String, ByVal internalGroupId As Integer) As KeyValueList
        Throw New ModelException("'GetFields(commandId As String, internalGroupdId As Integer) As KeyValueList' is not implemented yet!")
    End Function

#Region " Get field Trees "

    ''' <summary>
    ''' Returns fields in a Binary Tree. 
    ''' The fields are structured in three&nbsp;levels:
    ''' <list type="bullet">
    ''' <item>
    ''' First level is the command Id.
    ''' </item>
    ''' <item>
    ''' Second level is the internal groups in the command.
    ''' </item>
    ''' <item>
    ''' Third level is the fields in the command and group.
    ''' </item>
    ''' </list>
    ''' </summary>
    ''' <returns>BTree of fields.</returns>
    ''' <remarks></remarks>
    Private Function GetFieldsAsTree() As BTree
        Dim getFieldsResult As New BTree
        Dim cmdId, groupId As String
        Dim groupNode As BTreeNode
        Dim commandNode As BTreeNode
        Dim fieldNode As BTreeNode
        Dim groupIdList As ArrayList
        Dim commandFields As KeyValueList
        With _cycleDataTable.Fields
            ' Commands are visited from the last index of OrderedCommandIdList to the first, and
            ' groups and fields the same way below. Nodes are therefore inserted in reverse of
            ' list order, and reversing any of these loops changes the order in which siblings are
            ' inserted.
            For i As Integer = .OrderedCommandIdList.Count - 1 To 0 Step -1
                cmdId = CStr(.OrderedCommandIdList.Item(i))
                fieldNode = New BTreeNode
                fieldNode.key = cmdId
                fieldNode.value = .GetCommandName(cmdId)
                getFieldsResult.Insert(Nothing, Nothing, fieldNode)
                commandNode = fieldNode
                groupIdList = .GetInternalGroupIdList(cmdId)
                For j As Integer = groupIdList.Count - 1 To 0 Step -1
                    groupId = CStr(groupIdList.Item(j))
                    fieldNode = New BTreeNode
                    fieldNode.key = groupId
                    ' Integer.Parse throws FormatException for a group id that is not a whole
                    ' number, so every id from GetInternalGroupIdList must be numeric text.
                    fieldNode.value = .GetGroupName(cmdId, Integer.Parse(CStr(groupIdList.Item(j))))
                    getFieldsResult.Insert(commandNode, Nothing, fieldNode)
                    groupNode = fieldNode
                    ' The field list for the command is rebuilt once per group. It does not change
                    ' between groups; only the filter below does.
                    commandFields = .CreateFieldList(cmdId)
                    For k As Integer = commandFields.Count - 1 To 0 Step -1
                        ' Matching is done on text, so a field's GroupId must print exactly as the
                        ' id in the group list: "01" does not match 1. Fields whose group is not
                        ' in the list never reach the tree. Every value must be a
                        ' DataClassifierBase, or the cast throws.
                        If CType(commandFields.Item(k).Value, DataClassifierBase).DynamicDataDescriptor.GroupId.ToString = groupId Then
                            fieldNode = New BTreeNode
                            fieldNode.key = CStr(commandFields.Item(k).Key)
                            fieldNode.value = CType(commandFields.Item(k).Value, DataClassifierBase)
                            getFieldsResult.Insert(groupNode, Nothing, fieldNode)
                        End If
                    Next
                Next
            Next
        End With
        Return getFieldsResult
    End Function

    ''' <summary>
    ''' Returns fields in a Binary Tree. 
    ''' The fields are structured in two levels if sortBy is equal to commandName:
    ''' <list type="bullet">
    ''' <item>
    ''' First level is the command Id.
    ''' </item>
    ''' <item>
    ''' Second level is the fields in the command.
    ''' </item>
    ''' </list>
    ''' The fields are structured in three&nbsp;levels if sortBy is equal to
    ''' fieldName :
    ''' <list type="bullet">
    ''' <item>
    ''' First level is the command Id.
    ''' </item>
    ''' <item>
    ''' Second level is the group Name.
    ''' </item>
    ''' <item>
    ''' Third level is the fields in the command and group.
    ''' </item>
    ''' </list>
    ''' </summary>
    ''' <param name="sortBy">Tree sorting order</param>
    ''' <returns>BTree of fields.</returns>
    ''' <remarks></remarks>
    Public Function GetFieldsAsTree(ByVal sortBy As FieldDataOrder) As BTree
        ' Any value other than the two members, for example CType(5, FieldDataOrder), returns
        ' Nothing instead of throwing, so callers must check the result.
        Select Case sortBy
            Case FieldDataOrder.Group
                Return GetFieldsAsTree()
            Case FieldDataOrder.FieldName
                Return GetFieldsAsTreeByFieldName()
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Group is 0 and FieldName is 1, so an unassigned FieldDataOrder means Group.
    ''' </summary>
    Public Enum FieldDataOrder
        Group
        FieldName
    End Enum


    ''' <summary>
    ''' Returns all the fields in a binary tree that first structs the
    ''' fields in the order of commands, then sorts them by Field Names
    ''' inside each command.
    ''' </summary>
    ''' <returns>Binary Tree containing fields in cycle data table.</returns>
    ''' <remarks></remarks>
    Private Function GetFieldsAsTreeByFieldName() As BTree

        ' The result has command nodes at the top, then a group node for each field, then that
        ' field under it.
        Dim getFieldsResult As New BTree

        'List of fields and UI text that will be used to order fields in tree.
        Dim fieldList As New SortedList

        'This holds a list of fields in a command that will be copied from
        ' the sorted list. It can not hold fields from two commands simultaneously.
        Dim fieldsInCommand As KeyValueList
        Dim de As DictionaryEntry

        Dim field As FieldData
        Dim cmdId, groupId As String
        Dim groupNode As BTreeNode
        Dim commandNode As BTreeNode
        Dim fieldNode As BTreeNode
        Dim groupIdList As ArrayList

        With _cycleDataTable.Fields


            For i As Integer = .OrderedCommandIdList.Count - 1 To 0 Step -1
                cmdId = CStr(.OrderedCommandIdList.Item(i))
                fieldNode = New BTreeNode
                fieldNode.key = cmdId
                fieldNode.value = .GetCommandName(cmdId)
                getFieldsResult.Insert(Nothing, Nothing, fieldNode)
                commandNode = fieldNode
                groupIdList = .GetInternalGroupIdList(cmdId)
                fieldsInCommand = .CreateFieldList(cmdId)
                ' The list is cleared for each command, so sorting happens only within one command
                ' and a key from an earlier command cannot collide with one from this command.
                fieldList.Clear()

                'Add fields with correct name to sorted list to
                ' sort them before inserting them in binary tree.
                For Each listItem As Object In fieldsInCommand
                    de = CType(listItem, DictionaryEntry)
                    ' Only FieldData entries are sorted and inserted. Other DataClassifierBase
                    ' entries, which the Group tree includes, are left out here.
                    If TypeOf de.Value Is FieldData Then
                        field = CType(de.Value, FieldData)
                        ' The key joins UI text, group name and id with no separator, so fields
                        ' sort by UI text first, then group name, then id. For example, UiText
                        ' "Flow", GroupName "G2" and Id "F7" give "FlowG2F7". Because there is no
                        ' separator, "AB" & "C" and "A" & "BC" produce the same text.
                        ' SortedList.Add throws ArgumentException if two fields in one command
                        ' produce the same key.
                        fieldList.Add( _
                        field.UiText & field.DynamicDataDescriptor.GroupName & field.Id _
                        , field)
                    End If
                Next


                'Insert all fields into the binary tree starting with the ones,
                ' that are last in the sorted list.
                For j As Integer = fieldList.Count - 1 To 0 Step -1
                    ' The sorted keys are walked from last to first, matching the reverse
                    ' insertion used in GetFieldsAsTree.
                    field = CType(fieldList.GetByIndex(j), FieldData)
                    '________ Add Group Name _____________

                    fieldNode = New BTreeNode
                    ' A new group node is made and inserted for each field, and nothing here looks
                    ' up an existing node for the same group. A group holding three fields is
                    ' therefore inserted three times, each with one field below it.
                    fieldNode.key = field.DynamicDataDescriptor.GroupId.ToString
                    fieldNode.value = field.DynamicDataDescriptor.GroupName
                    getFieldsResult.Insert(commandNode, Nothing, fieldNode)
                    groupNode = fieldNode


                    '________ Add Field Itself ___________
                    fieldNode = New BTreeNode
                    fieldNode.key = field.Id
                    fieldNode.value = field
                    getFieldsResult.Insert(groupNode, Nothing, fieldNode)
                Next
            Next
        End With
        Return getFieldsResult
    End Function
#End Region

#Region " Groups "

    ''' <summary>
    ''' Returns the list of valid internal groups for the specified command
    ''' in cycle data table.
    ''' </summary>
    ''' <param name="commandId">Command Id</param>
    ''' <returns>ArrayList of internal groups</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInternalGroups(ByVal commandId As String) As ArrayList
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Function

    ''' <summary>
    ''' Returns the list of valid external groups for the current cycle data table.
    ''' </summary>
    ''' <returns>ArrayList of external groups.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetExternalGroups() As ArrayList
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Function

#End Region 'Groups

    ''' <summary>
    ''' Returns all values for the field fieldId as an ArrayList.
    ''' </summary>
    ''' <returns>ArrayList of values</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(ByVal fieldId As String) As ArrayList
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Function

    ''' <summary>
    ''' Returns all field objects with their values in a row.
    ''' </summary>
    ''' <returns>KeyValueList of field objects.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(ByVal row As Integer) As KeyValueList
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Function

    ''' <summary>
    ''' Returns a cloned copy of the requested value.
    ''' The value is not therefore connected the value in the
    ''' original file. The new variable can be read, but the original value
    ''' can not be changed.
    ''' The reason why the value is not returned as a reference is that, the 
    ''' field can not be connected to a cell in the data file. In that case
    ''' we can differentiate between the case when the value is returned as a
    ''' reference or as a new value.
    ''' </summary>
    ''' <param name="fieldId">Undefined</param>
    ''' <returns>Undefined</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(ByVal fieldId As String, ByVal row As Integer) As String
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Function


    ''' <summary>
    ''' Columns/fields in the current data file are moved in commands.
    ''' With this method a user is allowed to add columns to the data file
    ''' even though they contain no instrument commands. In addition to
    ''' instrument commands, user are allowed to add, any of the following:
    ''' <list type="bullet">
    ''' <item>
    ''' New concentration fields.
    ''' </item>
    ''' <item>
    ''' New sensor names.
    ''' </item>
    ''' <item>
    ''' New values graphic information data values.
    ''' </item>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetFieldAsUserDefined(ByVal fieldId As String)
        _cycleDataTable.SetFieldAsUserDefined(fieldId)
    End Sub

    Public Sub SetFieldAsDeveloperDefined(ByVal fieldId As String)
        _cycleDataTable.SetFieldAsDeveloperDefined(fieldId)
    End Sub


    Public Function IsUserDefined(ByVal fieldId As String) As Boolean
        Return _cycleDataTable.IsUserDefined(fieldId)
    End Function

    Public Function HasUserDefinedFields() As Boolean
        Return _cycleDataTable.HasUserDefinedFields
    End Function

    Public Function HasDeveloperDefinedFields() As Boolean
        ' A total of 12 with 12 user-defined gives False, and 12 with 9 gives True. More
        ' user-defined fields than fields in total means the table's counts disagree, and
        ' ModelException is raised.
        If _cycleDataTable.FieldDatacount = _cycleDataTable.UserDefinedFieldsCount Then
            Return False
        ElseIf _cycleDataTable.FieldDatacount > _cycleDataTable.UserDefinedFieldsCount Then
            Return True
        Else
            Throw New ModelException("There is a missmatch between number of user defined fields and developer defined fields in cycle data table.")
        End If
    End Function

    Public Function NumberOfDeveloperDefinedFields() As Integer
        ' The result is the total minus the user-defined count, for example 12 - 9 = 3. There is
        ' no consistency check here, so counts out of step give a negative number instead of the
        ' exception HasDeveloperDefinedFields raises.
        Return _cycleDataTable.FieldDatacount - _cycleDataTable.UserDefinedFieldsCount
    End Function

    Public Function NumberOfUserDefinedFields() As Integer
        Return _cycleDataTable.UserDefinedFieldsCount
    End Function

    Public Function RowCount() As Integer
        Return _cycleDataTable.RowCount
    End Function

    Public Function ColumnCount() As Integer
        Return _cycleDataTable.ColumnCount
    End Function


#Region " Edit "


    ''' <summary>
    ''' Adds a row at the end of the data table
    ''' </summary>
    ''' <remarks>Adds a row at the end of the data table</remarks>
    Public Sub AddRow()
        _cycleDataTable.AddRow()
    End Sub

    ''' <summary>
    ''' Tries to remove a row from the data table
    ''' </summary>
    ''' <remarks>Tries to remove a row from the data table</remarks>
    Public Sub RemoveRow(ByVal row As Integer)
        ' The same index is passed as start and end, so single-row removal goes through
        ' RemoveRowRange and shares its range handling.
        _cycleDataTable.RemoveRowRange(row, row)
    End Sub

    ''' <summary>
    ''' Inserts a row in to the data table
    ''' </summary>
    ''' <remarks>Inserts a row in to the data table</remarks>
    Public Sub InsertRow(ByVal row As Integer)
        _cycleDataTable.InsertRow(row)
    End Sub

    ''' <summary>
    ''' Removes a range of rows starting with start row and ending with end row in the data table 
    ''' </summary>
    ''' <remarks>Removes a range of rows starting with start row and ending with end row in the data table </remarks>
    Public Sub RemoveRowRange(ByVal startRow As Integer, ByVal endRow As Integer)
        _cycleDataTable.RemoveRowRange(startRow, endRow)
    End Sub


    ''' <summary>
    ''' Moves a row to destination row. The effect is a reordering of the rows in the data table 
    ''' </summary>
    ''' <remarks>Moves a row to destination row. The effect is a reordering of the rows in the data table </remarks>
    Public Shared Sub MoveRow(ByVal row As Integer, ByVal destinationRow As Integer)
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Sub

    ''' <summary>
    ''' Tries to move a range of rows from start row to end row, so that they are placed at the destination row
    ''' The effect is a reordering of the rows in the data table 
    ''' </summary>
    ''' <remarks>Tries to move a range of rows from start row to end row, so that they are placed at the destination row
    ''' The effect is a reordering of the rows in the data table </remarks>
    Public Shared Sub MoveRowRange(ByVal startRow As Integer, ByVal endRow As Integer, ByVal destinationRow As Integer)
        Throw New Exception("CycleDataTableAdapter: Method not implemented!")
    End Sub

#End Region 'Edit
End Class
#End Region 'CycleDataTableAdapter
