' Holds the variable values of one cycle as a matrix whose columns are named by field id and whose
' rows are value sets, and keeps it in step with a FieldDataContainer of field descriptors.
' UpdateVariableTable sets the cycle id and descriptor container and adds or drops columns, so it
' has to run before cells are addressed by row and column index or by field id. FieldData fields
' are split into user-defined ones, which may differ per row, and developer-defined ones; while
' any user-defined field exists, every other column keeps one value copied across all rows. Save
' and Load write and read these values in the method XML, while GenerateImportSection and
' ImportData exchange the user-defined values in a row-based XML keyed by command, group and field
' display names.
Imports System.Collections.Specialized
Imports System.Globalization
Imports Solrato.MethodRun.Util

''' <summary>
''' Implements an internal data container.
''' </summary>
Friend Class CycleDataTable
    ''' <summary>
    ''' Cell values, one column per field id and one row per value set; the column order comes from
    ''' GetIndexColumnNameMap.
    ''' </summary>
    Private _fieldData As ItemMatrix = New ItemMatrix
    ''' <summary>
    ''' Field descriptors that decide which columns exist, each column's value type and whether a
    ''' field counts as FieldData or SystemData; replaced on each UpdateVariableTable call.
    ''' </summary>
    Private _fields As FieldDataContainer = New FieldDataContainer
    ''' <summary>
    ''' Ids of the FieldData fields whose values may differ from row to row; every field not listed
    ''' here is held at a single value across rows while this list has any entry.
    ''' </summary>
    Private _userDefinedFields As StringCollection = New StringCollection
    ''' <summary>
    ''' Passed to MethodManager.FetchCycleAdapter to resolve command names when saving, exporting
    ''' and importing; stays Nothing until UpdateVariableTable runs.
    ''' </summary>
    Private _cycleId As String

    'CycleDataTable XML schema
    Private Const _CYCLE_DATA_TABLE_SECTION_NAME As String = "cycleDataTable"

    ''' <summary>
    ''' Element and attribute names for the cycleDataTable section of the method XML, which Save
    ''' writes and Load reads.
    ''' </summary>
    Private Const _MIXED_MODE_SECTION_NAME As String = "mixedMode"
    Private Const _VARIABLE_VALUES_SECTION_NAME As String = "variableValues"
    Private Const _VARIABLE_VALUE_SECTION_NAME As String = "variableValue"
    Private Const _VARIABLE_NAME_ATTRIBUTE_NAME As String = "name"
    Private Const _VARIABLE_COMMAND_UI_ATTRIBUTE_NAME As String = "uiCommand"
    Private Const _VARIABLE_GROUP_UI_ATTRIBUTE_NAME As String = "uiGroup"
    Private Const _VARIABLE_NAME_UI_ATTRIBUTE_NAME As String = "uiName"
    Private Const _VALUE_ELEMENT_NAME As String = "value"

    'UI schema 
    Private Const _DATA_TABLE_XML As String = "DataTable"
    ''' <summary>
    ''' Element and attribute names for the import/export XML, where a field is identified by its
    ''' command, group and field display texts rather than by its id.
    ''' </summary>
    Private Const _DATA_XML As String = "Data"
    Private Const _ROW_XML As String = "row"
    Private Const _COMMAND_XML As String = "cmd" 'Command resource name
    Private Const _GROUP_XML As String = "grp" 'Group resource name
    Private Const _FIELD_XML As String = "fld"  'Field resource name
    Private Const _VALUE_XML As String = "val"
    Private Const _NAME_XML As String = "name"

    Friend ReadOnly Property Fields() As FieldDataContainer
        Get
            Return _fields
        End Get
    End Property

    Public ReadOnly Property CycleId() As String
        Get
            Return _cycleId
        End Get
    End Property

    'Fixed value
    Friend ReadOnly Property StartRow() As Integer
        Get
            ' The first row index is always 0 because rows are only ever held from index 0 upward.
            Return 0
        End Get
    End Property

    'Updated endrow index
    Friend ReadOnly Property EndRow() As Integer
        Get
            ' Evaluates to -1 when the matrix has no rows, so a loop from StartRow to EndRow runs
            ' zero times on an empty table.
            Return (_fieldData.Rows.Count - 1)
        End Get
    End Property

    Friend ReadOnly Property RowCount() As Integer
        Get
            Return _fieldData.Rows.Count
        End Get
    End Property

    Friend ReadOnly Property ColumnCount() As Integer
        Get
            Return _fieldData.Columns.Count
        End Get
    End Property

    ''' <summary>
    ''' Counts the entries in a freshly built field list whose value is FieldData; SystemData
    ''' entries and any other types are left out of the count.
    ''' </summary>
    Friend ReadOnly Property FieldDatacount() As Integer
        Get
            Dim varFields As KeyValueList
            Dim count As Integer
            Dim i As Integer

            varFields = _fields.CreateFieldList
            count = 0

            For i = 0 To varFields.Count - 1
                If TypeOf varFields(i).Value Is FieldData Then
                    count = count + 1
                End If
            Next

            Return count
        End Get
    End Property

    ''' <summary>
    ''' Counts the SystemData entries of the field list in the same way; AddNewColumns compares this
    ''' count with the column count to see whether only system columns exist.
    ''' </summary>
    Friend ReadOnly Property SystemDatacount() As Integer
        Get
            Dim varFields As KeyValueList
            Dim count As Integer
            Dim i As Integer

            varFields = _fields.CreateFieldList
            count = 0

            For i = 0 To varFields.Count - 1
                If TypeOf varFields(i).Value Is SystemData Then
                    count = count + 1
                End If
            Next

            Return count
        End Get
    End Property

    ''' <summary>
    ''' Stores the new descriptor container and cycle id, then reconciles columns: ids missing from
    ''' the new list are dropped, and new ids are added and classified, so existing values of kept
    ''' columns survive.
    ''' </summary>
    Friend Sub UpdateVariableTable(ByVal fields As FieldDataContainer, ByVal cycleId As String)
        Dim existingNameList, updatedNameList As ArrayList

        _cycleId = cycleId
        _fields = fields

        updatedNameList = fields.CreateFieldList.GetAllKeys
        existingNameList = _fieldData.GetIndexColumnNameMap

        ' Removal runs before addition so that AddNewColumns bases its developer/user decision on
        ' the columns that remain.
        RemoveSuperflousColumns(updatedNameList, existingNameList)
        AddNewColumns(updatedNameList, existingNameList)

        ' With no FieldData fields the table is cut back to row 0; with 0 or 1 rows the range
        ' becomes (1, -1) or (1, 0) and nothing is removed.
        If FieldDataCount = 0 Then
            RemoveRowRange(1, RowCount - 1)
        End If
    End Sub

    Friend Sub ClearVariableValues()
        Dim i As Integer
        ' Removes from the last row down to row 0, leaving a table with no rows at all.
        For i = RowCount To 1 Step -1
            _fieldData.RemoveRow(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' Grows the table as needed and then writes the value; a column that is not user-defined gets
    ''' the same value in every row while user-defined fields exist, so it stays constant.
    ''' </summary>
    Friend Sub UpdateVariableValue(ByVal row As Integer, ByVal column As Integer, ByVal value As Object)
        Dim i As Integer

        ' Appends rows until the target row exists, e.g. with 2 rows and row 4 the loop runs for
        ' 2, 3 and 4, giving 5 rows; AddRow fills non-user-defined cells of each new row from the
        ' row before it.
        If row >= _fieldData.Rows.Count Then
            For i = _fieldData.Rows.Count To row
                AddRow()
            Next
        End If

        ' Both operands are always evaluated because And does not short-circuit, so
        ' ColumnIndexToFieldId runs even when no user-defined field exists.
        If HasUserDefinedFields() And _
           IsUserDefined(ColumnIndexToFieldId(column)) = False Then

            For i = 0 To _fieldData.Rows.Count - 1
                _fieldData(i, column) = value
            Next
        Else
            _fieldData(row, column) = value
        End If
    End Sub

    ''' <summary>
    ''' Resolves the field id to its column index and passes it to the index-based overload.
    ''' </summary>
    Friend Sub UpdateVariableValue(ByVal row As Integer, ByVal fieldId As String, ByVal value As Object)
        UpdateVariableValue(row, _
                            _fieldData.ColumnIndexByName(fieldId), _
                            value)
    End Sub

    Friend Function GetVariableValue(ByVal row As Integer, ByVal column As Integer) As Object
        Return _fieldData(row, column)
    End Function

    Friend Function GetVariableValue(ByVal fieldId As String, ByVal row As Integer) As Object
        Return GetVariableValue(row, _
                                _fieldData.ColumnIndexByName(fieldId))
    End Function

    ''' <summary>
    ''' Returns one entry per row of the given column, in row order; the list is empty when the
    ''' table has no rows.
    ''' </summary>
    Friend Function GetVariableValues(ByVal column As Integer) As ArrayList
        Dim valueList As ArrayList
        Dim row As Integer

        valueList = New ArrayList

        For row = 0 To _fieldData.Rows.Count - 1
            valueList.Add(_fieldData(row, column))
        Next

        Return valueList
    End Function

    Friend Function GetVariableValues(ByVal fieldId As String) As ArrayList
        Return GetVariableValues(_fieldData.ColumnIndexByName(fieldId))
    End Function

    ''' <summary>
    ''' Builds a key/value list for one row, keyed by field id in column order, with each cell
    ''' converted to a string by CStr.
    ''' </summary>
    Friend Function GetVariableValuesByRow(ByVal row As Integer) As KeyValueList
        Dim rowValues As KeyValueList
        Dim key, value As String
        Dim column As Integer
        Dim map As ArrayList

        rowValues = New KeyValueList
        map = _fieldData.GetIndexColumnNameMap

        For column = 0 To _fieldData.Columns.Count - 1
            key = CStr(map.Item(column))
            value = CStr(_fieldData.Rows.Row(row).Item(column))

            rowValues.Add(key, value)
        Next

        Return rowValues
    End Function

    Friend Function GetVariableColumnHeaders() As ArrayList
        Return _fieldData.GetIndexColumnNameMap
    End Function

#Region " User Defined Fields "

    ''' <summary>
    ''' Only existing FieldData fields may become user-defined; an unknown id or a field of another
    ''' type throws a ModelException.
    ''' </summary>
    Friend Sub SetFieldAsUserDefined(ByVal fieldId As String)
        Dim dataField As DataClassifierBase

        dataField = _fields.GetField(fieldId)

        If dataField Is Nothing Then
            Throw New ModelException("No existing data classifier object identifed by the fieldId '" & fieldId & "'.")
        End If

        If Not TypeOf dataField Is FieldData Then
            Throw New ModelException("Data classifier object identifed by the fieldId '" & fieldId & "' is not of type FieldData.")
        End If

        If Not IsUserDefined(fieldId) Then
            ' Before the first user-defined field is added, any rows beyond row 0 are dropped,
            ' e.g. a 4-row table loses rows 1 to 3, so value sets are built from one row onward.
            If Not HasUserDefinedFields() And _
               _fieldData.Rows.Count > 1 Then
                RemoveRowRange(1, _fieldData.Rows.Count - 1)
            End If

            _userDefinedFields.Add(fieldId)
        End If
    End Sub

    ''' <summary>
    ''' Removes the id from the user-defined list if it is there; an id not in the list is ignored,
    ''' which makes the field developer-defined when it is FieldData.
    ''' </summary>
    Friend Sub SetFieldAsDeveloperDefined(ByVal fieldId As String)
        Dim index As Integer = _userDefinedFields.IndexOf(fieldId)

        If index >= 0 Then
            _userDefinedFields.RemoveAt(index)
        End If
    End Sub

    Friend Function IsUserDefined(ByVal fieldId As String) As Boolean
        If _userDefinedFields.IndexOf(fieldId) = -1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Any id held in the list passes IsUserDefined, so this returns True as soon as the list has
    ''' one entry and False when it is empty.
    ''' </summary>
    Friend Function HasUserDefinedFields() As Boolean
        Dim varFieldId As String

        For Each varFieldId In _userDefinedFields
            If IsUserDefined(varFieldId) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Count of listed ids; Save and AddNewColumns compare it with FieldDatacount to tell whether
    ''' all, some or none of the FieldData fields are user-defined.
    ''' </summary>
    Friend Function UserDefinedFieldsCount() As Integer
        Return _userDefinedFields.Count
    End Function

    ''' <summary>
    ''' True only for a FieldData field that is not in the user-defined list; SystemData fields and
    ''' unknown ids give False.
    ''' </summary>
    Friend Function IsDeveloperDefined(ByVal fieldId As String) As Boolean
        Dim isUserDefined, developerDefined As Boolean

        If _userDefinedFields.IndexOf(fieldId) <> -1 Then
            isUserDefined = True
        Else
            isUserDefined = False
        End If

        developerDefined = False

        If Not isUserDefined Then
            If TypeOf _fields.GetField(fieldId) Is FieldData Then
                developerDefined = True
            End If
        End If

        Return developerDefined
    End Function
#End Region

#Region " Save / Load "
    ''' <summary>
    ''' Appends a cycleDataTable element under the node and writes one variableValues element per
    ''' chosen FieldData column, holding name, display-text attributes and one value element per
    ''' row.
    ''' </summary>
    Friend Sub Save(ByVal method As Xml.XmlDocument, _
                    ByVal node As Xml.XmlNode, _
                    ByVal saveMethodTemplate As Boolean)
        Dim sectionElement, workElement As Xml.XmlElement
        Dim parentElement As Xml.XmlNode
        Dim index As Integer
        Dim fieldId, cmdUiText As String
        Dim keyValueList As KeyValueList
        Dim fieldData As FieldData
        Dim ex As Exception

        ' Starts with Nothing so the variable is assigned before any path reads it.
        cmdUiText = Nothing ' Removes Warning during compile
        keyValueList = _fields.CreateFieldList
        sectionElement = method.CreateElement(_CYCLE_DATA_TABLE_SECTION_NAME)
        node.AppendChild(sectionElement)
        parentElement = sectionElement

        ' Columns are walked in matrix order, and each field id is looked up in the field list to
        ' reach its descriptor.
        For colNdex As Integer = 0 To _fieldData.Columns.Count - 1
            fieldId = CStr(_fieldData.GetIndexColumnNameMap.Item(colNdex))
            index = keyValueList.IndexOf(fieldId)
            fieldData = TryCast(keyValueList.Item(index).Value, FieldData)

            ' Columns whose descriptor is not FieldData, such as SystemData columns, are never
            ' written.
            If fieldData Is Nothing Then Continue For

            If saveMethodTemplate Then
                'Save as developer defined method modus, so save variable values only if they are developer defined
                'and the method mode as mixed mode (if the table contains developer defined and user defined variables 
                'mark the method as mixed mode method, Note: developer defined variables have precedence over user defined
                'variables, so if the table contains both developer defined and user defined variables only the 
                'developer defined variables are part of the templae, see also AddNewColumns() )

                workElement = method.CreateElement(_MIXED_MODE_SECTION_NAME)

                ' Mixed mode is True only when both kinds are present, e.g. 5 FieldData fields
                ' with 2 user-defined gives True, while 0 or 5 user-defined gives False.
                If HasUserDefinedFields() AndAlso FieldDatacount > UserDefinedFieldsCount() Then

                    workElement.InnerText = True.ToString
                Else
                    workElement.InnerText = False.ToString
                End If

                parentElement.AppendChild(workElement)

                ' In template mode only developer-defined values are written; user-defined columns
                ' appear only through the mixed-mode flag.
                If IsDeveloperDefined(fieldId) Then
                    workElement = method.CreateElement(_VARIABLE_VALUES_SECTION_NAME)
                    'Add the variable name
                    Try
                        ' Reset before each lookup so that, if the command cannot be fetched, the
                        ' uiCommand attribute holds the owner text and a trailing space instead of
                        ' the previous column's command name.
                        cmdUiText = Nothing
                        cmdUiText = MethodManager.Instance.FetchCycleAdapter(CycleId).GetCommand(fieldData.DynamicDataDescriptor.OwnerId).NameIdentifier.ToString
                    Catch ex
                        ' In Method State the variable table is rebuild at each method save operation and therefore an exception due to renamed command is not considered an error
                    End Try

                    AppendAttribute(method, workElement, _VARIABLE_NAME_ATTRIBUTE_NAME, fieldId)
                    AppendAttribute(method, workElement, _VARIABLE_COMMAND_UI_ATTRIBUTE_NAME, fieldData.OwnerUiText & " " & cmdUiText)
                    AppendAttribute(method, workElement, _VARIABLE_GROUP_UI_ATTRIBUTE_NAME, fieldData.DynamicDataDescriptor.GroupName)
                    AppendAttribute(method, workElement, _VARIABLE_NAME_UI_ATTRIBUTE_NAME, fieldData.UiText)

                    SaveVariable(method, workElement, _fieldData.Columns.Column(colNdex))
                    parentElement.AppendChild(workElement)
                End If
            Else
                ' In normal mode only the user-defined columns are written, the reverse of
                ' template mode.
                If IsUserDefined(fieldId) Then
  
                    workElement = method.CreateElement(_VARIABLE_VALUES_SECTION_NAME)
                    'Add the variable name
                    Try
                        cmdUiText = Nothing
                        cmdUiText = MethodManager.Instance.FetchCycleAdapter(CycleId).GetCommand(fieldData.DynamicDataDescriptor.OwnerId).NameIdentifier.ToString
                    Catch ex
                        ' In Method State the variable table is rebuild at each method save operation and therefore an exception due to renamed command is not considered an error
                    End Try

                    AppendAttribute(method, workElement, _VARIABLE_NAME_ATTRIBUTE_NAME, fieldId)
                    AppendAttribute(method, workElement, _VARIABLE_COMMAND_UI_ATTRIBUTE_NAME, fieldData.OwnerUiText & " " & cmdUiText)
                    AppendAttribute(method, workElement, _VARIABLE_GROUP_UI_ATTRIBUTE_NAME, fieldData.DynamicDataDescriptor.GroupName)
                    AppendAttribute(method, workElement, _VARIABLE_NAME_UI_ATTRIBUTE_NAME, fieldData.UiText)

                    SaveVariable(method, workElement, _fieldData.Columns.Column(colNdex))
                    parentElement.AppendChild(workElement)

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one value element per row; Str and Trim give invariant, culture-independent text,
    ''' e.g. 3.5 becomes " 3.5" and then "3.5", which matches the invariant Double.Parse used when
    ''' loading.
    ''' </summary>
    Private Shared Sub SaveVariable(ByVal method As Xml.XmlDocument, _
                                    ByVal node As Xml.XmlNode, _
                                    ByVal variables As MatrixArrayList)
        Dim workElement As Xml.XmlElement
        Dim varValue As Object
        Dim valueString As String

        For index As Integer = 0 To variables.Count - 1
            workElement = method.CreateElement(_VALUE_ELEMENT_NAME)
            varValue = variables(index)

            If varValue Is Nothing Then
                valueString = ""
            ElseIf TypeOf varValue Is String Then
                valueString = CStr(varValue)
            ElseIf TypeOf varValue Is Integer Then
                valueString = Str(varValue).Trim
            ElseIf TypeOf varValue Is Double Then
                valueString = Str(varValue).Trim
            ElseIf TypeOf varValue Is Boolean Then
                If CBool(varValue) Then
                    valueString = "True"
                Else
                    valueString = "False"
                End If
            Else
                ' Only Nothing, String, Integer, Double and Boolean cells can be written; any
                ' other cell type stops the save with a ModelException.
                Throw New ModelException("CycleDataTable.SaveVariable: Unknown handled object type " & varValue.GetType.ToString & ".")
            End If

            workElement.InnerText = valueString
            node.AppendChild(workElement)
        Next
    End Sub

    ''' <summary>
    ''' Reads the cycleDataTable section under the node and loads each variableValues element into
    ''' the column named by its name attribute; the columns must already exist from
    ''' UpdateVariableTable.
    ''' </summary>
    Friend Sub Load(ByVal node As Xml.XmlNode, _
                    ByVal version As String, _
                    ByVal loadMethodTemplate As Boolean)
        Dim sectionNode, varNode As Xml.XmlNode
        Dim varName As String
        Dim varNodeList As KeyValueList

        varNodeList = _fields.CreateFieldList

        sectionNode = node.SelectSingleNode(_CYCLE_DATA_TABLE_SECTION_NAME)

        ' A method without this section cannot be loaded, so a ModelException is thrown.
        If sectionNode Is Nothing Then
            Throw New ModelException("CYCLE_DATA_TABLE_SECTION_DOES_NOT_EXIST")
        End If

        ' In template mode every FieldData field is first marked user-defined; LoadVariableValues
        ' then turns each field that has saved values into developer-defined, so only fields
        ' without saved values stay user-defined.
        If loadMethodTemplate Then
            'Load as developer defined method modus
            'So mark al method variables as developer defined
            For i As Integer = 0 To varNodeList.Count - 1
                If TypeOf (varNodeList.Item(i)).Value Is FieldData Then
                    SetFieldAsUserDefined(CType(varNodeList.Item(i).Value, FieldData).Id)
                End If
            Next
        End If

        ' Child elements with any other name, such as mixedMode, are skipped.
        For Each varNode In sectionNode
            If varNode.Name.Equals(_VARIABLE_VALUES_SECTION_NAME) Then
                varName = varNode.Attributes(_VARIABLE_NAME_ATTRIBUTE_NAME).Value

                LoadVariableValues(varNode, varName, version, loadMethodTemplate)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the value elements of one variable into its column, row by row starting at 0; an
    ''' unknown field or missing column makes this do nothing.
    ''' </summary>
    Private Sub LoadVariableValues(ByVal node As Xml.XmlNode, _
                                   ByVal variableName As String, _
                                   ByVal version As String, _
                                   ByVal loadMethodTemplate As Boolean)
        Dim varValueNode As Xml.XmlNode
        Dim valString As String
        Dim varValueList As KeyValueList
        Dim varColumnIndex, varRow, fieldIndex As Integer
        Dim fieldData As DataClassifierBase

        varValueList = _fields.CreateFieldList

        varColumnIndex = _fieldData.ColumnIndexByName(variableName)
        varRow = 0
        fieldIndex = varValueList.IndexOf(variableName)

        If fieldIndex >= 0 Then
            If varColumnIndex >= 0 Then

                fieldData = CType(varValueList.Item(fieldIndex).Value, DataClassifierBase)

                ' Outside template mode only user-defined columns take saved values, matching what
                ' Save writes in normal mode.
                If loadMethodTemplate Then
                    SetFieldAsDeveloperDefined(variableName)
                Else
                    If Not IsUserDefined(variableName) Then
                        Exit Sub
                    End If
                End If

                For Each varValueNode In node

                    ' Adds a row when the saved data holds more values than the table has rows;
                    ' AddRow copies constant columns into the new row from the one before.
                    If varRow >= _fieldData.Rows.Count Then
                        AddRow()
                    End If

                    ' A value that fails to convert is passed to the exception manager and the
                    ' loop goes on, so the other rows still load.
                    Try
                        valString = varValueNode.InnerText

                        ConvertAndStoreVariableValue(valString, fieldData, varRow, varColumnIndex)

                    Catch ex As Exception
                        ExceptionManagement.ExceptionManager.Instance.WrapException(ex)
                    End Try
                    ' The row index advances even after a failure, which keeps later values on
                    ' their own rows.
                    varRow += 1
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the stored text according to the field's value type and puts the result in the
    ''' cell; range types fall back to storing the raw text when parsing fails.
    ''' </summary>
    Private Sub ConvertAndStoreVariableValue(ByVal value As String, _
                                             ByVal field As DataClassifierBase, _
                                             ByVal rowIndex As Integer, _
                                             ByVal colIndex As Integer)

        If TypeOf field.Value Is IntegerRangeValue Then
            ' Empty or null text leaves the cell as Nothing, which SaveVariable and ValueToString
            ' write back as an empty string.
            If String.IsNullOrEmpty(value) Then
                _fieldData(rowIndex, colIndex) = Nothing
            Else
                Try
                    _fieldData(rowIndex, colIndex) = Integer.Parse(value)
                Catch ex As Exception
                    ' To handle specs that don't allow numeric values (enter as simple string)
                    _fieldData(rowIndex, colIndex) = value
                End Try
            End If
        ElseIf TypeOf field.Value Is FloatRangeValue Then
            If String.IsNullOrEmpty(value) Then
                _fieldData(rowIndex, colIndex) = Nothing
            Else
                Try
                    ' Parsed with invariant culture to match the Str output written by
                    ' SaveVariable, so "3.5" reads as 3.5 on any system culture.
                    _fieldData(rowIndex, colIndex) = Double.Parse(value, NumberFormatInfo.InvariantInfo)
                Catch ex As Exception
                    ' To handle specs that don't allow numeric values (enter as simple string)
                    _fieldData(rowIndex, colIndex) = value
                End Try
            End If
        ElseIf TypeOf field.Value Is PositionValue Then
            _fieldData(rowIndex, colIndex) = value

        ElseIf TypeOf field.Value Is StringValue Then
            _fieldData(rowIndex, colIndex) = value

        ElseIf TypeOf field.value Is StaticSetValue Then
            _fieldData(rowIndex, colIndex) = value

        ElseIf TypeOf field.Value Is BooleanValue Then
            ' Only the exact texts "True" and "False" are accepted, case-sensitively; anything
            ' else, including an empty string, throws.
            If value.Equals("True") Then
                _fieldData(rowIndex, colIndex) = True
            ElseIf value.Equals("False") Then
                _fieldData(rowIndex, colIndex) = False
            Else
                Throw New ModelException("CycleDataTable.ConvertAndStoreVariableValue: Unexpected boolean value " & value & ".")
            End If
        Else
            Throw New ModelException("CycleDataTable.ConvertAndStoreVariableValue: Unhandled data type " & value & ".")
        End If
    End Sub

#End Region

#Region " Public interface of the cycle datatable "
    Friend Sub InsertRow(ByVal row As Integer)
        _fieldData.InsertRow(row)
    End Sub

    ''' <summary>
    ''' Removes rows from endRow down to startRow so the indexes still to be removed do not shift;
    ''' when startRow is greater than endRow nothing happens.
    ''' </summary>
    Friend Sub RemoveRowRange(ByVal startRow As Integer, ByVal endRow As Integer)
        For i As Integer = endRow To startRow Step -1
            _fieldData.RemoveRow(i)
        Next
    End Sub

    ''' <summary>
    ''' Appends an empty row; while user-defined fields exist, each other column gets the previous
    ''' row's value so it stays constant across rows.
    ''' </summary>
    Friend Sub AddRow()
        _fieldData.AddRow()

        If HasUserDefinedFields() Then
            Dim fldId As String

            For i As Integer = 0 To _fieldData.Columns.Count - 1
                fldId = ColumnIndexToFieldId(i)

                ' The check on the row count keeps the copy from reading a row before index 0 when
                ' the new row is the only one.
                If Not IsUserDefined(fldId) AndAlso _fieldData.Rows.Count > 1 Then
                    _fieldData.Rows.Row(_fieldData.Rows.Count - 1).Item(i) = _fieldData.Rows.Row(_fieldData.Rows.Count - 2).Item(i)
                End If
            Next
        End If
    End Sub

    Friend Sub RemoveRow(ByVal row As Integer)
        _fieldData.RemoveRow(row)
    End Sub
#End Region

#Region " Import / Export "
    ''' <summary>
    ''' Finds the field id whose command GUI name, group name and field UI text all equal the given
    ''' strings; returns Nothing when no FieldData field matches.
    ''' </summary>
    Private Function GetFieldId(ByVal commandUIName As String, ByVal groupUIName As String, ByVal fieldUIName As String) As String
        Dim dataField As KeyValueList
        Dim data As Object
        Dim varFieldData As FieldData

        dataField = _fields.CreateFieldList

        ' Reads field-list entries by column index, so it depends on the field list and the matrix
        ' columns being in the same order.
        For i As Integer = 0 To _fieldData.Columns.Count - 1
            data = dataField.Item(i).Value

            If TypeOf data Is FieldData Then

                varFieldData = CType(data, FieldData)

                If MethodManager.Instance.FetchCycleAdapter(_cycleId).GetCommand(varFieldData.DynamicDataDescriptor.OwnerId).GuiName.Equals(commandUIName) And _
                   CType(data, FieldData).UiText.Equals(fieldUIName) And _
                   varFieldData.DynamicDataDescriptor.GroupName.Equals(groupUIName) Then

                    Return varFieldData.Id
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the export XML for user-defined values: one DataTable element per row, numbered from
    ''' 1, each with one Data element per user-defined field carrying cmd, grp, fld and val
    ''' attributes.
    ''' </summary>
    Friend Sub GenerateImportSection(ByVal importStub As Xml.XmlDocument, ByVal currentNode As Xml.XmlNode)
        Dim importElement, workElement As Xml.XmlElement
        Dim parentElement As Xml.XmlNode = currentNode
        Dim columnIndex As Integer
        Dim commandName As String
        Dim dataField, userDefinedFields As KeyValueList
        Dim fieldData As DataClassifierBase
        Dim data As DictionaryEntry

        dataField = _fields.CreateFieldList
        userDefinedFields = _fields.CreateFieldList

        ' Developer-defined and SystemData entries are removed from the second list, leaving only
        ' the fields the user fills in; if none remain nothing is written.
        For Each data In dataField
            If IsDeveloperDefined(CStr(data.Key)) OrElse TypeOf data.Value Is SystemData Then
                'Only data which are operantionly neccessary 
                'must be imported
                userDefinedFields.Remove(CStr(data.Key))
            End If
        Next

        If userDefinedFields.Count > 0 Then
            ' An empty table still gets one DataTable element numbered 1 whose values are all
            ' empty, giving a blank template to fill in and import.
            If _fieldData.Rows.Count = 0 Then
                importElement = importStub.CreateElement(_DATA_TABLE_XML)
                AppendAttribute(importStub, importElement, _ROW_XML, 1.ToString)
                parentElement.AppendChild(importElement)

                For index As Integer = 0 To userDefinedFields.Count - 1
                    fieldData = CType(userDefinedFields.Item(index).Value, FieldData)
                    workElement = importStub.CreateElement(_DATA_XML)
                    commandName = MethodManager.Instance.FetchCycleAdapter(_cycleId).GetCommand(CType(fieldData, FieldData).DynamicDataDescriptor.OwnerId).GuiName

                    AppendAttribute(importStub, workElement, _COMMAND_XML, commandName)
                    AppendAttribute(importStub, workElement, _GROUP_XML, CType(fieldData, FieldData).DynamicDataDescriptor.GroupName)
                    AppendAttribute(importStub, workElement, _FIELD_XML, CType(fieldData, FieldData).UiText)

                    columnIndex = _fieldData.ColumnIndexByName(CType(fieldData, FieldData).Id)

                    AppendAttribute(importStub, workElement, _VALUE_XML, "")

                    importElement.AppendChild(workElement)
                Next
            Else
                For row As Integer = 0 To _fieldData.Rows.Count - 1
                    importElement = importStub.CreateElement(_DATA_TABLE_XML)
                    ' Row numbers in the file are 1-based, e.g. matrix row 0 is written as row
                    ' "1"; ImportData subtracts 1 again.
                    AppendAttribute(importStub, importElement, _ROW_XML, (row + 1).ToString)
                    parentElement.AppendChild(importElement)

                    For index As Integer = 0 To userDefinedFields.Count - 1
                        fieldData = CType(userDefinedFields.Item(index).Value, FieldData)
                        workElement = importStub.CreateElement(_DATA_XML)
                        commandName = MethodManager.Instance.FetchCycleAdapter(_cycleId).GetCommand(CType(fieldData, FieldData).DynamicDataDescriptor.OwnerId).GuiName

                        AppendAttribute(importStub, workElement, _COMMAND_XML, commandName)
                        AppendAttribute(importStub, workElement, _GROUP_XML, CType(fieldData, FieldData).DynamicDataDescriptor.GroupName)
                        AppendAttribute(importStub, workElement, _FIELD_XML, CType(fieldData, FieldData).UiText)

                        columnIndex = _fieldData.ColumnIndexByName(CType(fieldData, FieldData).Id)

                        ' ValueToString uses the same text forms as SaveVariable, so the exported
                        ' values can be read back by ConvertAndStoreVariableValue.
                        AppendAttribute(importStub, workElement, _VALUE_XML, ValueToString(_fieldData(row, columnIndex)))

                        importElement.AppendChild(workElement)
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the table contents with the rows of an export-format XML, mapping each Data element
    ''' back to a field through its command, group and field display texts.
    ''' </summary>
    Friend Sub ImportData(ByVal node As Xml.XmlNode)
        Dim dataTableNode As Xml.XmlNode
        Dim command, group, field, val, fldId As String
        Dim column, row, fieldIdx, tableCount As Integer
        Dim dataField As KeyValueList
        Dim fieldData As DataClassifierBase

        dataField = _fields.CreateFieldList

        ' Number of DataTable elements, which sets the valid range of row numbers.
        tableCount = 0
        For Each dataTableNode In node
            If dataTableNode.Name.Equals(_DATA_TABLE_XML) Then
                tableCount += 1
            End If
        Next

        ' The table is cut back to row 0 before importing; row 0 stays and is overwritten by any
        ' imported row numbered 1.
        While _fieldData.Rows.Count > 1
            _fieldData.RemoveRow(1)
        End While

        For Each dataTableNode In node
            If dataTableNode.Name.Equals(_DATA_TABLE_XML) Then
                'Read row number and convert to integer
                row = Integer.Parse(dataTableNode.Attributes(_ROW_XML).Value) - 1
                ' Row numbers must lie between 1 and the number of DataTable elements, e.g. with 3
                ' elements a row of "4" gives index 3 and throws; the rows may appear in any
                ' order.
                If row < 0 OrElse row >= tableCount Then
                    Throw New ImportException(ImportExceptionType.invalidData, _
                                              "CycleDataTable.ImportData: Invalid row index in import file (" & (row + 1).ToString & ").")
                End If

                For Each dataNode As Xml.XmlNode In dataTableNode
                    command = dataNode.Attributes(_COMMAND_XML).Value
                    group = dataNode.Attributes(_GROUP_XML).Value
                    field = dataNode.Attributes(_FIELD_XML).Value
                    val = dataNode.Attributes(_VALUE_XML).Value

                    fldId = GetFieldId(command, group, field)

                    column = _fieldData.ColumnIndexByName(fldId)
                    fieldIdx = dataField.IndexOf(fldId)
                    fieldData = CType(dataField.Item(fieldIdx).Value, DataClassifierBase)

                    ' Adds rows up to the target row so that rows can arrive out of order; AddRow
                    ' carries the constant columns into each new row.
                    While row >= _fieldData.Rows.Count
                        AddRow()
                    End While

                    ' Any conversion failure, including an unexpected boolean text, aborts the
                    ' import with an ImportException naming the value and its command, group and
                    ' field.
                    Try
                        ConvertAndStoreVariableValue(val, fieldData, row, column)
                    Catch ex As Exception
                        Throw New ImportException(ImportExceptionType.invalidData, _
                                                  "CycleDataTable.ImportData: Failed to convert value " & val.ToString & " " & _
                                                   "(Cmd=" & command & " grp=" & group & " fld=" & field & ")", ex)
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Text form used for export, the same as in SaveVariable: Nothing gives an empty string,
    ''' numbers use Str with the leading sign space trimmed, and booleans give "True" or "False".
    ''' </summary>
    Private Shared Function ValueToString(ByVal obj As Object) As String
        If obj Is Nothing Then
            Return ""

        ElseIf TypeOf obj Is String Then
            Return CStr(obj)

        ElseIf TypeOf obj Is Integer Then
            Return Str(obj).Trim

        ElseIf TypeOf obj Is Double Then
            Return Str(obj).Trim

        ElseIf TypeOf obj Is Boolean Then
            If CBool(obj) Then
                Return "True"
            Else
                Return "False"
            End If
        Else
            Throw New ModelException("CycleDataTableValueToString: Unknown handled object type " & obj.GetType.ToString & ".")
        End If
    End Function
#End Region

#Region " Update variable table private helper "
    ''' <summary>
    ''' Drops each column whose field id is missing from the updated list, and also takes that id
    ''' out of the user-defined list so that HasUserDefinedFields and the counts match the remaining
    ''' columns.
    ''' </summary>
    Private Sub RemoveSuperflousColumns(ByVal updatedNameList As ArrayList, ByVal existingNameList As ArrayList)
        Dim existingName As String
        Dim index As Integer

        For idx As Integer = 0 To existingNameList.Count - 1
            existingName = CStr(existingNameList.Item(idx))

            If Not updatedNameList.Contains(existingName) Then
                _fieldData.RemoveColumn(existingName)

                index = _userDefinedFields.IndexOf(existingName)

                'Is it a user defined field --> remove it from the user defined list
                If index >= 0 Then
                    _userDefinedFields.RemoveAt(index)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a column for each new field id and classifies the new FieldData columns as
    ''' developer-defined or user-defined, following the mode the table already has or the
    ''' configured default.
    ''' </summary>
    Private Sub AddNewColumns(ByVal updatedNameList As ArrayList, ByVal existingNameList As ArrayList)
        Dim fieldId As String
        Dim developerDefinedFields As Boolean

        ' An empty table or one holding only system columns takes the configured default mode; no
        ' user-defined fields means developer-defined; all FieldData user-defined means
        ' user-defined; a mixed table takes the default.
        If _fieldData.Columns.Count = 0 Then
            developerDefinedFields = MethodManager.Instance.Configuration.DefaultVariableMethodMode
        Else
            If _fieldData.Columns.Count = SystemDatacount Then
                developerDefinedFields = MethodManager.Instance.Configuration.DefaultVariableMethodMode
            ElseIf _fieldData.Columns.Count > 0 And Not HasUserDefinedFields() = True Then
                developerDefinedFields = True
            ElseIf _fieldData.Columns.Count > 0 And FieldDataCount = UserDefinedFieldsCount() Then
                developerDefinedFields = False
            Else
                developerDefinedFields = MethodManager.Instance.Configuration.DefaultVariableMethodMode
            End If
        End If

        For idx As Integer = 0 To updatedNameList.Count - 1
            fieldId = CStr(updatedNameList.Item(idx))
            If existingNameList.IndexOf(fieldId) = -1 Then
                _fieldData.AddColumn(fieldId)

                ' SystemData columns are added without being classified, so they never enter the
                ' user-defined list.
                If TypeOf _fields.GetField(fieldId) Is FieldData Then
                    'If it is a user field, mark the column as user defined
                    If developerDefinedFields Then
                        SetFieldAsDeveloperDefined(fieldId)
                    Else
                        ' Marking the first user-defined field trims the table to one row, as
                        ' SetFieldAsUserDefined does.
                        SetFieldAsUserDefined(fieldId)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a column index to its field id using the matrix's index-to-name map.
    ''' </summary>
    Private Function ColumnIndexToFieldId(ByVal col As Integer) As String
        Return CStr(_fieldData.GetIndexColumnNameMap.Item(col))
    End Function
#End Region

#Region " Private helper "
    ''' <summary>
    ''' Creates an attribute on the given document and appends it to the element; an attribute with
    ''' the same name already on the element is replaced by the append.
    ''' </summary>
    Private Shared Sub AppendAttribute(ByVal document As Xml.XmlDocument, _
                                       ByVal workElement As Xml.XmlElement, _
                                       ByVal attributeName As String, _
                                       ByVal value As String)
        Dim attribute As Xml.XmlAttribute

        attribute = document.CreateAttribute(attributeName)
        attribute.Value = value

        workElement.Attributes.Append(attribute)
    End Sub
#End Region

End Class
