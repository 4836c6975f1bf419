' Applies a command's variable settings from a key/value list, chooses purpose-specific constraint
' and settings tables from the shared SampleConfiguration instance, and restores the command's own
' state from an XML node. SetVariableStatus switches variables on or off, while the user-defined
' column key registers a new column whose type comes from a trailing marker. Loading reads the
' purpose first, then the kinject count and the usage flags, and finally rebuilds field data for
' every entry in UserDefinedColumns through LoadUsersDefinedColumn. The _duringLoad field is True
' while that restore runs.
Imports Solrato.MethodRun

Partial Public Class Sample
    Inherits Solrato.MethodRun.Model.BaseCommand

#Region "Variables"


    'The number of kinject used when sampleType is SingleCycleKinetics

    'The EvaluationPurpose that can change

    'Indicator if the command is under the load process.

#End Region

#Region "Constants"

#End Region

#Region "Methods connected to model structore, banana and dataclassifier."

    ''' <summary>
    ''' Sets the values specified by variableValuesList to the command.
    ''' </summary>
    ''' <param name="variableValuesList">A list of data holding the variable values to set.</param>
    Public Overrides Sub SetVariableValues(ByVal variableValuesList As Solrato.MethodRun.Util.KeyValueList)

        ' Passed to every AddUsersDefinedColumn call in the loop; the same variable is reused
        ' across iterations rather than reset per entry.
        Dim extraInfo As String = ""

        ' Entries are handled in list order and an empty list changes nothing. An exception part
        ' way through leaves the earlier entries already applied.
        For i As Integer = 0 To variableValuesList.Count - 1
            ' Keys are compared with the default String.Equals, so key names are case-sensitive,
            ' while the values below are compared ignoring case.
            If CType(variableValuesList.Item(i).Key, String).Equals("solution") Then
                ' Only the text YES in any casing enables the variable. For example, "yes" gives
                ' True, while "Y", "true" or an empty string give False; every flag key below
                ' follows this rule.
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_NAME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_NAME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("acidSolution") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_ACID_NAME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_ACID_NAME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("acidificationTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_ACIDIFICATION_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_ACIDIFICATION_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("neutralizationSolution") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_NEUTRALIZATION_NAME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_NEUTRALIZATION_NAME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("flowRate") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_FLOW, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_FLOW, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("contactTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_CONTACT_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_CONTACT_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("dissociationTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_DISSOCIATION_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_DISSOCIATION_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("mixWithSolution") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_MIX_WITH_SOLUTION, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_MIX_WITH_SOLUTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("mixWithFraction") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_MIX_WITH_FRACTION, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_MIX_WITH_FRACTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("stabilizationTimeAfterMix") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_MIX_STABILIZATION_PERIOD, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_MIX_STABILIZATION_PERIOD, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("extraWashSolution") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("stabilizationTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("preDefinedColumn") Then
                ' The value is handed to AddPredefinedColumns as is, and a False result aborts the
                ' whole call with an exception.
                If Not AddPredefinedColumns(CStr(variableValuesList.Item(i).Value)) Then
                    Throw New System.Exception("Not a valid preDefined column")
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("adaptiveWashSolution") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_ADAPTIVE_WASH_SOLUTION, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_ADAPTIVE_WASH_SOLUTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("adaptiveWashValue") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_ADAPTIVE_WASH_VALUE, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_ADAPTIVE_WASH_VALUE, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals(_COMMAND_USER_DEFINED_COLUMN) Then
                ' The search starts at the last character, so it only detects a trailing '#'. For
                ' example, "Conc#" becomes a numeric column and "Conc" a text column. The value
                ' must be non-empty, because the start index is its length minus one.
                If CType(variableValuesList.Item(i).Value, String).IndexOf("#", CType(variableValuesList.Item(i).Value, String).Length - 1, StringComparison.InvariantCulture) > -1 Then
                    ' Drops the trailing '#' so the marker never becomes part of the column name:
                    ' "Conc#" becomes "Conc".
                    Dim newValue As String = CType(variableValuesList.Item(i).Value, String).Remove(CType(variableValuesList.Item(i).Value, String).Length - 1, 1)
                    If Not AddUsersDefinedColumn(newValue, Designer.UserDefinedColumnsControl.dataTypeValue.dataValueNumeric, extraInfo) Then
                        Throw New System.Exception("Not possible to create the userDefinedColumn")
                    End If
                Else
                    ' Without the marker the full value is used unchanged as the column name, with
                    ' a text data type.
                    If Not AddUsersDefinedColumn(CStr(variableValuesList.Item(i).Value), Designer.UserDefinedColumnsControl.dataTypeValue.dataValueText, extraInfo) Then
                        Throw New System.Exception("Not possible to create the userDefinedColumn")
                    End If
                End If

            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("solutionA") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_NAME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_NAME, False)
                End If

            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("solutionAFirstContactTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("solutionASecondContactTime") Then
                If String.Compare(CStr(variableValuesList.Item(i).Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME, True)
                Else
                    Me.SetVariableStatus(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME, False)
                End If
            Else
                ' Any key outside the handled set stops processing here; entries earlier in the
                ' list stay applied.
                Throw New System.Exception("Unknown property!")
            End If

        Next
    End Sub

    Public Overrides Sub CreatePredefinedReportPoints()
        ' Report point creation is delegated entirely to AddReportPoints.
        AddReportPoints()
    End Sub

#End Region

#Region "Purpose"

    ''' <summary>
    ''' Gets the current condition restriction table, depending on what used purpose.
    ''' </summary>
    ''' <returns>KeyValueList with the constraints for the current purpose.</returns>
    Private Function GetCurrentConstraints() As Solrato.MethodRun.Util.KeyValueList
        Dim constraints As Solrato.MethodRun.Util.KeyValueList = Nothing
        ' Each purpose constant selects the matching constraint table from the SampleConfiguration
        ' singleton, so all Sample commands with the same purpose get the same table.
        Select Case Me.Purpose
            Case _PURPOSE_QUALITY
                constraints = SampleConfiguration.Instance.QualityConstraints
            Case _PURPOSE_SPEED
                constraints = SampleConfiguration.Instance.SpeedConstraints
            Case _PURPOSE_SCK
                constraints = SampleConfiguration.Instance.KineticsConstraints
            Case _PURPOSE_SCREENING
                constraints = SampleConfiguration.Instance.ScreeningConstraints
            Case _PURPOSE_BINDING_LEVEL_SCREEN
                constraints = SampleConfiguration.Instance.BindingLevelScreenConstraints
            Case _PURPOSE_BUFFER_INJECTION
                constraints = SampleConfiguration.Instance.BufferInjectionConstraints
            Case Else
                ' An unrecognized purpose is treated as a model error, and the message includes
                ' the purpose value and the concrete command type.
                Throw New Solrato.MethodRun.Model.ModelException("Unknown purpose '" & Me.Purpose.ToString() & "' found during instanciation of the command " & Me.GetType().ToString() & ".")
        End Select

        Return constraints
    End Function

    ''' <summary>
    ''' Gets the current settings depending on the purpose.
    ''' </summary>
    ''' <returns>KeyValueList with current setting for current purpose.</returns>
    Private Function GetCurrentSettings() As Solrato.MethodRun.Util.KeyValueList
        Dim settings As Solrato.MethodRun.Util.KeyValueList = Nothing
        ' Uses the same purpose mapping as GetCurrentConstraints, but with no Case Else. An
        ' unrecognized purpose therefore returns Nothing here instead of raising an exception.
        Select Case Me.Purpose
            Case _PURPOSE_QUALITY
                settings = SampleConfiguration.Instance.QualitySettings
            Case _PURPOSE_SPEED
                settings = SampleConfiguration.Instance.SpeedSettings
            Case _PURPOSE_SCK
                settings = SampleConfiguration.Instance.KineticsSettings
            Case _PURPOSE_SCREENING
                settings = SampleConfiguration.Instance.ScreeningSettings
            Case _PURPOSE_BINDING_LEVEL_SCREEN
                settings = SampleConfiguration.Instance.BindingLevelScreenSettings
            Case _PURPOSE_BUFFER_INJECTION
                settings = SampleConfiguration.Instance.BufferInjectionSettings
        End Select

        Return settings
    End Function

#End Region

#Region "Load and save"

    ''' <summary>
    ''' Loads the command specific data from the XML node.
    ''' </summary>
    ''' <param name="node">XML node</param>
    Private Sub LoadCommandSpecificData(ByVal node As Xml.XmlNode)

        ' Marks the command as loading until the end of this method. It is reset only on normal
        ' completion, so any exception thrown below leaves it True.
        _duringLoad = True

        ' The purpose node is required: if it is absent, SelectSingleNode gives Nothing and
        ' reading InnerText fails. It is applied before any other setting.
        Dim sampleNode As Xml.XmlNode = node.SelectSingleNode(_COMMAND_PURPOSE_ATTRIBUTE_NAME)
        Me.Purpose = sampleNode.InnerText

        ' Optional; older or minimal XML without this node falls back to the configuration's
        ' default evaluation purpose.
        sampleNode = node.SelectSingleNode(_COMMAND_EVALUATION_PURPOSE_ATTRIBUTE_NAME)
        If sampleNode IsNot Nothing Then
            _evaluationPurpose = sampleNode.InnerText
        Else
            _evaluationPurpose = SampleConfiguration.Instance.DefaultEvalutionPurpose
        End If


        ' Optional. With single cycle kinetics the count is set through the NumberOfKinjects
        ' property; otherwise it is written straight to the backing field, bypassing the property.
        ' CInt turns "3" into 3 and fails on non-numeric text.
        sampleNode = node.SelectSingleNode(_COMMAND_NUMBER_OF_KINJECTS_ATTRIBUTE_NAME)
        If sampleNode IsNot Nothing Then
            If Me.UseSingleCycleKinetics Then
                Me.NumberOfKinjects = CInt(sampleNode.InnerText)
            Else
                _numberOfKinjects = CInt(sampleNode.InnerText)
            End If
        End If

        ' Required node. Only the exact texts "True" and "False" are accepted, so "true" or "1"
        ' raise a ModelException; the next required flags follow the same rule.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If sampleNode.InnerText.Equals("True") Then
            Me.Predip = True
        ElseIf sampleNode.InnerText.Equals("False") Then
            Me.Predip = False
        Else
            Throw New Solrato.MethodRun.Model.ModelException("Unknown usePredip setting: " & sampleNode.InnerText)
        End If

        ' The mix flag must be set before the check below, because it decides whether the mix
        ' stabilization node is read at all.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_MIX_ATTRIBUTE_NAME)
        If sampleNode.InnerText.Equals("True") Then
            Me.UseMix = True
        ElseIf sampleNode.InnerText.Equals("False") Then
            Me.UseMix = False
        Else
            Throw New Solrato.MethodRun.Model.ModelException("Unknown useMix setting: " & sampleNode.InnerText)
        End If

        ' When mixing is off, the stabilization node is neither read nor required, and
        ' UseMixStabilizationPeriod keeps its current value.
        If Me.UseMix Then
            sampleNode = node.SelectSingleNode(_COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If sampleNode.InnerText.Equals("True") Then
                Me.UseMixStabilizationPeriod = True
            ElseIf sampleNode.InnerText.Equals("False") Then
                Me.UseMixStabilizationPeriod = False
            Else
                Throw New Solrato.MethodRun.Model.ModelException("Unknown useMixStabilizationPeriod setting: " & sampleNode.InnerText)
            End If
        End If

        ' Required node with the same strict "True"/"False" check.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If sampleNode.InnerText.Equals("True") Then
            Me.UseExtraWash = True
        ElseIf sampleNode.InnerText.Equals("False") Then
            Me.UseExtraWash = False
        Else
            Throw New Solrato.MethodRun.Model.ModelException("Unknown useExtraWash setting: " & sampleNode.InnerText)
        End If

        ' Required node; same strict parsing as the flags above.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If sampleNode.InnerText.Equals("True") Then
            Me.UseStabilizationPeriod = True
        ElseIf sampleNode.InnerText.Equals("False") Then
            Me.UseStabilizationPeriod = False
        Else
            Throw New Solrato.MethodRun.Model.ModelException("Unknown useStabilizationPeriod setting: " & sampleNode.InnerText)
        End If

        ' Optional node. When it is absent the flag is set explicitly to False instead of keeping
        ' its previous value.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_WITH_BUFFER_ATTRIBUTE_NAME)
        If sampleNode IsNot Nothing Then
            If sampleNode.InnerText.Equals("True") Then
                Me.UseExtraWashWithBuffer = True
            ElseIf sampleNode.InnerText.Equals("False") Then
                Me.UseExtraWashWithBuffer = False
            Else
                Throw New Solrato.MethodRun.Model.ModelException("Unknown useExtraWashWithBuffer setting: " & sampleNode.InnerText)
            End If
        Else
            Me.UseExtraWashWithBuffer = False
        End If

        ' Optional like the extra-wash-with-buffer node: absence means False, and present text
        ' other than "True"/"False" is rejected.
        sampleNode = node.SelectSingleNode(_COMMAND_USE_ADAPTIVE_WASH_NAME)
        If sampleNode IsNot Nothing Then
            If sampleNode.InnerText.Equals("True") Then
                Me.UseAdaptiveWash = True
            ElseIf sampleNode.InnerText.Equals("False") Then
                Me.UseAdaptiveWash = False
            Else
                Throw New Solrato.MethodRun.Model.ModelException("Unknown useAdaptiveWash setting: " & sampleNode.InnerText)
            End If
        Else
            Me.UseAdaptiveWash = False
        End If


        ' Column field data is rebuilt only after all flags are restored, so each column is
        ' created on a command whose settings are complete.
        LoadUserDefinedColumnData()

        ' Reached only when every required node was present and valid.
        _duringLoad = False

    End Sub

    ''' <summary>
    ''' Walks UserDefinedColumns, whose keys are column names and whose values are
    ''' UserDefinedValues, and recreates each column's field data according to its stored kind.
    ''' </summary>
    Private Sub LoadUserDefinedColumnData()

        Dim userDefinedvalue As Model.UserDefinedValues
        Dim columnName As String
        For columnIndex As Integer = 0 To Me.UserDefinedColumns.Count - 1
            userDefinedvalue = CType(Me.UserDefinedColumns.Item(columnIndex).Value, Model.UserDefinedValues)
            columnName = CType(Me.UserDefinedColumns.Item(columnIndex).Key, String)

            ' The predefined marker takes precedence, so a predefined column goes to
            ' LoadPredefinedColumns whatever its data type says.
            If userDefinedvalue.PredefinedColumn Then
                LoadPredefinedColumns(columnName)
            ElseIf userDefinedvalue.DataTypeValue = Model.UserDefinedValues.userDefinedDataTypes.dataTypeNumeric Then
                LoadUsersDefinedColumn(columnName, userDefinedvalue.VariableName, Designer.UserDefinedColumnsControl.dataTypeValue.dataValueNumeric)
            Else
                ' Every data type other than numeric is recreated as a text column.
                LoadUsersDefinedColumn(columnName, userDefinedvalue.VariableName, Designer.UserDefinedColumnsControl.dataTypeValue.dataValueText)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Creates field data for one user-defined column, attached to the data classifier of the
    ''' sample name variable. It always returns True, so any failure surfaces as an exception from
    ''' the calls it makes.
    ''' </summary>
    Public Function LoadUsersDefinedColumn(ByVal columnName As String, ByVal variableName As String, ByVal dataValueType As Solrato.MethodRun.Designer.UserDefinedColumnsControl.dataTypeValue) As Boolean

        ' Both column kinds share the classifier Id of the sample name variable, which ties each
        ' user column to that variable's data.
        Dim dataClassifierId As String = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
        Dim dynamicDataDescriptor As Model.DynamicDataDescriptor
        If dataValueType = Designer.UserDefinedColumnsControl.dataTypeValue.dataValueNumeric Then
            ' The descriptor arguments match those in the text branch; only the value object
            ' passed to CreateFieldData differs between the two kinds.
            dynamicDataDescriptor = New Model.DynamicDataDescriptor(Me.Id, Model.DynamicDataOwnerType.Command, variableName, Model.DynamicDataVaries.CanVary, Model.DynamicDataScope.internal, Model.DynamicDataType.UserDefinedColumn, True, columnName, 5, _COMMAND_USER_DEFINED_COLUMN, False, dataClassifierId, Model.SolutionType.NotASolution)
            Dim freeValue As Model.FloatRangeValue = New Model.FloatRangeValue()
            ' Min and max span the whole Double range, so a numeric user column accepts any finite
            ' value.
            freeValue.Min = Double.MinValue
            freeValue.Max = Double.MaxValue

            ' The field is created with MethodDefinition visibility, under the command's name,
            ' with the column name as its label argument.
            Me.CreateFieldData(dynamicDataDescriptor, freeValue, Me.Name, True, columnName, Model.FieldDataVisibility.MethodDefinition)
        Else
            dynamicDataDescriptor = New Model.DynamicDataDescriptor(Me.Id, Model.DynamicDataOwnerType.Command, variableName, Model.DynamicDataVaries.CanVary, Model.DynamicDataScope.internal, Model.DynamicDataType.UserDefinedColumn, True, columnName, 5, _COMMAND_USER_DEFINED_COLUMN, False, dataClassifierId, Model.SolutionType.NotASolution)
            ' Text columns get an empty StringValue with no range limits.
            Dim freeValue As Model.StringValue = New Model.StringValue()
            Me.CreateFieldData(dynamicDataDescriptor, freeValue, Me.Name, True, columnName, Model.FieldDataVisibility.MethodDefinition)
        End If
        ' No path in this method returns False.
        Return True
    End Function

#End Region

End Class
