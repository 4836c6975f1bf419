' Builds the text and per-cycle data that describe a sample command, and loads its settings from a
' list of default values. GetCommandSummary joins the sample name, contact and dissociation times
' and purpose-specific parts into one line. Wherever a field is marked variable, it shows the
' varies-by-cycle text instead. GetCommandDataForCycle takes one cycle's values keyed by field id
' and returns labelled entries for the variable fields whose features are switched on, then every
' user-defined column. SetDefaultValues assigns each recognised attribute in a key/value list to
' its property, and both reporting methods then read the Purpose and Use flags, some of which it
' sets.
Imports Solrato.MethodRun.Util
Imports System.Globalization
Imports System.Text
Imports Solrato.MethodRun.Model

Partial Public Class Sample
    Inherits BaseCommand

#Region "Private constants"

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Parts are appended in a fixed order: sample, purpose extras, contact time, then either the
    ''' post-sample time or the dissociation time. For example, a fixed name "S1", contact time 120,
    ''' dissociation time 600, a purpose that is neither SCK nor buffer injection, and
    ''' UseDissociationTime on give "S1" &amp; separator &amp; "120s" &amp; separator &amp; "600s".
    ''' </summary>
    Public Overrides Function GetCommandSummary() As String
        Dim commandSummaryBuilder As String
        ' A variable sample name has no single value, because each cycle supplies its own, so the
        ' varies-by-cycle text stands in for SampleName.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).IsVariable Then
            commandSummaryBuilder = _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR
        Else
            commandSummaryBuilder = SampleName & _TEXT_SUMMARY_SEPARATOR
        End If

        ' The kinject count is formatted with the current culture and used as the lookup key in
        ' NumberOfKinjectSettings, so the setting keys must match that formatting. The item found
        ' is inserted before " conc, ".
        If System.String.Equals(Purpose, _PURPOSE_SCK) Then
            commandSummaryBuilder = commandSummaryBuilder & CStr(NumberOfKinjectSettings().ItemValue(NumberOfKinjects.ToString(CultureInfo.CurrentCulture))) & " conc, "
        End If
        ' Buffer injection puts solution A's pre-sample contact time ahead of the main contact
        ' time. This check calls Equals on Purpose itself, so Purpose must not be Nothing here;
        ' the shared String.Equals above has no such need.
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            commandSummaryBuilder = commandSummaryBuilder & SolutionAFirstContactTime & "s" & _TEXT_SUMMARY_SEPARATOR
        End If

        ' Contact time is always reported and, unlike the last part, is always followed by the
        ' separator.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            commandSummaryBuilder = commandSummaryBuilder & _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR

        Else
            commandSummaryBuilder = commandSummaryBuilder & ContactTime & "s" & _TEXT_SUMMARY_SEPARATOR
        End If
        ' Buffer injection ends with the post-sample time and skips dissociation even when
        ' UseDissociationTime is set. If neither branch applies, the string ends with the
        ' separator added after the contact time.
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            commandSummaryBuilder = commandSummaryBuilder & SolutionASecondContactTime & "s"
        ElseIf UseDissociationTime Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).IsVariable Then
                commandSummaryBuilder = commandSummaryBuilder & _TEXT_VARIES_BY_CYCLE

            Else
                commandSummaryBuilder = commandSummaryBuilder & DissociationTime & "s"
            End If
        End If

        Return commandSummaryBuilder
    End Function

    ''' <summary>
    ''' Each variable field's Id is the key used to find that field's value in commandValues. The
    ''' value is stored under a label built from Name, NameIdentifier and a fixed description. For
    ''' example, Name "Sample", NameIdentifier "1" and a variable contact time whose id maps to "60"
    ''' give the entry "Sample 1 Contact time (s)" = "60". Non-variable fields are left out, except
    ''' the solution.
    ''' </summary>
    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList

        Dim cycleKeyValueList As New KeyValueList(True)

        Dim dataId As String
        Dim dataValue As String

        ' The solution entry is always added, using this cycle's value when the name is variable
        ' and the fixed SampleName otherwise, so every cycle carries a solution.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).IsVariable Then
            dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).Id
            dataValue = CStr(commandValues.ItemValue(dataId))
            cycleKeyValueList.Add(Name & " " & NameIdentifier & " Solution", dataValue)
        Else
            cycleKeyValueList.Add(Name & " " & NameIdentifier & " Solution", SampleName)
        End If

        ' A fixed contact time adds no entry, because it is the same in every cycle.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable Then
            dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            dataValue = CStr(commandValues.ItemValue(dataId))
            cycleKeyValueList.Add(Name & " " & NameIdentifier & " Contact time (s)", dataValue)
        End If

        ' The feature flag is checked first, so a field marked variable is still left out while
        ' its feature is off.
        If UseDissociationTime Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Dissociation time (s)", dataValue)
            End If
        End If
        ' Flow rate is not behind any feature flag and is added whenever it is variable.
        If CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).IsVariable Then
            dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Id
            dataValue = CStr(commandValues.ItemValue(dataId))
            cycleKeyValueList.Add(Name & " " & NameIdentifier & " Flow rate (µl/min)", dataValue)
        End If
        ' Mix solution and mix fraction are added only while UseMix is on, each one independently
        ' of the other.
        If UseMix Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Mix solution", dataValue)
            End If

            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Mix fraction (%)", dataValue)

            End If
            ' The mix stabilization period needs both UseMix and UseMixStabilizationPeriod before
            ' its variable value is added.
            If UseMixStabilizationPeriod Then
                If CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).IsVariable Then
                    dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).Id
                    dataValue = CStr(commandValues.ItemValue(dataId))
                    cycleKeyValueList.Add(Name & " " & NameIdentifier & " Mix stabilization period (s)", dataValue)
                End If
            End If

        End If

        ' The extra wash solution is added only while UseExtraWash is on.
        If UseExtraWash Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Extra wash solution", dataValue)
            End If
        End If
        ' The stabilization period is added only while UseStabilizationPeriod is on.
        If UseStabilizationPeriod Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Stabilization period (s)", dataValue)
            End If
        End If

        ' The flanking solution A fields are reported only for the buffer-injection purpose, which
        ' matches the parts GetCommandSummary adds for it.
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Flanking solution (A)", dataValue)
            End If
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Pre-sample contact time", dataValue)
            End If
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Post-sample contact time", dataValue)
            End If
        End If
        'Get adaptive wash solution and value
        If UseAdaptiveWash Then
            ' The adaptive wash solution and value are each added only when UseAdaptiveWash is on
            ' and that field is variable.
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Adaptive wash solution", dataValue)
            End If
            If CType(MyBase.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData).IsVariable Then
                dataId = CType(MyBase.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData).Id
                dataValue = CStr(commandValues.ItemValue(dataId))
                cycleKeyValueList.Add(Name & " " & NameIdentifier & " Adaptive wash value (RU)", dataValue)
            End If
        End If
        'User defined column data
        Dim fieldVariableName As String
        Dim key As StringBuilder
        ' User-defined columns come after all built-in entries and are added on every call, one
        ' entry per column, whether or not they are variable. Each value is found through the
        ' FieldData registered under the column's VariableName, and the column's key becomes the
        ' end of the label.
        For colIndex As Integer = 0 To MyBase.UserDefinedColumns.Count - 1
            fieldVariableName = CType(MyBase.UserDefinedColumns.Item(colIndex).Value, UserDefinedValues).VariableName

            dataId = CType(MyBase.GetDataClassifierObject(fieldVariableName), FieldData).Id
            dataValue = CStr(commandValues.ItemValue(dataId))
            key = New StringBuilder(Name & " " & NameIdentifier & " " & MyBase.UserDefinedColumns.Item(colIndex).Key.ToString)
            ' Only predefined columns can get a unit suffix. User-added columns keep the bare key
            ' whatever their data type.
            If CType(MyBase.UserDefinedColumns.Item(colIndex).Value, UserDefinedValues).PredefinedColumn Then
                ' Concentration and Cstart columns share the method's concentration unit.
                If MyBase.GetDataClassifierObject(fieldVariableName).DynamicDataDescriptor.TypeOfData = _
                        Solrato.MethodRun.Model.DynamicDataType.Concentration Then
                    key.Append(" (" & MethodManager.Instance.MethodSettingConcentrationUnitValue & ")")
                ElseIf MyBase.GetDataClassifierObject(fieldVariableName).DynamicDataDescriptor.TypeOfData = Solrato.MethodRun.Model.DynamicDataType.MoleculeWeight Then
                    ' Molecule-weight columns use the method's own molecular-weight unit, kept
                    ' apart from the concentration unit.
                    key.Append(" (" & MethodManager.Instance.MethodSettingMoleculeWeightUnitValue & ")")
                End If
            End If
            cycleKeyValueList.Add(key.ToString, dataValue)
        Next

        Return cycleKeyValueList

    End Function

    ''' <summary>
    ''' The list is read in order, and each key chooses the property it sets. A key that appears
    ''' twice therefore ends with the later value. Numeric settings go through CInt, so a
    ''' non-numeric value raises a conversion exception. Yes/no settings are true only for "YES" in
    ''' any case; "no", an empty string or any other text sets them false.
    ''' </summary>
    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As Solrato.MethodRun.Util.KeyValueList)

        Dim property_value As String
        Dim variable_name As String
        Dim current_value As System.Collections.DictionaryEntry

        Dim valueIndex As Integer
        For valueIndex = 0 To defaultValuesList.Count - 1

            current_value = defaultValuesList.Item(valueIndex)
            variable_name = CType(current_value.Key, String)

            Select Case variable_name
                Case _COMMAND_NUMBER_OF_KINJECTS_ATTRIBUTE_NAME
                    current_value = defaultValuesList.Item(valueIndex)
                    NumberOfKinjects = CInt(current_value.Value)

                Case _COMMAND_PURPOSE_ATTRIBUTE_NAME
                    current_value = defaultValuesList.Item(valueIndex)
                    property_value = CStr(current_value.Value)
                    ' Purpose is matched to the three accepted purposes without regard to case,
                    ' and the constant is stored rather than the text as given. A value that
                    ' matches none of them leaves Purpose as it was.
                    If String.Compare(property_value, _PURPOSE_SPEED, StringComparison.OrdinalIgnoreCase) = 0 Then
                        Purpose = _PURPOSE_SPEED
                    ElseIf String.Compare(property_value, _PURPOSE_QUALITY, StringComparison.OrdinalIgnoreCase) = 0 Then
                        Purpose = _PURPOSE_QUALITY
                    ElseIf String.Compare(property_value, _PURPOSE_SCK, StringComparison.OrdinalIgnoreCase) = 0 Then
                        Purpose = _PURPOSE_SCK
                    End If

                Case _COMMAND_EVALUATION_PURPOSE_ATTRIBUTE_NAME
                    current_value = defaultValuesList.Item(valueIndex)
                    EvaluationPurpose = CStr(current_value.Value)

                ' These literal keys and the constant-named ones are compared by Select Case, so
                ' their case sensitivity follows the Option Compare setting in force.
                Case "solution"
                    current_value = defaultValuesList.Item(valueIndex)
                    SampleName = CStr(current_value.Value)

                Case "acidSolution"
                    current_value = defaultValuesList.Item(valueIndex)
                    AcidSolutionName = CStr(current_value.Value)

                Case "acidificationTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    ' The key "acidificationTime" sets WaitAfterAcidification, so the attribute
                    ' name and the property name differ.
                    WaitAfterAcidification = CInt(current_value.Value)

                Case "neutralizationSolution"
                    current_value = defaultValuesList.Item(valueIndex)
                    NeutralizationSolutionName = CStr(current_value.Value)

                Case "flowRate"
                    current_value = defaultValuesList.Item(valueIndex)
                    FlowRate = CInt(current_value.Value)

                Case "contactTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    ContactTime = CInt(current_value.Value)

                Case "dissociationTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    DissociationTime = CInt(current_value.Value)

                Case _COMMAND_USE_PREDIP_ATTRIBUTE_NAME
                    current_value = defaultValuesList.Item(valueIndex)
                    ' Predip is on only for "YES", with case ignored; any other value turns it
                    ' off.
                    If String.Compare(CStr(current_value.Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                        Predip = True
                    Else
                        Predip = False
                    End If

                Case _COMMAND_USE_MIX_ATTRIBUTE_NAME
                    current_value = defaultValuesList.Item(valueIndex)

                    If String.Compare(CStr(current_value.Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                        UseMix = True
                    Else
                        UseMix = False
                    End If

                Case "mixWithSolution"
                    current_value = defaultValuesList.Item(valueIndex)
                    MixWithSolution = CStr(current_value.Value)

                Case "mixWithFraction"
                    current_value = defaultValuesList.Item(valueIndex)
                    ' MixWithFraction is taken as a whole number through CInt, so a value such as
                    ' "12.5" is rounded rather than rejected.
                    MixWithFraction = CInt(current_value.Value)

                Case "includeStabilizationTimeAfterMix"
                    current_value = defaultValuesList.Item(valueIndex)
                    If String.Compare(CStr(current_value.Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                        UseMixStabilizationPeriod = True
                    Else
                        UseMixStabilizationPeriod = False
                    End If

                Case "stabilizationTimeAfterMix"
                    current_value = defaultValuesList.Item(valueIndex)
                    MixStabilizationPeriod = CInt(current_value.Value)


                Case "includeExtraWash"
                    current_value = defaultValuesList.Item(valueIndex)
                    If String.Compare(CStr(current_value.Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                        UseExtraWash = True
                    Else
                        UseExtraWash = False
                    End If

                Case "extraWashSolution"
                    current_value = defaultValuesList.Item(valueIndex)
                    ExtraWashWith = CStr(current_value.Value)

                Case "includeStabilizationTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    If String.Compare(CStr(current_value.Value), "YES", StringComparison.OrdinalIgnoreCase) = 0 Then
                        UseStabilizationPeriod = True
                    Else
                        UseStabilizationPeriod = False
                    End If


                Case "stabilizationTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    StabilizationPeriod = CInt(current_value.Value)


                Case "solutionA"
                    current_value = defaultValuesList.Item(valueIndex)
                    SolutionA = CStr(current_value.Value)

                ' The buffer-injection contact times are stored here, and the summary reads them
                ' directly, with a trailing "s" added.
                Case "solutionAFirstContactTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    SolutionAFirstContactTime = CInt(current_value.Value)

                Case "solutionASecondContactTime"
                    current_value = defaultValuesList.Item(valueIndex)
                    SolutionASecondContactTime = CInt(current_value.Value)

                ' Any unknown key stops the loop with an exception, and the properties set from
                ' earlier entries keep their new values.
                Case Else
                    Throw New System.Exception("Attempt to set an unknown property on a sample command detected.")
            End Select
        Next

    End Sub

#End Region

End Class
