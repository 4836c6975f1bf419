' Builds the command line text for this command from its data classifier entries, and exposes
' those entries as referable parts and as filtered field lists keyed by the command Id.
' GetParamCode and GetTemplateCode walk the same keys in the same order, under the same flags.
' Those flags are UseDissociationTime, UseExtraWash, UseStabilizationPeriod, the coinject purpose
' with Predip2, UseMix with Predip and UseMixStabilizationPeriod, and then the user-defined
' columns. The class enumerates itself as DictionaryEntry items, and the field methods filter
' those items by type and variability. Initialize sets Id, Name, rule type, purpose and detection
' adapter and creates the internal data before the rest is used, while loading, saving and display
' are handed to the specific helpers and to OtherControl.
Imports System, System.Collections, System.Text, System.Xml, System.Windows.Forms, System.ComponentModel
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.ConfigurationManagement

Imports System.Collections.Specialized

Partial Public Class Other
    Inherits BaseCommand

#Region "data names in GUI, xml file, excel file, human readable file"
    '
    'mix
    '

#End Region

#Region "publics"
    ''' <summary>
    ''' Each included entry adds a space and then its ParameterIdentifier, so a non-empty result
    ''' always starts with a space, and "" comes back when nothing qualifies. For example, with only
    ''' pos and flow variable the result is " " &amp; pos.ParameterIdentifier &amp; " " &amp;
    ''' flow.ParameterIdentifier. GetTemplateCode follows the same sequence with VariableIdentifier,
    ''' so the two strings list the same items position by position, and a change to one sequence
    ''' needs the same change in the other.
    ''' </summary>
    Public Overrides Function GetParamCode() As String
        Dim parameterString As String = ""
        'get fields
        Dim pos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If pos.IsVariable Then parameterString &= (" " & pos.ParameterIdentifier)
        Dim solutionName As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If solutionName.IsVariable Then parameterString &= (" " & solutionName.ParameterIdentifier)
        Dim cont_time As FieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If cont_time.IsVariable Then parameterString &= (" " & cont_time.ParameterIdentifier)
        Dim flow As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If flow.IsVariable Then parameterString &= (" " & flow.ParameterIdentifier)
        Dim vol As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If vol.IsVariable Then parameterString &= (" " & vol.ParameterIdentifier)
        ' Dissociation time is read only when UseDissociationTime is set, but the dissociation end
        ' time just below is checked on every call.
        If (UseDissociationTime) Then
            Dim diss As FieldData = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            If diss.IsVariable Then parameterString &= (" " & diss.ParameterIdentifier)
        End If
        Dim endDiss As SystemData = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
        If endDiss.IsVariable Then parameterString &= (" " & endDiss.ParameterIdentifier)
        If Me.UseExtraWash Then
            Dim pos_wash As SystemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If pos_wash.IsVariable Then parameterString &= (" " & pos_wash.ParameterIdentifier)
        End If
        If UseStabilizationPeriod Then
            Dim stab As FieldData = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If stab.IsVariable Then parameterString &= (" " & stab.ParameterIdentifier)
        End If

        ' Coinject adds a second position, solution, volume and end time; the second predip
        ' position is included only when Predip2 is also set, so Predip2 has no effect outside the
        ' coinject purpose.
        If (_purpose.Equals(_PURPOSE_COINJECT)) Then
            'Coinject
            'fields 
            Dim pos2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS2), SystemData)
            If pos2.IsVariable Then parameterString &= (" " & pos2.ParameterIdentifier)
            Dim solutionName2 As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData)
            If solutionName2.IsVariable Then parameterString &= (" " & solutionName2.ParameterIdentifier)
            Dim vol2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL2), SystemData)
            If vol2.IsVariable Then parameterString &= (" " & vol2.ParameterIdentifier)
            Dim endCoinject As SystemData = CType(GetDataClassifierObject(_DYN_DATA_RPT_COINJECT_END_TIME), SystemData)
            If endCoinject.IsVariable Then parameterString &= (" " & endCoinject.ParameterIdentifier)
            If Predip2 Then
                Dim predipPos2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION_2), SystemData)
                If predipPos2.IsVariable Then parameterString &= (" " & predipPos2.ParameterIdentifier)
            End If
        End If

        ' The same Predip flag selects a different key in each branch, the plain predip position
        ' without mix or the mix-with predip position with mix, so at most one predip entry is
        ' emitted.
        If UseMix = False Then
            If (Me.Predip) Then
                Dim pD As SystemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
                If pD.IsVariable Then parameterString &= (" " & pD.ParameterIdentifier)
            End If

        Else 'UseMix =true
            'get fields
            Dim mix_pos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
            If mix_pos.IsVariable Then parameterString &= (" " & mix_pos.ParameterIdentifier)
            Dim mix_posWith As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
            If mix_posWith.IsVariable Then parameterString &= (" " & mix_posWith.ParameterIdentifier)
            Dim mix_FractionWith As FieldData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            If mix_FractionWith.IsVariable Then parameterString &= (" " & mix_FractionWith.ParameterIdentifier)
            Dim mix_totalVol As SystemData = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            If mix_totalVol.IsVariable Then parameterString &= (" " & mix_totalVol.ParameterIdentifier)
            Dim mix_name As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            If mix_name.IsVariable Then parameterString &= (" " & mix_name.ParameterIdentifier)
            Dim mix_volWith As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            If mix_volWith.IsVariable Then parameterString &= (" " & mix_volWith.ParameterIdentifier)
            'get predip field
            If (Me.Predip) Then
                Dim predip_WithPos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData)
                If predip_WithPos.IsVariable Then parameterString &= (" " & predip_WithPos.ParameterIdentifier)
            End If

            ' The mix stabilization period sits inside the mix branch, so
            ' UseMixStabilizationPeriod matters only when UseMix is true; the plain stabilization
            ' period above is independent of mix.
            If (Me.UseMixStabilizationPeriod) Then
                Dim stabTime As FieldData = CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
                If stabTime.IsVariable Then parameterString &= (" " & stabTime.ParameterIdentifier)
            End If

        End If 'mix

        'loop user defined GUI fields
        Dim variableName As String
        ' User-defined columns are appended with no IsVariable check, so each column always adds
        ' one identifier; with zero columns the loop is skipped.
        For i As Integer = 0 To Me.UserDefinedColumns.Count - 1
            ' The lookup key is the VariableName of the UserDefinedValues held as each item's
            ' Value, and that name must match a FieldData entry of this command.
            variableName = CType(UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            ' solutionName is reused as the loop variable, so after the loop it no longer holds
            ' the solution-name field.
            solutionName = CType(GetDataClassifierObject(variableName), FieldData)
            parameterString &= (" " & solutionName.ParameterIdentifier)
        Next

        Return parameterString
    End Function

    ''' <summary>
    ''' Same keys, flags and order as GetParamCode, but each entry contributes its
    ''' VariableIdentifier, and the result again starts with a space whenever anything is added.
    ''' </summary>
    Public Overrides Function GetTemplateCode() As String
        Dim parameterString As String = ""
        'get fields
        Dim pos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        If pos.IsVariable Then parameterString &= (" " & pos.VariableIdentifier)
        Dim solutionName As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        If solutionName.IsVariable Then parameterString &= (" " & solutionName.VariableIdentifier)
        Dim contTime As FieldData = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If contTime.IsVariable Then parameterString &= (" " & contTime.VariableIdentifier)
        Dim flow As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If flow.IsVariable Then parameterString &= (" " & flow.VariableIdentifier)
        Dim vol As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If vol.IsVariable Then parameterString &= (" " & vol.VariableIdentifier)
        If (UseDissociationTime) Then
            Dim diss As FieldData = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            If diss.IsVariable Then parameterString &= (" " & diss.VariableIdentifier)
        End If
        Dim endDiss As SystemData = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
        If endDiss.IsVariable Then parameterString &= (" " & endDiss.VariableIdentifier)
        If Me.UseExtraWash Then
            Dim posWash As SystemData = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If posWash.IsVariable Then parameterString &= (" " & posWash.VariableIdentifier)
        End If
        If UseStabilizationPeriod Then
            Dim stab As FieldData = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If stab.IsVariable Then parameterString &= (" " & stab.VariableIdentifier)
        End If

        If (_purpose.Equals(_PURPOSE_COINJECT)) Then
            'Coinject 
            Dim pos2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_POS2), SystemData)
            If pos2.IsVariable Then parameterString &= (" " & pos2.VariableIdentifier)
            Dim solutionName2 As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData)
            If solutionName2.IsVariable Then parameterString &= (" " & solutionName2.VariableIdentifier)
            Dim vol2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL2), SystemData)
            If vol2.IsVariable Then parameterString &= (" " & vol2.VariableIdentifier)
            Dim endCoinject As SystemData = CType(GetDataClassifierObject(_DYN_DATA_RPT_COINJECT_END_TIME), SystemData)
            If endCoinject.IsVariable Then parameterString &= (" " & endCoinject.VariableIdentifier)
            If Predip2 Then
                Dim predipPos2 As SystemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION_2), SystemData)
                If predipPos2.IsVariable Then parameterString &= (" " & predipPos2.VariableIdentifier)
            End If
        End If

        If UseMix = False Then
            If (Me.Predip) Then
                Dim pD As SystemData = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
                If pD.IsVariable Then parameterString &= (" " & pD.VariableIdentifier)
            End If

        Else 'UseMix =true
            'get fields
            Dim mix_pos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
            If mix_pos.IsVariable Then parameterString &= (" " & mix_pos.VariableIdentifier)
            Dim mix_posWith As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
            If mix_posWith.IsVariable Then parameterString &= (" " & mix_posWith.VariableIdentifier)
            Dim mix_FractionWith As FieldData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            If mix_FractionWith.IsVariable Then parameterString &= (" " & mix_FractionWith.VariableIdentifier)
            Dim mix_totalVol As SystemData = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            If mix_totalVol.IsVariable Then parameterString &= (" " & mix_totalVol.VariableIdentifier)
            Dim mix_name As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            If mix_name.IsVariable Then parameterString &= (" " & mix_name.VariableIdentifier)
            Dim mix_volWith As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            If mix_volWith.IsVariable Then parameterString &= (" " & mix_volWith.VariableIdentifier)
            'get predip field
            If (Me.Predip) Then
                Dim predip_WithPos As SystemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData)
                If predip_WithPos.IsVariable Then parameterString &= (" " & predip_WithPos.VariableIdentifier)
            End If

            If (Me.UseMixStabilizationPeriod) Then
                Dim stabTime As FieldData = CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
                If stabTime.IsVariable Then parameterString &= (" " & stabTime.VariableIdentifier)
            End If

        End If 'mix

        'loop user defined GUI fields
        Dim variableName As String
        ' As in GetParamCode, every user-defined column is appended unconditionally, after all
        ' built-in entries.
        For i As Integer = 0 To Me.UserDefinedColumns.Count - 1
            variableName = CType(UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            solutionName = CType(GetDataClassifierObject(variableName), FieldData)
            parameterString &= (" " & solutionName.VariableIdentifier)
        Next

        Return parameterString
    End Function

    ''' <summary>
    ''' Only the Value of each RefereableParts item is used. It forms both the key, Id &amp; ":"
    ''' &amp; value, and the display text, GuiName &amp; value with no separator; for example Id "3"
    ''' and value "End" give key "3:End". An empty RefereableParts returns an empty list.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As KeyValueList
        Dim partsList As New KeyValueList
        Dim refereableParts As KeyValueList = Me.RefereableParts
        Dim i As Integer
        For i = 0 To refereableParts.Count - 1
            'add Command Id to Id of parts
            partsList.Add(Me.Id & ":" & CStr(refereableParts.Item(i).Value), GuiName & CStr(refereableParts.Item(i).Value))
        Next
        Return partsList
    End Function

    ''' <summary>
    ''' The result container holds a single entry keyed by this command's Id, and its list keeps the
    ''' order in which the command enumerates its entries.
    ''' </summary>
    Public Overrides Function GetFields() As FieldDataContainer
        Dim dataClassifierList As ArrayList = New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            If TypeOf entry.Value Is FieldData Then
                ' Only FieldData entries whose Varies is CanVary are
                ' collected, so SystemData entries never appear here even when variable.
                If CType(entry.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.CanVary Then
                    dataClassifierList.Add(entry.Value)
                End If
            End If
        Next
        Dim fields As FieldDataContainer = New FieldDataContainer
        fields.Add(Me.Id, dataClassifierList)
        Return fields
    End Function

    ''' <summary>
    ''' Every entry is returned whatever its type or variability, again under the command Id.
    ''' </summary>
    Public Overrides Function GetAllFields() As FieldDataContainer
        Dim dataClassifierList As ArrayList = New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            dataClassifierList.Add(entry.Value)
        Next
        Dim fields As FieldDataContainer = New FieldDataContainer
        fields.Add(Me.Id, dataClassifierList)
        Return fields
    End Function

    ''' <summary>
    ''' Unlike GetFields, this keeps both FieldData and SystemData entries when IsVariable is true.
    ''' Each entry must derive from DataClassifierBase, or the cast throws.
    ''' </summary>
    Public Overrides Function GetVariables() As FieldDataContainer
        Dim dataClassifierList As ArrayList = New ArrayList
        Dim entry As DictionaryEntry
        For Each entry In Me
            If CType(entry.Value, DataClassifierBase).IsVariable Then dataClassifierList.Add(entry.Value)
        Next
        Dim fields As FieldDataContainer = New FieldDataContainer
        fields.Add(Me.Id, dataClassifierList)
        Return fields
    End Function

    ''' <summary>
    ''' Order matters here: limits are adjusted before the configuration values are read, and Id,
    ''' purpose and adapter are set before the variable list, placeholders and flow path are
    ''' created.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        ' A failure to load the configuration section is only written to the console;
        ' initialization goes on with the values from OtherConfiguration.Instance.
        Try
            'try to load customer configuration file
            Dim oc As Object = ConfigurationManager.Instance.GetSection(OTHER_CONFIGURATION_SECTION_NAME) 'not used, only the validation of the configuration file.
        Catch e As Exception
            Console.WriteLine(e.Message)
        End Try
        AdjustConfigurationLimits()
        Me.Id = id
        Me.Name = OtherConfiguration.Instance.commandName
        Me.commandRuleType = OtherConfiguration.Instance.ruleType
        ' _purpose starts from the configured default; GetParamCode and GetTemplateCode compare it
        ' with _PURPOSE_COINJECT to decide whether the second-solution entries are emitted.
        _purpose = OtherConfiguration.Instance.DefaultPurpose
        _detectionAdapter = Solrato.MethodRun.Model.MethodManager.Instance.GetDetectionAdapter
        CreateOriginalVariablesList()
        CreateInternalDataPlaceholders()
        EnsureValidFlowPath()
    End Sub

    Public Overrides Sub PrintTemplate()

    End Sub

    ''' <summary>
    ''' Command-specific data is read from the node before the data classifier objects, and only the
    ''' classifier loading receives methodRunVersion.
    ''' </summary>
    Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)
        LoadCommandSpecificData(node)
        LoadDataClassifierObjects(node, methodRunVersion)
    End Sub

    ''' <summary>
    ''' Writes in the same order LoadCommand reads: command-specific data first, then the data
    ''' classifier objects, both under the given node.
    ''' </summary>
    Public Overrides Sub SaveCommand(ByVal method As XmlDocument, ByVal node As System.Xml.XmlNode)
        SaveCommandSpecificData(method, node)
        SaveDataClassifierObjects(method, node)
    End Sub

    ''' <summary>
    ''' A new OtherControl bound to this command and the parent control is created and shown on each
    ''' call.
    ''' </summary>
    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        Dim ctl As OtherControl = New OtherControl(Me, parentControl)
        ctl.Show()
    End Sub

    Public Overrides Sub HideCommand()

    End Sub

    Public Overrides Function Verify(ByRef message As System.Text.StringBuilder) As Boolean

    End Function


    ''' <summary>
    ''' Every check runs even after an earlier one fails, because the verdict is only cleared and
    ''' never returned early, so message collects all problems found. In run mode only the check
    ''' with True is made, while in other modes that check is made only when userDefinedVariables is
    ''' Nothing. The check with False and the purpose check are then always applied.
    ''' </summary>
    Public Overloads Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        Dim verdict As Boolean = True
        If verifyMode = verificationMode.runMode Then
            If (Not (VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message))) Then
                verdict = False
            End If
        Else
            If userDefinedVariables Is Nothing Then
                'message of is variable
                If Not (VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message)) Then
                    verdict = False
                End If
            End If
            'message  out of range
            If Not (VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message)) Then
                verdict = False
            End If
            If Not (VerifyPurpose(message)) Then
                verdict = False
            End If
        End If
        Return verdict
    End Function
#End Region

End Class
