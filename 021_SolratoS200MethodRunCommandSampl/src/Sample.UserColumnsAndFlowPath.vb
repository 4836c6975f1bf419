' Manages a sample command's user-defined evaluation columns, its flow-path choices and its
' keyword output. AddUsersDefinedColumn checks a name, then creates a field stored under "sample_"
' plus the name and records a UserDefinedValues entry keyed by the bare name. The listing methods,
' GetUserDefinedColumnFieldByColumnName and GetKeyWords all read those two records back, so both
' must stay in step. The flow-path methods branch on the detection mode read from
' _detectionAdapter. The position-property overrides match columns to positions by single trailing
' digits, and GenerateMDLCode picks the mixed or unmixed generator by UseMix.
Imports System.Text

Imports Solrato.MethodRun.Model
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer

Partial Public Class Sample
    Inherits BaseCommand

#Region "Fields" '*********************************************************************

#End Region 'Fields *******************************************************************

#Region "User Defined Column"
    ''' <summary>
    ''' Deletes a user defined column.
    ''' </summary>
    ''' <param name="columnName">String: Name of Column to delete</param>
    ''' <returns>Boolean: True if sucess deleting user defined column, false if fail</returns>
    Public Function DeleteUserDefinedColumn(ByVal columnName As String) As Boolean
        ' Only the base removal is called here, and its result is passed straight back to the
        ' caller.
        Return MyBase.RemoveUserDefinedColumn(columnName)
    End Function
    ''' <summary>
    ''' Adds a user defined column.
    ''' First it checks the column isn't already present.
    ''' </summary>
    ''' <param name="columnName">String: Name of Column to add</param>
    ''' <param name="dataValueType">UserDefinedColumnsControl.dataTypeValue: data type value</param>
    ''' <param name="errorMessage">String: Error Message</param>
    ''' <returns>Boolean: True if sucess adding user defined column, false if fail</returns>
    Public Function AddUsersDefinedColumn(ByVal columnName As String, ByVal dataValueType As UserDefinedColumnsControl.dataTypeValue, ByRef errorMessage As String) As Boolean
        ' The checks run in a fixed order: duplicate, reserved predefined name, length, then clash
        ' with an original variable. The first failure sets errorMessage and returns False before
        ' anything is created.
        If MyBase.UserDefinedColumns.Contains(columnName) Then
            errorMessage = "The evaluation variable '" & columnName & "' already exists."
            Return False
        End If

        ' CheckList is includes predefined columns.
        If IsIncludedInPredefinedColumns(columnName) Then
            errorMessage = "The variable name '" & columnName & "' is reserved and may not be used."
            Return False
        End If

        ' The "sample_" prefix is the lookup key the field is stored under, which
        ' GetUserDefinedColumnFieldByColumnName rebuilds the same way.
        Dim variableName As String = "sample_" + columnName

        ' The limit applies to the whole identifier, the sample identifier plus "_" plus the
        ' column name. For example, a 10-character identifier leaves at most 20 characters for the
        ' name, because 10 + 1 + 20 = 31.
        If (GetSampleIdentifierForMethod() & "_" & columnName).Length > 31 Then
            errorMessage = "The name of the evaluation variable may not exceed " & CStr(31 - _COMMAND_NAME.Length) & " characters."
            Return False
        End If

        ' This test uses the prefixed name, so it catches a clash with an existing original
        ' variable of the command rather than with another column.
        If IsIncludedInOriginalVariables(variableName) Then
            errorMessage = "The name '" & columnName & "' may not be used."
            Return False
        End If

        ' Type specific information, the model data.
        'UserDefinedValues contains the variable name and whether the dataTypeValue is text or Numeric
        'Only Static Text or Static Numeric can be selected for sample
        Dim sampleNameFieldId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
        ' Any value other than dataValueNumeric takes the text branch, so text is the fallback
        ' type.
        If dataValueType = UserDefinedColumnsControl.dataTypeValue.dataValueNumeric Then
            Dim newDyndController As New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, variableName, DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, True, columnName, 5, _COMMAND_USER_DEFINED_COLUMN, False, sampleNameFieldId, SolutionType.NotASolution)

            ' A numeric column starts with a range spanning the full Double range, so it places no
            ' bound of its own on entered values.
            Dim newFloatRangeValue As New FloatRangeValue()
            newFloatRangeValue.Min = Double.MinValue
            newFloatRangeValue.Max = Double.MaxValue
            CreateFieldData(newDyndController, newFloatRangeValue, Me.Name, True, columnName, FieldDataVisibility.MethodDefinition)

            Dim valueColumn As New UserDefinedValues
            valueColumn.VariableName = variableName
            valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
            valueColumn.PredefinedColumn = False
            ' The column is registered under the bare name with PredefinedColumn False, which puts
            ' it in GetUserDefinedSampleColumns and not in GetPredefinedVariableColumns.
            MyBase.AddUserDefinedColumn(columnName, valueColumn)
        Else
            Dim newDyndController As New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, variableName, DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, True, columnName, 5, _COMMAND_USER_DEFINED_COLUMN, False, sampleNameFieldId, SolutionType.NotASolution)

            Dim newStringValue As New Solrato.MethodRun.Model.StringValue()
            ' Both branches build the same descriptor; only the value object (StringValue here,
            ' FloatRangeValue above) and the recorded data type differ.
            CreateFieldData(newDyndController, newStringValue, Me.Name, True, columnName, FieldDataVisibility.MethodDefinition)

            Dim valueColumn As New UserDefinedValues
            valueColumn.VariableName = variableName
            valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText
            valueColumn.PredefinedColumn = False
            MyBase.AddUserDefinedColumn(columnName, valueColumn)
        End If

        ' True is reached only after the field data and the column entry have both been added.
        Return True
    End Function
    ''' <summary>
    ''' Gets the User Defined Sample Columns for this Command
    ''' </summary>
    ''' <returns>KeyValueList: of col names and datatypes of the user defined columns</returns>
    Public Function GetUserDefinedSampleColumns() As KeyValueList
        ' Returns entries in the order of UserDefinedColumns, each mapping the column key to
        ' "Text" or "Numeric".
        Dim sampleColumns As New KeyValueList
        ' dataType is declared outside the loop. A column whose type is neither text nor numeric
        ' keeps the label of the previous matching column, or "" if it is the first.
        Dim dataType As String = ""
        'user defined columns for this command
        For indexCol As Integer = 0 To (Me.UserDefinedColumns.Count - 1) Step 1
            Dim valueColumn As UserDefinedValues = CType(Me.UserDefinedColumns.Item(indexCol).Value, UserDefinedValues)
            If Not valueColumn.PredefinedColumn Then 'add only sample user defined columns
                If valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText Then
                    dataType = "Text"
                ElseIf valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric Then
                    dataType = "Numeric"
                End If
                sampleColumns.Add(CStr(Me.UserDefinedColumns.Item(indexCol).Key), dataType)
            End If
        Next
        Return sampleColumns
    End Function
    ''' <summary>
    ''' Gets the predefined variable Columns.
    ''' </summary>
    ''' <returns>KeyValueList: of col names and datatypes of the predefined columns</returns>
    Public Function GetPredefinedVariableColumns() As KeyValueList
        ' This mirrors GetUserDefinedSampleColumns with the opposite PredefinedColumn filter, so
        ' the two lists together cover every column.
        Dim predefColumns As New KeyValueList
        Dim dataType As String = ""
        For indexCol As Integer = 0 To (Me.UserDefinedColumns.Count - 1) Step 1
            Dim valueColumn As UserDefinedValues = CType(Me.UserDefinedColumns.Item(indexCol).Value, UserDefinedValues)
            If valueColumn.PredefinedColumn Then ' Predefined Column
                If valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText Then
                    dataType = "Text"
                ElseIf valueColumn.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric Then
                    dataType = "Numeric"
                End If
                predefColumns.Add(CStr(Me.UserDefinedColumns.Item(indexCol).Key), dataType)
            End If
        Next
        Return predefColumns
    End Function
#End Region
#Region "Update Method"
    ''' <summary>
    ''' Gets all the original potential variables for this command
    ''' </summary>
    ''' <returns>arraylist of original field data</returns>
    Public Function GetCommandOriginalVariables() As ArrayList
        ' Collects the command's own FieldData entries, leaving out solution fields, user-defined
        ' column fields and, for buffer injection, the dissociation time field.
        Dim variables As New ArrayList
        Dim fieldDataCol As KeyValueList
        Dim dynData As FieldData
        Dim dataType As DynamicDataType
        'dissociation time must not be variable in BufferInjection so set IsVariable false
        Dim dissociationData As FieldData = TryCast(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)

        ' The field list comes from the cycle's fields filtered by this command's Id; entries that
        ' are not FieldData are skipped by the TryCast below.
        fieldDataCol = Me.CycleReference.GetFields.CreateFieldList(Me.Id)
        For field As Integer = 0 To (fieldDataCol.Count - 1) Step 1
            dynData = TryCast(fieldDataCol.Item(field).Value, FieldData)
            If dynData IsNot Nothing Then
                ' For buffer injection the dissociation time field is changed in place to
                ' non-variable before being skipped, so calling this method also changes that
                ' field.
                If Me.Purpose.Equals(_PURPOSE_BUFFER_INJECTION) AndAlso dissociationData.Id.Equals(dynData.Id) Then
                    dynData.IsVariable = False
                    Continue For
                End If
                dataType = dynData.DynamicDataDescriptor.TypeOfData
                ' Solution fields are dropped because they are not offered as original variables.
                Select Case dataType
                    Case DynamicDataType.Solution
                        Continue For
                End Select
                Select Case dataType
                    ' Columns made by AddUsersDefinedColumn are typed UserDefinedColumn, so they never
                    ' appear among the original variables.
                    Case DynamicDataType.UserDefinedColumn 'userdefined columns
                        Continue For
                End Select
                variables.Add(dynData)
            End If
        Next
        Return variables
    End Function
#End Region

#Region "Get Flow Path"
    '''<summary>
    ''' Gets all current flow path values, they are dynamic and depend on the detection mode for the cycle.
    ''' </summary>
    ''' <returns>ArrayList: list of flow paths to populate combo box with</returns>
    Friend Function GetCurrentFlowPathValues() As ArrayList
        ' A single detection gives one "-" entry, dual and multi give the available values of
        ' their flow-cell set, and any other detection mode gives an empty list.
        Dim values As New ArrayList
        Dim currentDetection As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
        ' Mode names are compared without regard to case, so the stored detection text may differ
        ' in case from the constants.
        If [String].Compare(currentDetection.Value.ToString, _DETECTION_SINGLE, StringComparison.OrdinalIgnoreCase) = 0 Then
            values.Add("-")
        ElseIf [String].Compare(currentDetection.Value.ToString, _DETECTION_DUAL, StringComparison.OrdinalIgnoreCase) = 0 Then
            Dim flowPaths As StaticSetValue = CType(_detectionAdapter.GetDetectionValue("FlowCellDual").Value, StaticSetValue)
            For i As Integer = 0 To (flowPaths.AvailableValues.Count - 1) Step 1
                values.Add(CStr(flowPaths.AvailableValues.Item(i).Value))
            Next
        ElseIf [String].Compare(currentDetection.Value.ToString, _DETECTION_MULTI, StringComparison.OrdinalIgnoreCase) = 0 Then
            Dim flowPaths As StaticSetValue = CType(_detectionAdapter.GetDetectionValue("FlowCellMulti").Value, StaticSetValue)
            For i As Integer = 0 To (flowPaths.AvailableValues.Count - 1) Step 1
                values.Add(CStr(flowPaths.AvailableValues.Item(i).Value))
            Next
        End If
        Return values
    End Function
    '''<summary>
    ''' Get the current MDL code format of the specific flow path value
    ''' </summary>
    ''' <returns>String: flow path or paths in MDL format</returns>
    Private Function GetFlowPathMDLCode() As String
        Dim flowpath As String = ""
        ' The selected flow path is read up front, although only the dual and multi branches use
        ' it.
        Dim selValue As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

        Dim dataItem As DataClassifierBase
        Dim da As DetectionAdapter = _detectionAdapter
        Dim curDetection As DataClassifierBase = da.GetDetectionValue("Detection")

        ' Single detection ignores the selected flow path and returns the detection's own set
        ' value.
        If [String].Compare(curDetection.Value.ToString, _DETECTION_SINGLE, StringComparison.OrdinalIgnoreCase) = 0 Then
            dataItem = da.GetDetectionValue("DetectionSingle")
            flowpath = CType(dataItem.Value, StaticSetValue).Value
        ElseIf [String].Compare(curDetection.Value.ToString, _DETECTION_DUAL, StringComparison.OrdinalIgnoreCase) = 0 Then
            dataItem = da.GetDetectionValue("DetectionDual")

            ' In dual mode the selection picks one channel of the detected pair. For example, with
            ' the pair "1,2" or "2-1", first gives "1", second gives "2" and both gives "1,2";
            ' with "3,4" or "4-3" they give "3", "4" and "3,4".
            If [String].Compare(selValue, _FLOWPATH_DUAL_FIRST, StringComparison.OrdinalIgnoreCase) = 0 Then
                If CType(dataItem.Value, StaticSetValue).Value.Equals("1,2") Or CType(dataItem.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowpath = "1"
                ElseIf CType(dataItem.Value, StaticSetValue).Value.Equals("3,4") Or CType(dataItem.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowpath = "3"
                End If
            ElseIf [String].Compare(selValue, _FLOWPATH_DUAL_SECOND, StringComparison.OrdinalIgnoreCase) = 0 Then
                If CType(dataItem.Value, StaticSetValue).Value.Equals("1,2") Or CType(dataItem.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowpath = "2"
                ElseIf CType(dataItem.Value, StaticSetValue).Value.Equals("3,4") Or CType(dataItem.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowpath = "4"
                End If
            ElseIf [String].Compare(selValue, _FLOWPATH_DUAL_BOTH, StringComparison.OrdinalIgnoreCase) = 0 Then
                If CType(dataItem.Value, StaticSetValue).Value.Equals("1,2") Or CType(dataItem.Value, StaticSetValue).Value.Equals("2-1") Then
                    flowpath = "1,2"
                ElseIf CType(dataItem.Value, StaticSetValue).Value.Equals("3,4") Or CType(dataItem.Value, StaticSetValue).Value.Equals("4-3") Then
                    flowpath = "3,4"
                End If
            End If
        ElseIf [String].Compare(curDetection.Value.ToString, _DETECTION_MULTI, StringComparison.OrdinalIgnoreCase) = 0 Then
            ' In multi mode the selected value is returned as it stands; a combination not matched
            ' above leaves the result as "".
            flowpath = selValue
        End If
        Return flowpath
    End Function
#End Region

#Region "Update position variable properties"


    Public Function GetUserDefinedColumnFieldByColumnName(ByVal columnName As String) As DataClassifierBase
        ' Builds the same "sample_" key that AddUsersDefinedColumn used when it created the field.
        Return Me.GetDataClassifierObject("sample_" & columnName)
    End Function

    Public Overloads Overrides Function AddUserDefinedColumnToPositionVariableProperties(ByVal posItem As PositionItem, ByVal userdefinedColumn As System.Collections.DictionaryEntry) As Boolean
        Dim addColumn As Boolean

        ' The configured name of the concentration predefined column marks columns that belong to
        ' one position only.
        Dim flagValueOrVariableName As String = CType(SampleConfiguration.Instance.PredefinedColumns.ItemValue("concentration"), String)
        Dim userDefinedColumnName As String = userdefinedColumn.Key.ToString()

        If posItem.positionField.Contains("sample_pos_#") Then
            ' The position number is taken from the last character of positionField, so it
            ' supports only one digit, from 0 to 9. Longer numbers or a non-digit make CInt fail.
            Dim positionIndex As Integer = CInt(posItem.positionField.Substring(posItem.positionField.Length - 1))
            If userDefinedColumnName.Contains(flagValueOrVariableName) Then
                ' The column's position number is the single character just before ")". For a key
                ' like "X(2)" holding the configured name, the digit 2 is read, and the column is
                ' added only for a position field ending in 2.
                Dim flaggedIndexConcentration As Integer = CInt(userDefinedColumnName.Substring(userDefinedColumnName.IndexOf(")", StringComparison.InvariantCulture) - 1, 1))
                addColumn = positionIndex = flaggedIndexConcentration
            Else
                addColumn = True
            End If
        ElseIf posItem.positionField.Contains("conc1_#") Then
            ' The conc1_# branch applies the same digit match, comparing the concentration flag
            ' with the field's trailing digit.
            Dim sampleFlagValue As Integer = CInt(posItem.positionField.Substring(posItem.positionField.Length - 1))
            If userDefinedColumnName.Contains(flagValueOrVariableName) Then
                Dim flagValueConcentration As Integer = CInt(userDefinedColumnName.Substring(userDefinedColumnName.IndexOf(")", StringComparison.InvariantCulture) - 1, 1))
                addColumn = sampleFlagValue = flagValueConcentration
            Else
                addColumn = True
            End If
        ElseIf posItem.positionField.Contains("sample_predip_pos_#") Then
            Dim positionIndex As Integer = CInt(posItem.positionField.Substring(posItem.positionField.Length - 1))
            If userDefinedColumnName.Contains(flagValueOrVariableName) Then
                Dim preDipPositionIndex As Integer = CInt(userDefinedColumnName.Substring(userDefinedColumnName.IndexOf(")", StringComparison.InvariantCulture) - 1, 1))
                addColumn = positionIndex = preDipPositionIndex
            Else
                addColumn = True
            End If
        Else
            ' Position fields of any other kind get every column.
            addColumn = True
        End If

        Return addColumn
    End Function

    ''' <summary>
    ''' Gives the display key for a column at a position, dropping the "(n)" suffix only when n
    ''' matches the position's trailing digit. The conc1_# fields are not handled here, so they keep
    ''' the full key.
    ''' </summary>
    Public Overloads Overrides Function GetUserdefinedColumnKeyForPositionVariableProperties(ByVal posItem As PositionItem, ByVal userdefinedColumn As System.Collections.DictionaryEntry) As String
        Dim flagValueOrVariableName As String = CType(SampleConfiguration.Instance.PredefinedColumns.ItemValue("concentration"), String)
        Dim userDefinedColumnName As String = userdefinedColumn.Key.ToString()
        Dim userdefinedColumnKey As String

        If posItem.positionField.Contains("sample_pos_#") Then
            Dim positionIndex As Integer = CInt(posItem.positionField.Substring(posItem.positionField.Length - 1))
            If userDefinedColumnName.Contains(flagValueOrVariableName) Then
                Dim flaggedIndexConcentration As Integer = CInt(userDefinedColumnName.Substring(userDefinedColumnName.IndexOf(")", StringComparison.InvariantCulture) - 1, 1))
                If positionIndex = flaggedIndexConcentration Then
                    ' For example, the key "X(2)" at a field ending in 2 becomes "X". At a field
                    ' ending in 3 it stays "X(2)".
                    userdefinedColumnKey = userdefinedColumn.Key.ToString.Replace("(" & CStr(flaggedIndexConcentration) & ")", "")
                Else
                    userdefinedColumnKey = userdefinedColumn.Key.ToString
                End If
            Else
                userdefinedColumnKey = userdefinedColumn.Key.ToString
            End If
        ElseIf posItem.positionField.Contains("sample_predip_pos_#") Then
            Dim positionIndex As Integer = CInt(posItem.positionField.Substring(posItem.positionField.Length - 1))
            If userDefinedColumnName.Contains(flagValueOrVariableName) Then
                Dim flaggedIndexConcentration As Integer = CInt(userDefinedColumnName.Substring(userDefinedColumnName.IndexOf(")", StringComparison.InvariantCulture) - 1, 1))
                If positionIndex = flaggedIndexConcentration Then
                    userdefinedColumnKey = userdefinedColumn.Key.ToString.Replace("(" & CStr(flaggedIndexConcentration) & ")", "")
                Else
                    userdefinedColumnKey = userdefinedColumn.Key.ToString
                End If
            Else
                userdefinedColumnKey = userdefinedColumn.Key.ToString
            End If
        Else
            userdefinedColumnKey = userdefinedColumn.Key.ToString
        End If
        ' A leading "#" is removed after the suffix step, so "#X(2)" at position 2 ends up as "X".
        If userdefinedColumnKey.StartsWith("#", StringComparison.InvariantCulture) Then
            Return userdefinedColumnKey.Substring(1)
        Else
            Return userdefinedColumnKey
        End If

    End Function
