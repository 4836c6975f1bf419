' Turns one command's settings into flat key/value text for cycle reports, applies default values
' and variability flags taken from key/value lists, checks solution volumes, picks a flow-path
' code from the detection setup, and writes or reads the command's on/off options as XML child
' elements. Most of these methods look up data items by dynamic-data id through
' GetDataClassifierObject, and they share the Use* flags that turn optional steps on or off.
' UseMix controls whether any mix item is reported, loaded or saved. The save and load methods
' must keep the same element names, and the mix stabilization element must be written and read
' under the same UseMix condition. Loading raises _duringLoad while it assigns the properties.
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports System.Text
Partial Public Class Other
    Inherits Solrato.MethodRun.Model.BaseCommand

    ''' <summary>
    ''' Reports only the items marked variable for this cycle. Each key is built as Name,
    ''' NameIdentifier and a field label, and each value is looked up in commandValues by the data
    ''' item's Id, not by that label. For example, if Name were Inject, NameIdentifier 3 and flow
    ''' were variable, the entry key would be "Inject 3 Flow rate (µl/min)". If no item is variable,
    ''' the returned list is empty.
    ''' </summary>
    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList) As Solrato.MethodRun.Util.KeyValueList
        Dim evaluatedKeyValues As New KeyValueList(True)
        Dim dataName As String
        Dim dataValue As String

        If GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
            ' Solution values are assigned as returned, while the numeric fields further down are
            ' wrapped in CStr.
            dataValue = commandValues.ItemValue(dataName)
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Solution", dataValue)
        End If

        If GetDataClassifierObject(_DYN_DATA_CONTACT_TIME).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME).Id
            dataValue = CStr(commandValues.ItemValue(dataName))
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Contact time (s)", dataValue)
        End If

        ' The second solution and second contact time are tested through this class's own
        ' properties, not through the data item's IsVariable as the other fields are.
        If Me.IsSolutionName2Variable Then
            dataName = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2).Id
            dataValue = commandValues.ItemValue(dataName)
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Solution 2", dataValue)
        End If

        If Me.IsContactTime2Variable Then
            dataName = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2).Id
            dataValue = CStr(commandValues.ItemValue(dataName))
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Contact time 2 (s)", dataValue)
        End If

        If GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME).Id
            dataValue = CStr(commandValues.ItemValue(dataName))
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Dissociation time (s)", dataValue)
        End If

        If GetDataClassifierObject(_DYN_DATA_FLOW).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_FLOW).Id
            dataValue = CStr(commandValues.ItemValue(dataName))
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Flow rate (µl/min)", dataValue)
        End If

        ' No mix entry is reported unless mixing is on. The stabilization period after mixing also
        ' needs its own flag, the same nesting that load and save use.
        If Me.UseMix Then
            If GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION).IsVariable Then
                dataName = GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION).Id
                dataValue = commandValues.ItemValue(dataName)
                evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Mix solution", dataValue)
            End If
            If GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION).IsVariable Then
                dataName = GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION).Id
                dataValue = CStr(commandValues.ItemValue(dataName))
                evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Mix fraction (%)", dataValue)
            End If
            If Me.UseMixStabilizationPeriod AndAlso GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD).IsVariable Then
                dataName = GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD).Id
                dataValue = CStr(commandValues.ItemValue(dataName))
                evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Mix stabilization period (s)", dataValue)
            End If
        End If

        ' Extra wash and stabilization are reported only when the option is enabled and the value
        ' is also variable.
        If Me.UseExtraWash AndAlso GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION).Id
            dataValue = commandValues.ItemValue(dataName)
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Extra wash solution", dataValue)
        End If

        If Me.UseStabilizationPeriod AndAlso GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD).IsVariable Then
            dataName = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD).Id
            dataValue = CStr(commandValues.ItemValue(dataName))
            evaluatedKeyValues.Add(Name & " " & CStr(NameIdentifier) & " Stabilization period (s)", dataValue)
        End If

        Return evaluatedKeyValues
    End Function

    ''' <summary>
    ''' Applies defaults in list order, so a repeated key ends with its last value. Keys are matched
    ''' case-sensitively, while purpose and yes/no values are upper-cased before comparison. The
    ''' first unrecognised key throws, and any entries before it have already been applied.
    ''' </summary>
    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As Solrato.MethodRun.Util.KeyValueList)
        For i As Integer = 0 To defaultValuesList.Count - 1
            If CType(defaultValuesList.Item(i).Key, String).Equals(_COMMAND_PURPOSE_ATTRIBUTE_NAME) Then
                ' For example, "speed" and "Speed" both map to the speed purpose. A value that
                ' matches none of the three branches leaves Purpose unchanged, with no error.
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("SPEED") Then
                    Purpose = _PURPOSE_SPEED
                ElseIf CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("QUALITY") Then
                    Purpose = _PURPOSE_QUALITY
                ElseIf CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals(_COMMAND_COINJECT) Then
                    Purpose = _PURPOSE_COINJECT
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("solution") Then
                SolutionName = CStr(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("solution2") Then
                SolutionName2 = CStr(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("flowRate") Then
                ' CInt throws on non-numeric text and rounds halves to even, so "12.5" becomes 12
                ' and "13.5" becomes 14.
                FlowRate = CInt(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("contactTime") Then
                ContactTime = CInt(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("dissociationTime") Then
                DissociationTime = CInt(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME) Then
                ' Only YES, in any case, enables the option. Any other text, including "True",
                ' disables it.
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    Predip = True
                Else
                    Predip = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals(_COMMAND_USE_MIX_ATTRBUTE_NAME) Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    UseMix = True
                Else
                    UseMix = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("mixWithSolution") Then
                MixWithSolution = CStr(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("mixWithFraction") Then
                MixWithFraction = CInt(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("includeStabilizationTimeAfterMix") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    UseMixStabilizationPeriod = True
                Else
                    UseMixStabilizationPeriod = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("stabilizationTimeAfterMix") Then
                MixStabilizationPeriod = CInt(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("includeExtraWash") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    UseExtraWash = True
                Else
                    UseExtraWash = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("extraWashSolution") Then
                ExtraWashWith = CStr(defaultValuesList.Item(i).Value)
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("includeStabilizationTime") Then
                If CType(defaultValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    UseStabilizationPeriod = True
                Else
                    UseStabilizationPeriod = False
                End If
            ElseIf CType(defaultValuesList.Item(i).Key, String).Equals("stabilizationTime") Then
                StabilizationPeriod = CInt(defaultValuesList.Item(i).Value)
            Else
                ' Any unrecognised key ends the whole call, including keys that are valid for
                ' other purposes.
                Throw New Exception("Unknown property!")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same key names as SetDefaultValues, but each value sets whether that item is
    ''' variable per cycle, with YES meaning variable and anything else fixed. The purpose key and
    ''' the predip, mix and include flags are not accepted here and raise the "Unknown property!"
    ''' exception.
    ''' </summary>
    Public Overrides Sub SetVariableValues(ByVal variableValuesList As Solrato.MethodRun.Util.KeyValueList)
        For i As Integer = 0 To variableValuesList.Count - 1
            If CType(variableValuesList.Item(i).Key, String).Equals("solution") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME, True)
                Else
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("solution2") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME2, True)
                Else
                    SetVariableStatus(_DYN_DATA_SOLUTION_NAME2, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("flowRate") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_FLOW, True)
                Else
                    SetVariableStatus(_DYN_DATA_FLOW, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("contactTime") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_CONTACT_TIME, True)
                Else
                    SetVariableStatus(_DYN_DATA_CONTACT_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("dissociationTime") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_DISSOCIATION_TIME, True)
                Else
                    SetVariableStatus(_DYN_DATA_DISSOCIATION_TIME, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("mixWithSolution") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_MIX_WITH_SOLUTION, True)
                Else
                    SetVariableStatus(_DYN_DATA_MIX_WITH_SOLUTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("mixWithFraction") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_MIX_WITH_FRACTION, True)
                Else
                    SetVariableStatus(_DYN_DATA_MIX_WITH_FRACTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("stabilizationTimeAfterMix") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_MIX_STABILIZATION_PERIOD, True)
                Else
                    SetVariableStatus(_DYN_DATA_MIX_STABILIZATION_PERIOD, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("extraWashSolution") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, True)
                Else
                    SetVariableStatus(_DYN_DATA_EXTRA_WASH_W_SOLUTION, False)
                End If
            ElseIf CType(variableValuesList.Item(i).Key, String).Equals("stabilizationTime") Then
                If CType(variableValuesList.Item(i).Value, String).ToUpper.Equals("YES") Then
                    SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, True)
                Else
                    SetVariableStatus(_DYN_DATA_STABILIZATION_PERIOD, False)
                End If
            Else
                Throw New Exception("Unknown property!")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Report points come entirely from AddReportPoints.
    ''' </summary>
    Public Overrides Sub CreatePredefinedReportPoints()
        AddReportPoints()
    End Sub

    ''' <summary>
    ''' Checks that the solution held in the given data item is enough for one contact period and
    ''' returns True when it is. On failure it appends a message and returns False. The caller owns
    ''' the StringBuilder, so messages from several calls collect in one text.
    ''' </summary>
    Private Function VerifyAnySolutionVolume(ByVal solutionDynDataId As String, ByVal verifyMessageId As String, ByVal flowRate As Integer, ByVal contactTime As Integer, ByVal message As StringBuilder) As Boolean
        Dim returnValue As Boolean
        Dim volumeMessage As String
        Dim volNeeded As Integer

        Dim volumeMsg As New StringBuilder
        ' A flow in µl/min times a contact time in s, divided by 60, gives µl. "/" produces a
        ' Double, which CInt rounds half to even: 90 s at 25 µl/min gives 37.5, which becomes 38.
        volNeeded = CInt(contactTime * flowRate / 60)

        ' Verify may write its own detail into volumeMsg, which is appended only when the check
        ' fails.
        If Not GetDataClassifierObject(solutionDynDataId).Value.Verify(volNeeded, volumeMsg) Then
            Dim arguments() As String = {GuiName, CStr(volNeeded)}
            ' The message text is looked up by id, with the command's GuiName and the needed
            ' volume as arguments.
            volumeMessage = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, verifyMessageId, arguments)
            ' The trailing space keeps the looked-up text apart from the verifier's detail.
            message.Append(volumeMessage & " ")
            message.Append(volumeMsg.ToString)
            returnValue = False
        Else
            returnValue = True
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Works out which flow cells the command targets. In single detection it returns the detection
    ''' setting as it stands, and in multi detection it returns the flow-path selection unchanged.
    ''' In dual detection the setting names a cell pair, either 1/2 or 3/4, and the selection picks
    ''' the first, second or both cells of that pair. For example, a dual setting of "4-3" with the
    ''' second path selected gives "4". Any combination not matched returns an empty string.
    ''' </summary>
    Private Function GetFlowPathMDLCode() As String
        Dim returnValue As String = ""

        ' The flow-path value must be a StringValue, or the cast throws.
        Dim flowPathSelection As String = CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH).Value, StringValue).Value
        Dim detectionAdapter As DetectionAdapter = _detectionAdapter

        Dim detectionMode As DataClassifierBase
        Dim detectionSetting As DataClassifierBase

        detectionMode = detectionAdapter.GetDetectionValue("Detection")

        ' The mode text is upper-cased before comparison, but the dual settings below are compared
        ' exactly as stored.
        If detectionMode.Value.ToString.ToUpper.Equals(_DETECTION_SINGLE) Then
            'Single detection
            detectionSetting = detectionAdapter.GetDetectionValue("DetectionSingle")
            returnValue = CType(detectionSetting.Value, StaticSetValue).Value

        ElseIf detectionMode.Value.ToString.ToUpper.Equals(_DETECTION_DUAL) Then
            'Dual detection
            detectionSetting = detectionAdapter.GetDetectionValue("DetectionDual")

            If flowPathSelection.ToUpper.Equals(_FLOWPATH_DUAL_FIRST) Then
                ' "1,2" and "2-1" both name the 1/2 pair, so cell order in the setting makes no
                ' difference to the result.
                If CType(detectionSetting.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("2-1") Then
                    returnValue = "1"
                ElseIf CType(detectionSetting.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("4-3") Then
                    returnValue = "3"
                End If
            ElseIf flowPathSelection.ToUpper.Equals(_FLOWPATH_DUAL_SECOND) Then
                If CType(detectionSetting.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("2-1") Then
                    returnValue = "2"
                ElseIf CType(detectionSetting.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("4-3") Then
                    returnValue = "4"
                End If
            ElseIf flowPathSelection.ToUpper.Equals(_FLOWPATH_DUAL_BOTH) Then
                If CType(detectionSetting.Value, StaticSetValue).Value.Equals("1,2") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("2-1") Then
                    ' With both paths selected, the result is the pair in ascending order,
                    ' whatever order the setting lists it in.
                    returnValue = "1,2"
                ElseIf CType(detectionSetting.Value, StaticSetValue).Value.Equals("3,4") Or _
                    CType(detectionSetting.Value, StaticSetValue).Value.Equals("4-3") Then
                    returnValue = "3,4"
                End If
            End If

        ElseIf detectionMode.Value.ToString.ToUpper.Equals(_DETECTION_MULTI) Then
            'Multi detection
            returnValue = flowPathSelection

        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Builds one line per user-defined column, each in the form "label!value", with every line
    ''' preceded by Environment.NewLine. The result therefore starts with a line break, or is empty
    ''' when there are no columns. For example, Name Inject, NameIdentifier 1, a predefined
    ''' concentration column keyed Conc with a method unit of nM, and a value of 5 give a newline
    ''' followed by "Inject 1 Conc (nM)!5".
    ''' </summary>
    Private Function GetUserDefinedColumnsContent(ByVal commandValues As KeyValueList) As String
        Dim commandSpecificValues As String = ""

        Dim dataName As String
        Dim dataValue As String
        Dim varName As String


        For i As Integer = 0 To Me.UserDefinedColumns.Count - 1
            ' Each column's value names the data item whose Id is the lookup key into
            ' commandValues.
            varName = CType(UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            dataName = GetDataClassifierObject(varName).Id

            dataValue = Name & " " & CStr(NameIdentifier) & " " & Me.UserDefinedColumns.Item(i).Key.ToString

            ' Units are added only to predefined columns. Concentration types take the method's
            ' concentration unit, molecule weight takes the method's molecule-weight unit, and
            ' other types get none.
            If CType(Me.UserDefinedColumns.Item(i).Value, UserDefinedValues).PredefinedColumn Then
                If Me.GetDataClassifierObject(varName).DynamicDataDescriptor.TypeOfData = DynamicDataType.GenericConcentration Or _
                    Me.GetDataClassifierObject(varName).DynamicDataDescriptor.TypeOfData = DynamicDataType.Concentration Then

                    dataValue += " (" & MethodManager.Instance.MethodSettingConcentrationUnitValue & ")"

                ElseIf Me.GetDataClassifierObject(varName).DynamicDataDescriptor.TypeOfData = DynamicDataType.MoleculeWeight Then
                    dataValue += " (" & MethodManager.Instance.MethodSettingMoleculeWeightUnitValue & ")"
                End If

            End If

            ' "!" separates the label from the value within a line.
            dataValue += "!" & CStr(commandValues.ItemValue(dataName))

            commandSpecificValues = commandSpecificValues & Environment.NewLine & dataValue
        Next

        Return commandSpecificValues
    End Function

    ''' <summary>
    ''' Reads the command's child elements by name. Each flag must be exactly "True" or "False",
    ''' case-sensitive, or a ModelException names the bad text. If an element is missing,
    ''' SelectSingleNode returns Nothing and reading InnerText then throws.
    ''' </summary>
    Private Sub LoadCommandSpecificData(ByVal node As System.Xml.XmlNode)
        ' Stays raised for every assignment below and is lowered only after
        ' LoadUserDefinedColumnData returns.
        _duringLoad = True

        'purpose
        Dim propertyNode As System.Xml.XmlNode = node.SelectSingleNode(_COMMAND_PURPOSE_ATTRIBUTE_NAME)
        ' Purpose is taken as raw text, without the SPEED/QUALITY mapping that SetDefaultValues
        ' applies.
        Purpose = propertyNode.InnerText

        propertyNode = node.SelectSingleNode(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If propertyNode.InnerText.Equals("True") Then
            Predip = True
        ElseIf propertyNode.InnerText.Equals("False") Then
            Predip = False
        Else
            Throw New ModelException("Unknown usePredip setting: " & propertyNode.InnerText)
        End If

        propertyNode = node.SelectSingleNode(_COMMAND_USE_PREDIP2_ATTRIBUTE_NAME)
        If propertyNode.InnerText.Equals("True") Then
            Predip2 = True
        ElseIf propertyNode.InnerText.Equals("False") Then
            Predip2 = False
        Else
            Throw New ModelException("Unknown usePredip2 setting: " & propertyNode.InnerText)
        End If

        'use mix
        propertyNode = node.SelectSingleNode(_COMMAND_USE_MIX_ATTRBUTE_NAME)
        If propertyNode.InnerText.Equals("True") Then
            UseMix = True
        ElseIf propertyNode.InnerText.Equals("False") Then
            UseMix = False
        Else
            Throw New ModelException("Unknown useMix setting: " & propertyNode.InnerText)
        End If

        'use mix stabilization period
        If UseMix Then
            ' This element is read only when mixing is on, matching the save, which writes it only
            ' then. With mixing off, UseMixStabilizationPeriod keeps whatever value it held before
            ' the load.
            propertyNode = node.SelectSingleNode(_COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If propertyNode.InnerText.Equals("True") Then
                UseMixStabilizationPeriod = True
            ElseIf propertyNode.InnerText.Equals("False") Then
                UseMixStabilizationPeriod = False
            Else
                Throw New ModelException("Unknown useMixStabilizationPeriod setting: " & propertyNode.InnerText)
            End If
        End If

        ' use stabilization period
        propertyNode = node.SelectSingleNode(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If propertyNode.InnerText.Equals("True") Then
            UseStabilizationPeriod = True
        ElseIf propertyNode.InnerText.Equals("False") Then
            UseStabilizationPeriod = False
        Else
            Throw New ModelException("Unknown useStabilizationPeriod setting: " & propertyNode.InnerText)
        End If

        'use extra wash
        propertyNode = node.SelectSingleNode(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If propertyNode.InnerText.Equals("True") Then
            UseExtraWash = True
        ElseIf propertyNode.InnerText.Equals("False") Then
            UseExtraWash = False
        Else
            Throw New ModelException("Unknown useExtraWash setting: " & propertyNode.InnerText)
        End If

        ' User-defined columns are loaded after every flag is set.
        LoadUserDefinedColumnData()

        _duringLoad = False
    End Sub

    ''' <summary>
    ''' Writes elements in the same order and with the same names that LoadCommandSpecificData
    ''' reads. Values come from the backing fields rather than the properties, and flags are written
    ''' as the literal "True" or "False", the only texts the load accepts.
    ''' </summary>
    Private Sub SaveCommandSpecificData(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        Dim propertyNode As System.Xml.XmlElement

        'purpose
        propertyNode = method.CreateElement(_COMMAND_PURPOSE_ATTRIBUTE_NAME)
        ' Purpose is stored as its raw field text, which the load reads back unchanged.
        propertyNode.InnerText = _purpose
        node.AppendChild(propertyNode)

        ' use predip
        propertyNode = method.CreateElement(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If _usePredip Then
            propertyNode.InnerText = "True"
        Else
            propertyNode.InnerText = "False"
        End If
        node.AppendChild(propertyNode)

        ' use predip2
        propertyNode = method.CreateElement(_COMMAND_USE_PREDIP2_ATTRIBUTE_NAME)
        If _usePredip2 Then
            propertyNode.InnerText = "True"
        Else
            propertyNode.InnerText = "False"
        End If
        node.AppendChild(propertyNode)

        ' use mix
        propertyNode = method.CreateElement(_COMMAND_USE_MIX_ATTRBUTE_NAME)
        If _useMix Then
            propertyNode.InnerText = "True"
        Else
            propertyNode.InnerText = "False"
        End If
        node.AppendChild(propertyNode)

        ' use mix stabilization period
        If _useMix Then
            ' Omitted when mixing is off. The load relies on this, because it looks for the
            ' element only when UseMix is True.
            propertyNode = method.CreateElement(_COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If _useMixWithStabilizationPeriod Then
                propertyNode.InnerText = "True"
            Else
                propertyNode.InnerText = "False"
            End If
            node.AppendChild(propertyNode)
        End If

        ' use stabilization period
        propertyNode = method.CreateElement(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If _useStabilizationPeriod Then
            propertyNode.InnerText = "True"
        Else
            propertyNode.InnerText = "False"
        End If
        node.AppendChild(propertyNode)

        ' use extra wash
        propertyNode = method.CreateElement(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If _useExtraWash Then
            propertyNode.InnerText = "True"
        Else
            propertyNode.InnerText = "False"
        End If
        node.AppendChild(propertyNode)

    End Sub

    ''' <summary>
    ''' Lists the parts of the command that can be referred to, keyed by part id, with text that
    ''' begins with " - " or is empty. Coinject exposes two injects and the dissociation time. Every
    ''' other purpose exposes a single main part keyed by _COMMAND_SPEED with empty text, plus the
    ''' dissociation time.
    ''' </summary>
    Private Function RefereableParts() As KeyValueList
        Dim parts As New KeyValueList

        If Me.Purpose.Equals(_PURPOSE_COINJECT) Then
            parts.Add("INJECT1", " - First Inject")
            parts.Add("INJECT2", " - Second Inject")
            parts.Add("DISSTIME", " - Dissociation Time")
        Else
            parts.Add(_COMMAND_SPEED, "")
            parts.Add("DISSTIME", " - Dissociation Time")
        End If

        Return parts
    End Function

    Private Sub CreateInternalDataPlaceholders()
        ' All placeholder creation is left to CreateDynamicData.
        CreateDynamicData()
    End Sub
End Class
