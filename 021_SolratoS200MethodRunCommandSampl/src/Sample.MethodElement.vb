' Implements the Sample command's side of the method-element contract: building the parameter and
' template signatures of its variable data, exposing its entries to the method run, initializing
' from configuration, loading and saving XML, showing its editor and verifying values.
' GetParamCode and GetTemplateCode visit the same data classifiers in the same order under the
' same option flags, so the nth parameter lines up with the nth template variable. Initialize must
' run first, because it sets _numberOfKinjects, which bounds the per-cycle loops of both signature
' builders, and it sets the purpose that both builders and both Verify overloads compare against.
' Verify checks fixed values, while the overload checks method variables depending on the
' verification mode.
Imports System.Collections.Specialized
Imports System.Text
Imports Solrato.ConfigurationManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class Sample
    Inherits BaseCommand

#Region "Method Implementations"
#Region "IMethodElement Implementation"

    ''' <summary>
    ''' Builds a string of ParameterIdentifier values, each preceded by a single space, for every
    ''' data classifier marked IsVariable. The result is empty when nothing is variable and
    ''' otherwise starts with a space. Any change to the order or to the flag gating here must also
    ''' be made in GetTemplateCode, or parameters and template variables will no longer pair up.
    ''' </summary>
    Public Overrides Function GetParamCode() As String
        Dim sign As New StringBuilder
        Dim field As FieldData
        Dim sys As SystemData
        Dim key As String

        'First we write out the Dynamic Data variables
        'If useSingleCyceKinetics look for et inject
        If useSingleCycleKinetics Then
            ' With single-cycle kinetics there is one position per concentration, looked up by
            ' "sample_pos_#" plus the cycle number; with _numberOfKinjects = 3 the keys are
            ' sample_pos_#1, sample_pos_#2 and sample_pos_#3, and with 0 the loop does not run.
            ' The '#' characters are stripped from the parameter identifier here, but not in the
            ' template form.
            For configCycle As Integer = 1 To _numberOfKinjects
                sys = CType(GetDataClassifierObject("sample_pos_#" & configCycle), SystemData)
                If sys.IsVariable Then
                    sign.Append(" " & sys.ParameterIdentifier.Replace("#", ""))
                End If
            Next
        Else
            ' Without single-cycle kinetics, only the single sample position entry is considered.
            sys = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
        End If
        ' Contact time, flow and volume are examined whatever the option flags are; each lookup
        ' must return the type named in its CType or the cast fails.
        field = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.ParameterIdentifier)
        End If
        field = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.ParameterIdentifier)
        End If
        sys = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If sys.IsVariable Then
            sign.Append(" " & sys.ParameterIdentifier)
        End If


        ' Dissociation time takes part only when UseDissociationTime is set.
        If UseDissociationTime Then
            field = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
        End If

        ' continuous flow


        sys = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
        ' The repeat dissociation end time is checked unconditionally, independent of
        ' UseDissociationTime.
        If sys.IsVariable Then
            sign.Append(" " & sys.ParameterIdentifier)
        End If
        ' STANDARD
        If UseExtraWash Then
            ' The extra wash position takes part only when the extra wash option is on.
            sys = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
        End If
        If UseStabilizationPeriod Then
            field = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
        End If
        ' The mix and non-mix branches are exclusive. Without mixing, only predip positions can
        ' follow, either per cycle or single. With mixing, the mix set is used instead, and any
        ' predip uses the mix-with predip position.
        If Not UseMix Then
            If Predip Then
                If useSingleCycleKinetics Then
                    For configCycle As Integer = 1 To _numberOfKinjects
                        ' Same per-cycle pattern as the sample positions, with keys
                        ' "sample_predip_pos_#1" up to _numberOfKinjects and '#' stripped from the
                        ' parameter identifier.
                        sys = CType(GetDataClassifierObject("sample_predip_pos_#" & configCycle), SystemData)
                        If sys.IsVariable Then
                            sign.Append(" " & sys.ParameterIdentifier.Replace("#", ""))
                        End If
                    Next
                Else
                    sys = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
                    If sys.IsVariable Then
                        sign.Append(" " & sys.ParameterIdentifier)
                    End If
                End If
            End If
        Else
            ' With mixing, these six entries are always examined in this fixed order, followed by
            ' the optional predip and stabilization entries and then the mix-with solution.
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            If Predip Then
                sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData)
                If sys.IsVariable Then
                    sign.Append(" " & sys.ParameterIdentifier)
                End If
            End If
            If UseMixStabilizationPeriod Then
                field = CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
                If field.IsVariable Then
                    sign.Append(" " & field.ParameterIdentifier)
                End If
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
        End If
        ' The four adaptive wash entries take part only when adaptive wash is enabled.
        If UseAdaptiveWash Then
            field = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VOLUME), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
        End If
        ' New method behavior when consecutive buffer injection
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            ' The sample A position joins the signature only when the purpose is buffer injection.
            sys = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.ParameterIdentifier)
            End If
        End If
        ' The sample name is examined regardless of flags, just before the user-defined columns.
        field = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.ParameterIdentifier)
        End If

        ' User-defined columns are appended without an IsVariable check, so each column always
        ' adds one identifier. Each column's Value must be a UserDefinedValues whose VariableName
        ' keys a FieldData entry. '#' is stripped here as for the per-cycle positions.
        For i As Integer = 0 To Me.UserDefinedColumns.Count - 1
            key = CType(Me.UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            field = CType(GetDataClassifierObject(key), FieldData)
            sign.Append(" " & field.ParameterIdentifier.Replace("#", ""))
        Next

        Return sign.ToString
    End Function

    ''' <summary>
    ''' Walks exactly the same entries, in the same order and under the same conditions as
    ''' GetParamCode, but appends VariableIdentifier instead. No '#' characters are stripped
    ''' anywhere in this form.
    ''' </summary>
    Public Overrides Function GetTemplateCode() As String
        Dim sign As New StringBuilder
        Dim field As FieldData
        Dim sys As SystemData
        Dim key As String
        'First we write out the Dynamic Data variables
        'If useSingleCyceKinetics look for et inject
        If useSingleCycleKinetics Then
            For configCycle As Integer = 1 To _numberOfKinjects
                sys = CType(GetDataClassifierObject("sample_pos_#" & configCycle), SystemData)
                If sys.IsVariable Then
                    ' Unlike the parameter form, the per-cycle identifier is appended unchanged.
                    sign.Append(" " & sys.VariableIdentifier)
                End If
            Next
        Else
            sys = CType(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If

        End If
        field = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.VariableIdentifier)
        End If
        field = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.VariableIdentifier)
        End If
        sys = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
        If sys.IsVariable Then
            sign.Append(" " & sys.VariableIdentifier)
        End If


        If UseDissociationTime Then
            field = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
        End If

        ' continuous flow


        sys = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData)
        If sys.IsVariable Then
            sign.Append(" " & sys.VariableIdentifier)
        End If

        If UseExtraWash Then
            sys = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
        End If
        If UseStabilizationPeriod Then
            field = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
        End If
        If Not UseMix Then
            If Predip Then
                If useSingleCycleKinetics Then
                    For configCycle As Integer = 1 To _numberOfKinjects
                        sys = CType(GetDataClassifierObject("sample_predip_pos_#" & configCycle), SystemData)
                        If sys.IsVariable Then
                            sign.Append(" " & sys.VariableIdentifier)
                        End If
                    Next
                Else
                    sys = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData)
                    If sys.IsVariable Then
                        sign.Append(" " & sys.VariableIdentifier)
                    End If
                End If
            End If
        Else
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            If Predip Then
                sys = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData)
                If sys.IsVariable Then
                    sign.Append(" " & sys.VariableIdentifier)
                End If
            End If
            If UseMixStabilizationPeriod Then
                field = CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
                If field.IsVariable Then
                    sign.Append(" " & field.VariableIdentifier)
                End If
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
        End If
        If UseAdaptiveWash Then
            field = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
            field = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData)
            If field.IsVariable Then
                sign.Append(" " & field.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
            sys = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VOLUME), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
        End If
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            sys = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_POS), SystemData)
            If sys.IsVariable Then
                sign.Append(" " & sys.VariableIdentifier)
            End If
        End If
        field = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData)
        If field.IsVariable Then
            sign.Append(" " & field.VariableIdentifier)
        End If
        For i As Integer = 0 To Me.UserDefinedColumns.Count - 1
            key = CType(Me.UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            field = CType(GetDataClassifierObject(key), FieldData)
            ' Every user-defined column contributes one identifier, matching the parameter form's
            ' count.
            sign.Append(" " & field.VariableIdentifier)
        Next
        Return sign.ToString
    End Function

    ''' <summary>
    ''' Each referable part's Value becomes a key of Id, a colon and the value, with a display text
    ''' of GuiName directly followed by the value. For example, Id "S1", GuiName "Sample" and part
    ''' "Pos" give the key "S1:Pos" and the text "SamplePos". The parts' own keys are not used.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As KeyValueList
        Dim ret As New KeyValueList
        Dim j As Integer
        Dim parts As KeyValueList = RefereableParts()
        For j = 0 To parts.Count - 1
            ret.Add(Id & ":" & parts(j).Value, GuiName & parts(j).Value)
        Next
        Return ret
    End Function


    ''' <summary>
    ''' Collects only FieldData entries whose descriptor says CanVary, so SystemData and other entry
    ''' types are left out. The list is returned in a container holding a single key, this command's
    ''' Id.
    ''' </summary>
    Public Overrides Function GetFields() As FieldDataContainer
        Dim arrayList As New ArrayList
        For Each myDictionaryEntry As DictionaryEntry In Me
            If TypeOf myDictionaryEntry.Value Is FieldData Then
                If CType(myDictionaryEntry.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.CanVary Then
                    arrayList.Add(myDictionaryEntry.Value)
                End If
            End If
        Next
        Dim fieldDataContainer As New FieldDataContainer
        fieldDataContainer.Add(Me.Id, arrayList)
        Return fieldDataContainer
    End Function

    ''' <summary>
    ''' Collects every entry of this command regardless of type, under its Id.
    ''' </summary>
    Public Overrides Function GetAllFields() As FieldDataContainer
        Dim arrayList As New ArrayList
        For Each myDictionaryEntry As DictionaryEntry In Me
            arrayList.Add(myDictionaryEntry.Value)
        Next
        Dim fieldDataContainer As New FieldDataContainer
        fieldDataContainer.Add(Me.Id, arrayList)
        Return fieldDataContainer
    End Function

    ''' <summary>
    ''' Filters on IsVariable instead of on the descriptor's Varies setting. The cast requires every
    ''' entry to be a DataClassifierBase.
    ''' </summary>
    Public Overrides Function GetVariables() As FieldDataContainer
        Dim arrayList As New ArrayList
        For Each myDictionaryEntry As DictionaryEntry In Me
            If CType(myDictionaryEntry.Value, DataClassifierBase).IsVariable Then
                arrayList.Add(myDictionaryEntry.Value)
            End If
        Next
        Dim fieldDataContainer As New FieldDataContainer
        fieldDataContainer.Add(Me.Id, arrayList)
        Return fieldDataContainer
    End Function

    ''' <summary>
    ''' Sets up a fresh command. Configuration values are read before the variable lists are
    ''' created, and the flow path is checked only after the placeholders exist.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        ' Initialization required for the tests.
        Try
            ' A failure to load the configuration section is only written to the console, and
            ' initialization continues with the values SampleConfiguration.Instance provides.
            ConfigurationManager.Instance.GetSection(SAMPLE_CONFIGURATION_SECTION_NAME)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        ' Limits are adjusted after the section load attempt and before any configuration value is
        ' read.
        AdjustConfigurationLimits()

        Me.Id = id
        ' Change the configuration setting
        Me.Name = SampleConfiguration.Instance.sampleName
        Me.CommandRuleType = SampleConfiguration.Instance.ruleType
        ' This value bounds the per-cycle loops in GetParamCode and GetTemplateCode.
        _numberOfKinjects = SampleConfiguration.Instance.MaxNoOfConcPerCycle
        _purpose = SampleConfiguration.Instance.DefaultPurpose
        _detectionAdapter = MethodManager.Instance.GetDetectionAdapter
        '<SystemData name="Position *" fullIdentifier="#1.1.2.1.1" varies="None" readWriteMode="ReadWrite"/>
        '<SystemData name="Contact time" fullIdentifier="#1.1.2.1.2" varies="None" readWriteMode="ReadWrite"/>
        '<SystemData name="Flowrate" fullIdentifier="#System.Flowrate" varies="None" readWriteMode="ReadWrite"/>
        '<SystemData name="SampleVolume (Method Saved Env. Variable)" fullIdentifier="#System.SampleVolume" varies="None" readWriteMode="ReadWrite"/>
        '<DynamicData name="Dissociation Time *" fullIdentifier="#1.1.2.1.3" varies="None" readWriteMode="ReadWrite" linkToName="Contact time"/>
        '<SystemData name="Stabilization Period" fullIdentifier="#1.1.2.1.4" varies="None" readWriteMode="ReadWrite"/>
        '<SystemData name="Sample Name" fullIdentifier="#1.1.2.1.5" varies="None" readWriteMode="ReadWrite"/>
        Me.CreateOriginalVariablesList()
        ' The placeholders are created after the original variables list, and EnsureValidFlowPath
        ' runs after both.
        Me.CreateInternalDataPlaceholders() '(add old data that later go into the Dynamic data)
        EnsureValidFlowPath()
        _evaluationPurpose = SampleConfiguration.Instance.DefaultEvalutionPurpose
    End Sub

    Public Overrides Sub PrintTemplate()

    End Sub

    Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)
        ' Command-specific data is read before the data classifier objects; SaveCommand writes
        ' them in the same order.
        LoadCommandSpecificData(node)
        Me.LoadDataClassifierObjects(node, methodRunVersion)
    End Sub

    Public Overrides Sub SaveCommand(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        ' Mirrors LoadCommand: specific data first, then the data classifier objects.
        SaveCommandSpecificData(method, node)
        Me.SaveDataClassifierObjects(method, node)
    End Sub

    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        ' Every call creates a new SampleControl bound to this command and the given parent.
        Dim x As New SampleControl(Me, parentControl)
        x.Show()
    End Sub

    Public Overrides Sub HideCommand()
    End Sub


    ''' <summary>
    ''' Accumulates with VB's non-short-circuiting And, so every check still runs and adds its
    ''' message to the builder after an earlier check has failed. A fixed value is checked only when
    ''' the matching item is not variable.
    ''' </summary>
    Public Overrides Function Verify(ByRef message As StringBuilder) As Boolean
        Dim returnValue As Boolean = True
        ' do not verify according to the method file 
        ' (user is probably understanding the method will not run if textboxes are empty when highliting the textboxs and asking for stuff) 
        If Not IsSampleNameVariable Then
            returnValue = returnValue And VerifySolutionName(SampleName, message)
        End If

        If Not IsDissociationTimeVariable Then
            ' Converting with the invariant culture always gives '.' as the decimal separator; for
            ' example, 2.5 becomes "2.5" under any locale.
            returnValue = returnValue And VerifyDissociationTime(DissociationTime.ToString(System.Globalization.CultureInfo.InvariantCulture), message)
        End If
        ' Flow rate and flow path are verified in every case.
        returnValue = returnValue And VerifyFlowRate(FlowRate.ToString(System.Globalization.CultureInfo.InvariantCulture), message)
        returnValue = returnValue And Me.VerifyFlowPath(Me.FlowPath, message)
        'Extra Solution Options (Wash, reflow)
        If _useExtraWash Then
            returnValue = returnValue And VerifyExtraWashSolutionName(Me.ExtraWashWith, message)
        End If
        ' The sample volume derived from flow rate and contact time is checked only when contact
        ' time is fixed.
        If Not IsContactTimeVariable Then
            ' Check that sample volume can be  written to RTM
            returnValue = returnValue And VerifySampleVolume(FlowRate, ContactTime, message, False)
        End If
        ' Need Sample A position and sample A is written on the RTM
        If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            ' For buffer injection, the solution A name is checked only when it is not variable.
            ' The solution A volume, derived from flow rate and its first contact time, is always
            ' checked.
            If Not IsSampleANameVariable Then
                returnValue = returnValue And VerifySolutionAName(SolutionA, message)
            End If
            ' Check that sample volume can be  written to RTM
            returnValue = returnValue And VerifySampleAVolume(FlowRate, SolutionAFirstContactTime, message)
        End If

        If UseMix Then
            returnValue = returnValue And VerifyMixWithName(MixWithSolution, message)
            ' CStr converts with the current culture, unlike the invariant-culture conversions
            ' above.
            returnValue = returnValue And VerifyMixFraction(CStr(MixWithFraction), message)
            If UseMixStabilizationPeriod Then
                returnValue = returnValue And VerifyStabilizationPeriod(CStr(MixStabilizationPeriod), message)
            End If
        End If
        ' Adaptive wash solution and value are verified only when adaptive wash is enabled.
        If UseAdaptiveWash Then
            returnValue = returnValue And VerifyAdaptableWashSolution(AdaptiveWashSolution, message)
            returnValue = returnValue And VerifyAdaptableWashValue(AdaptiveWashValue, message)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Every check runs even after an earlier one fails, and any failure makes the result False. In
    ''' run mode there is a single VerifyMethodVariables pass with True. In the other mode the False
    ''' pass and the purpose check always run, and the True pass is added only when
    ''' userDefinedVariables is Nothing.
    ''' </summary>
    Public Overloads Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        Dim returnValue As Boolean = True

        If verifyMode = BaseCommand.verificationMode.runMode Then
            If Not Me.VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                returnValue = False
            End If
        Else 'SSP
            ' The True pass is run here only when no user-defined variables were supplied.
            If userDefinedVariables Is Nothing Then
                If Not Me.VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                    returnValue = False
                End If
            End If

            If Not Me.VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then
                returnValue = False
            End If
            ' The purpose is verified only outside run mode.
            If Not VerifyPurpose(message) Then
                returnValue = False
            End If


        End If

        Return returnValue

    End Function
#End Region

#End Region

End Class