#End Region

#Region "Overrides"

    ''' <summary>
    ''' The choice depends only on UseMix; each generator is expected to produce the whole MDL text
    ''' for this command.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String
        If Me.UseMix Then
            Return GenerateMethodWithMix()
        Else
            Return GenerateMethodWithoutMix()
        End If
    End Function

    Public Overrides Function GetKeyWords() As String
        Dim str As New StringBuilder()

        Dim keyWordText As String = ""
        Dim dataField As FieldData
        Dim ud As String
        Dim infix As String
        Dim sampleCapture As Capture = Nothing

        ' keyWordText holds the opening "KEYWORD" and a quote plus the sample identifier; each
        ' keyword appends its own suffix and the closing quote.
        Dim sampleSuffix As String = GetSampleIdentifierForMethod()
        keyWordText = "KEYWORD " & Chr(34) & sampleSuffix
        dataField = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData)
        ' A variable sample name is written as its parameter identifier without "#" and without
        ' quotes; a fixed name is written as the quoted SampleName.
        If dataField.IsVariable Then
            str.Append((keyWordText & "_Sample" & Chr(34) & " " & dataField.ParameterIdentifier.Replace("#", "")).Trim())
        Else
            str.Append(keyWordText & "_Sample" & Chr(34) & " " & Chr(34) & SampleName & Chr(34))
        End If

        ' Ligand names for flow cells 1 to 4 start from the method manager defaults and may be
        ' replaced below.
        Dim largestLigandNameFC1 As String = MethodManager.Instance.GetLigandName(1, 1)
        Dim largestLigandNameFC2 As String = MethodManager.Instance.GetLigandName(2, 1)
        Dim largestLigandNameFC3 As String = MethodManager.Instance.GetLigandName(3, 1)
        Dim largestLigandNameFC4 As String = MethodManager.Instance.GetLigandName(4, 1)

        Dim adapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)
        Dim commandInformationList As ArrayList = adapter.GetListOfCommandInformation
        Dim commandInfo As CommandInformation
        ' Only commands placed before this one in the cycle are scanned, because the loop exits on
        ' reaching this command's Id. A later Capture overwrites an earlier one, and an empty
        ' argument keeps the previous name for that flow cell.
        For i As Integer = 0 To commandInformationList.Count - 1
            commandInfo = CType(commandInformationList(i), CommandInformation)
            If (commandInfo.CommandId = MyBase.Id) Then
                Exit For
            Else
                sampleCapture = TryCast(adapter.GetCommand(commandInfo.CommandId), Capture)
                If sampleCapture IsNot Nothing Then
                    Dim ligandName As String = sampleCapture.CaptureSolutionArgument(1)
                    If ligandName.Length > 0 Then largestLigandNameFC1 = ligandName

                    ligandName = sampleCapture.CaptureSolutionArgument(2)
                    If ligandName.Length > 0 Then largestLigandNameFC2 = ligandName

                    ligandName = sampleCapture.CaptureSolutionArgument(3)
                    If ligandName.Length > 0 Then largestLigandNameFC3 = ligandName

                    ligandName = sampleCapture.CaptureSolutionArgument(4)
                    If ligandName.Length > 0 Then largestLigandNameFC4 = ligandName
                End If
            End If
        Next

        ' A ligand name set on this command replaces all four flow-cell names, taking priority
        ' over both the defaults and any earlier Capture.
        If Me._ligandName IsNot Nothing Then
            largestLigandNameFC1 = Me._ligandName
            largestLigandNameFC2 = Me._ligandName
            largestLigandNameFC3 = Me._ligandName
            largestLigandNameFC4 = Me._ligandName
        End If

        ' Each ligand line starts with a newline, so the whole text has lines separated by
        ' newlines and no trailing newline.
        str.Append(Environment.NewLine & "KEYWORD " & Chr(34) & "FC1_" & sampleSuffix & "_Ligand" & Chr(34) & " " & QuoteIfNeeded(largestLigandNameFC1))
        str.Append(Environment.NewLine & "KEYWORD " & Chr(34) & "FC2_" & sampleSuffix & "_Ligand" & Chr(34) & " " & QuoteIfNeeded(largestLigandNameFC2))
        str.Append(Environment.NewLine & "KEYWORD " & Chr(34) & "FC3_" & sampleSuffix & "_Ligand" & Chr(34) & " " & QuoteIfNeeded(largestLigandNameFC3))
        str.Append(Environment.NewLine & "KEYWORD " & Chr(34) & "FC4_" & sampleSuffix & "_Ligand" & Chr(34) & " " & QuoteIfNeeded(largestLigandNameFC4))

        ' The mix-solution keyword appears only when UseMix is set, matching the generator choice
        ' in GenerateMDLCode.
        If Me.UseMix Then
            dataField = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData)
            If dataField.IsVariable Then
                str.Append(Environment.NewLine & keyWordText & "_MixSolution" & Chr(34) & " " & dataField.ParameterIdentifier.Replace("#", "").Trim())
            Else
                str.Append(Environment.NewLine & keyWordText & "_MixSolution" & Chr(34) & " " & QuoteIfNeeded(MixWithSolution))
            End If
        End If

        ' Every column in UserDefinedColumns gets a keyword, predefined ones included, and its
        ' field is found through the stored VariableName rather than the column key.
        For i As Integer = 0 To MyBase.UserDefinedColumns.Count - 1 Step 1
            ud = CType(MyBase.UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            dataField = CType(GetDataClassifierObject(ud), FieldData)
            infix = dataField.DynamicDataDescriptor.KeywordPattern
            ' Numeric columns, which hold a FloatRangeValue, get "#" added inside the quoted
            ' keyword name. For identifier S and pattern P this gives "KEYWORD "S_P#" id", against
            ' "KEYWORD "S_P" id" for text columns.
            If TypeOf dataField.Value Is FloatRangeValue Then
                str.Append(Environment.NewLine & (keyWordText & "_" & infix & "#" & Chr(34) & " " & dataField.ParameterIdentifier.Replace("#", "")).Trim())
            Else
                str.Append(Environment.NewLine & (keyWordText & "_" & infix & Chr(34) & " " & dataField.ParameterIdentifier.Replace("#", "")).Trim())
            End If
        Next

        Return str.ToString()
    End Function
#End Region
End Class
