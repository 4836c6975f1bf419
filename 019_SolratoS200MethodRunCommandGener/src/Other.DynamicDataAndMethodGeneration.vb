' Builds the data objects that make up this command's editable and system-supplied values, then
' turns them into method-language text for one of three forms: a single inject with or without a
' preceding mix, or a dual co-inject. CreateDynamicData must run first, because it registers every
' FieldData and SystemData object under its descriptor name through CreateFieldData and
' CreateSystemData. The three generator functions later fetch those same objects with
' GetDataClassifierObject, using the _DYN_DATA_ constants that were passed when each descriptor
' was built. The flags set during creation, such as UseMix, UseExtraWash and
' UseStabilizationPeriod, later decide which optional lines the generators append.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class [Other]
    Inherits BaseCommand


#Region " Dynamic Data Objects "

    ''' <summary>
    ''' Creates a new field data object of the specified type
    ''' </summary>
    Private Function CreateFieldData(ByVal dynamicDataObject As DynamicDataDescriptor, ByVal value As ValueBase, ByVal ownerUiText As String, ByVal isVariable As Boolean, ByVal fieldUiText As String, Optional ByVal visibility As FieldDataVisibility = FieldDataVisibility.MethodDefinition) As FieldData
        ' Builds a user-facing field and registers it under its descriptor name so the generators
        ' can look it up later. The same fieldUiText goes to both the constructor and UiText. The
        ' object is returned so callers can read its Id, as CreateDynamicData does for the
        ' solution field.
        Dim fd As New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)
        ' IsVariable decides what a generator writes for this value: the field's
        ' ParameterIdentifier when True, or the command's current property value when False.
        fd.IsVariable = isVariable
        fd.UiText = fieldUiText
        ' Visibility defaults to MethodDefinition when the argument is omitted. Every caller in
        ' this file still passes it explicitly.
        fd.Visibility = visibility
        'Assuring that only one object with a key normally defined in the resource name is added to the dictionary
        Me.AddDataClassifierObject(fd.DynamicDataDescriptor.Name, fd)
        ' Returned after registration, so the object is already in the lookup dictionary when the
        ' caller sees it.
        Return fd

    End Function

    ''' <summary>
    ''' Creates a new SystemData object and returns it.
    ''' </summary>
    Private Function CreateSystemData(ByVal dynamicDataObject As DynamicDataDescriptor, ByVal value As ValueBase, ByVal isVariable As Boolean) As SystemData
        ' A system value has no owner text, UI text or visibility, unlike CreateFieldData. Only
        ' the descriptor, the value and the variable flag are set before it is registered under
        ' the descriptor name.
        Dim sd As New SystemData(dynamicDataObject, value)
        sd.IsVariable = isVariable
        'Assuring that only one object with a key normally defined in the resource name is added to the dictionary
        Me.AddDataClassifierObject(sd.DynamicDataDescriptor.Name, sd)
        ' Callers here ignore the returned object and only rely on the registration done above.
        Return sd

    End Function

    ''' <summary>
    ''' Creates the dynamic data objects needed in the model 
    ''' </summary>
    Private Sub CreateDynamicData()

        'Getting the present values of the settings
        Dim mySettings As KeyValueList = Me.GetCurrentSettings
        ' Constraints supply the minimum and maximum bounds for the range values below, while the
        ' settings supply their current values. Both lists are read once and reused for every
        ' descriptor.
        Dim myConstraints As KeyValueList = Me.GetCurrentConstraints

        ' One descriptor variable and one value variable are reused for every object. Each is
        ' overwritten before its next use, so the order of the blocks below decides which
        ' descriptor pairs with which value.
        Dim dynDataObject As DynamicDataDescriptor
        Dim var As ValueBase

        'The name of the solution to use
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_SOLUTION_NAME, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Solution, _
                                                  True, _
                                                  Nothing, _
                                                  1, _
                                                  "", _
                                                  True, _
                                                  Nothing, _
                                                  SolutionType.OtherSolution)
        ' Captures the Id of the solution field so the position, volume and overfill descriptors
        ' below can be given a reference to it. The solution field must therefore be created
        ' before them.
        Dim solutionFieldDataId As String
        var = New StringValue()
        ' The setting value is converted with CStr and stored in a fresh StringValue before the
        ' field is built.
        DirectCast(var, StringValue).Value = CStr(mySettings.ItemValue(_SETTING_SOLUTION))
        ' Only the Id of the new field is kept. The field object itself stays reachable through
        ' the data classifier dictionary.
        solutionFieldDataId = Me.CreateFieldData(dynDataObject, var, Me.Name, False, _TEXT_SOLUTION, FieldDataVisibility.MethodDefinition).Id


        'The "position" to move the solution to
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_POS, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Position, _
                                                  True, _
                                                  Nothing, _
                                                  1, _
                                                  "", _
                                                  True, _
                                                  solutionFieldDataId, _
                                                  SolutionType.NotASolution)

        ' The position starts as an empty PositionValue, and CreateSystemData is told it is
        ' variable (True). This is why generators always write its ParameterIdentifier rather than
        ' a literal.
        var = New PositionValue()
        Me.CreateSystemData(dynDataObject, var, True)


        'The volume to transfer
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_VOL, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Volume, _
                                                  False, _
                                                  Nothing, _
                                                  1, _
                                                  "", _
                                                  True, _
                                                  solutionFieldDataId, _
                                                  SolutionType.NotASolution)
        ' The volume range takes its current value from the settings and its bounds from the
        ' constraints. CInt throws if any stored value cannot be converted to an integer, which
        ' stops CreateDynamicData partway through.
        var = New IntegerRangeValue(CInt(mySettings.ItemValue(_SETTINGS_VOLUME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME)))
        Me.CreateSystemData(dynDataObject, var, True)

        ' The overfill descriptor also receives solutionFieldDataId, tying it to the same solution
        ' field as the position and volume.
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_OVERFILL, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Overfill, _
                                                  False, _
                                                  Nothing, _
                                                  1, _
                                                  "", _
                                                  True, _
                                                  solutionFieldDataId, _
                                                  SolutionType.NotASolution)

        ' Unlike the other ranges, overfill starts from a fixed 40 passed to IntegerRangeValue,
        ' rather than a settings value with constraint bounds.
        var = New IntegerRangeValue(40)
        Me.CreateSystemData(dynDataObject, var, True)

        'The flow rate to use
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_FLOW, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Generic, _
                                                  False, _
                                                  Nothing, _
                                                  2, _
                                                  "", _
                                                  True, _
                                                  Nothing, _
                                                  SolutionType.NotASolution)
        ' The flow rate range is built the same way as volume: current value from settings,
        ' minimum and maximum from constraints.
        var = New IntegerRangeValue(CInt(mySettings.ItemValue(_SETTINGS_FLOW)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MIN_FLOW)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MAX_FLOW)))
        ' The flow rate is a non-variable field. Generators therefore write CStr(Me.FlowRate) for
        ' it unless its IsVariable flag is changed elsewhere.
        Me.CreateFieldData(dynDataObject, var, Me.Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)


        'The flow path to use
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_FLOW_PATH, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Generic, _
                                                  False, _
                                                  Nothing, _
                                                  1, _
                                                  "", _
                                                  True, _
                                                  Nothing, _
                                                  SolutionType.NotASolution)
        ' The flow path starts as an empty StringValue. Its text is produced later by
        ' GetFlowPathMDLCode, not read from this field in this file.
        var = New StringValue()
        Me.CreateFieldData(dynDataObject, var, Me.Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.MethodDefinition)


        'The contact time to use
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_CONTACT_TIME, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Generic, _
                                                  False, _
                                                  Nothing, _
                                                  2, _
                                                  "", _
                                                  True, _
                                                  Nothing, _
                                                  SolutionType.NotASolution)
        ' The contact time range follows the same settings and constraint pattern. Every generator
        ' reads this field's IsVariable flag to choose between an identifier and Me.ContactTime.
        var = New IntegerRangeValue(CInt(mySettings.ItemValue(_SETTINGS_CONTACT_TIME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)))
        Me.CreateFieldData(dynDataObject, var, Me.Name, False, _TEXT_CONTACT_TIME, FieldDataVisibility.MethodDefinition)


        'The dissociation time to use
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                                  DynamicDataOwnerType.Command, _
                                                  _DYN_DATA_DISSOCIATION_TIME, _
                                                  DynamicDataVaries.CanVary, _
                                                  DynamicDataScope.internal, _
                                                  DynamicDataType.Generic, _
                                                  False, _
                                                  Nothing, _
                                                  2, _
                                                  "", _
                                                  True, _
                                                  Nothing, _
                                                  SolutionType.NotASolution)
        ' The dissociation time range is built from the settings and constraint keys for
        ' dissociation.
        var = New IntegerRangeValue(CInt(mySettings.ItemValue(_SETTINGS_DISSOCIATION_TIME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)), _
                                    CInt(myConstraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)))
        Me.CreateFieldData(dynDataObject, var, Me.Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.MethodDefinition)
        ' Set to True every time, since the dissociation time field is always created just above.
        _useDissociationTime = True


        ' This system value holds the end time of the dissociation report point. Each generator
        ' passes its ParameterIdentifier as the final argument of its last
        ' GenerateReportPointMDLCode call.
        dynDataObject = New DynamicDataDescriptor(Me.Id, _
                                     DynamicDataOwnerType.Command, _
                                     _DYN_DATA_RPT_DISSOCIATION_END_TIME, _
                                     DynamicDataVaries.CanVary, _
                                     DynamicDataScope.internal, _
                                     DynamicDataType.Generic, _
                                     False, _
                                     Nothing, _
                                     0, _
                                     "", _
                                     True, _
                                     Nothing, _
                                     SolutionType.NotASolution)
        ' Starts as an IntegerRangeValue built with no arguments, and is registered as variable so
        ' only its identifier reaches the method text.
        var = New IntegerRangeValue()
        Me.CreateSystemData(dynDataObject, var, True)

        'the predip field
        If String.Compare(CStr(mySettings.ItemValue(_SETTINGS_PREDIP)), _USED_YES, True) = 0 Then
            ' The comparison above ignores case, so any casing of the _USED_YES text turns predip
            ' on.
            _usePredip = True
            ' UpdatePredipFields receives the same boolean that was stored in _usePredip, so the
            ' flag and the fields it controls are set together.
            UpdatePredipFields(True)
        Else
            _usePredip = False
            UpdatePredipFields(False)
        End If


        ' Runs before the mix check below, passing True only when Purpose equals _PURPOSE_COINJECT
        ' exactly, with case-sensitive Equals.
        UpdateCoInjectSpecificFields(Me.Purpose.Equals(_PURPOSE_COINJECT))


        ' Mix is enabled only when the setting says yes and the purpose is not co-inject. A
        ' co-inject command therefore always has UseMix set to False, whatever the setting holds.
        If String.Compare(CStr(mySettings.ItemValue(_SETTINGS_USE_MIX_WITH)), _USED_YES, True) = 0 And (Not Me.Purpose.Equals(_PURPOSE_COINJECT)) Then
            UseMix = True
            UpdateMixField(True)
        Else
            UseMix = False
            UpdateMixField(False)
        End If

        ' The stabilization period flag is read from settings the same way.
        ' GenerateQualityOrSpeedMethodWithoutMix, GenerateQualityOrSpeedMethodWithMix and
        ' GenerateCoInjectMethod each check it to decide whether to append a Wait line.
        If String.Compare(CStr(mySettings.ItemValue(_SETTINGS_USE_STABILIZATION_PERIOD)), _USED_YES, True) = 0 Then
            UseStabilizationPeriod = True
            UpdateStabilizationPeriodField(True)
        Else
            UseStabilizationPeriod = False
            UpdateStabilizationPeriodField(False)
        End If

        ' The extra wash flag chosen here later decides whether a generator appends a Washpos line
        ' (CoWashpos for co-inject).
        If String.Compare(CStr(mySettings.ItemValue(_SETTINGS_USE_EXTRA_WASH)), _USED_YES, True) = 0 Then
            UseExtraWash = True
            UpdateExtraWashField(True)
        Else
            UseExtraWash = False
            UpdateExtraWashField(False)
        End If


    End Sub


    ''' <summary>
    ''' Generates the MDL code for a quality or speed command not using a mix volume.
    ''' "Kinject" is used instead of "Inject" if purpose is quality
    ''' </summary>
    Private Function GenerateQualityOrSpeedMethodWithoutMix() As String

        ' The output is built as lines, each started with Environment.NewLine, so the returned
        ' text always begins with a line break. Order: Flow, INJECTID, Flowpath, the inject line,
        ' two report points, an optional Washpos line and an optional Wait line.
        Dim mDLCode As String
        Dim mDLCodeLine As String
        Dim variableName As String
        Dim flowRateValue As String
        Dim volume As String
        Dim injectID As String
        Dim dissociationTime As String
        Dim reportPointTimeMDLCode As String
        Dim contactTimeIsVariable As Boolean
        Dim contactTimeValue As String
        Dim extraWashVolumeValue As String
        Dim dynData As SystemData
        Dim field As FieldData
        Dim dissociationEndTimeVariable As String
        Dim dissociationEndReportPoint As String
        Dim stabilizationPeriod As String

        ' DirectCast throws if the stored object is not a SystemData. A missing key would leave
        ' dynData as Nothing and fail at the next line, so CreateDynamicData must have run.
        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        variableName = dynData.ParameterIdentifier
        ' The command identifier is wrapped in literal double quotes. With Name "Cmd" and
        ' NameIdentifier 3, this gives INJECTID "Cmd_3".
        injectID = "INJECTID " + """" + Me.GetCommandIdentifierForMethod + """"

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        contactTimeIsVariable = field.IsVariable

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        ' Fixed or variable choice: a variable flow field contributes its parameter identifier,
        ' otherwise the current FlowRate, e.g. 30, is written as the text "30".
        If field.IsVariable Then
            flowRateValue = field.ParameterIdentifier
        Else
            flowRateValue = CStr(Me.FlowRate)
        End If

        ' The volume is a SystemData registered as variable, so its identifier is always used and
        ' no fixed-value branch exists.
        volume = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
        If field.IsVariable Then
            dissociationTime = field.ParameterIdentifier
        Else
            dissociationTime = CStr(Me.DissociationTime)
        End If


        Dim predipPositionMDLCode As String

        ' With predip on, the inject line starts with the predip position identifier. Otherwise
        ' the main position identifier fills that slot, so the same identifier appears twice in a
        ' row.
        If Me.Predip Then
            predipPositionMDLCode = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
        Else
            predipPositionMDLCode = variableName
        End If

        ' The assignment with = resets mDLCode, so the text is rebuilt on each call rather than
        ' accumulated.
        mDLCode = Environment.NewLine & "Flow " & flowRateValue
        mDLCode &= Environment.NewLine & injectID
        mDLCode &= Environment.NewLine & "Flowpath " & Me.GetFlowPathMDLCode()


        ' The purpose comparison here is case-sensitive. Only an exact match gives a Kinject line,
        ' and any other purpose, including a differently cased one, gives Inject.
        If String.Compare(Me.Purpose, _PURPOSE_QUALITY) = 0 Then
            'quality method
            mDLCodeLine = "* Kinject" & " " & predipPositionMDLCode & " " & variableName & " " & volume & " " & flowRateValue & " " & dissociationTime
        Else
            mDLCodeLine = "* Inject" & " " & predipPositionMDLCode & " " & variableName & " " & volume & " " & flowRateValue & " " & dissociationTime
        End If


        ' The contact time is resolved after the inject line because it feeds only the report
        ' point calls below, not the inject line itself.
        If contactTimeIsVariable Then
            contactTimeValue = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
        Else
            contactTimeValue = CStr(Me.ContactTime)
        End If

        ' The first report point uses the part stored under _COMMAND_SPEED, passes Nothing as its
        ' third argument, and ends with the contact time value.
        reportPointTimeMDLCode = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, _
                                                                              CStr(Me.RefereableParts().ItemValue(_COMMAND_SPEED)), _
                                                                              Nothing, _
                                                                              contactTimeValue)

        'add dissociation end report point
        dissociationEndTimeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
        ' contactTimeValue, the last argument of the first call, is passed again as the third
        ' argument here. This ties the dissociation end report point to the first one, and the
        ' call ends with the dissociation end identifier.
        dissociationEndReportPoint = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts().ItemValue("DISSTIME")), contactTimeValue, dissociationEndTimeVariable)

        ' The inject line and both report points are appended together, each on its own line, in
        ' this fixed order.
        mDLCode &= Environment.NewLine & mDLCodeLine & Environment.NewLine & reportPointTimeMDLCode & Environment.NewLine & dissociationEndReportPoint

        'if extra wash used then add the wash
        If Me.UseExtraWash Then
            dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            ' Generating the text has a side effect: ExtraWashPosition is overwritten with the
            ' extra wash position identifier.
            Me.ExtraWashPosition = dynData.ParameterIdentifier

            ' Without a mix, the extra wash reuses the injection volume identifier.
            extraWashVolumeValue = volume

            mDLCode &= Environment.NewLine
            mDLCode &= "Washpos " & Me.ExtraWashPosition & " " & extraWashVolumeValue
        End If

        ' When enabled, the Wait line is always the last line, after any wash. A fixed period of
        ' 60 would give "Wait -b 60".
        If Me.UseStabilizationPeriod Then
            'when using stabilization period add stabilization time to the method code
            field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                stabilizationPeriod = field.ParameterIdentifier
            Else
                stabilizationPeriod = CStr(Me.StabilizationPeriod)
            End If
            mDLCode &= Environment.NewLine
            mDLCode &= "Wait -b " & stabilizationPeriod
        End If


        ' Each optional line is added only when its flag was set, so a command with no extras ends
        ' at the dissociation end report point.
        Return mDLCode

    End Function

    ''' <summary>
    ''' Same layout as the version without a mix, except that a TTMix line is inserted after
    ''' Flowpath and the inject line draws from the mix position and mix volume. It relies on the
    ''' mix objects (_DYN_DATA_MIX_POS, _DYN_DATA_MIX_WITH_POS, mix volumes and fraction) being
    ''' registered, so it fails if the mix fields were never created.
    ''' </summary>
    Private Function GenerateQualityOrSpeedMethodWithMix() As String

        Dim mDLCode As String
        Dim mDLCodeLine As String
        Dim variableName As String
        Dim flowRateValue As String
        Dim volume As String
        Dim injectID As String
        Dim dissociationTime As String
        Dim reportPointTimeMDLCode As String
        Dim contactTimeValue As String
        Dim extraWashVolumeValue As String
        Dim solutionPosition As String
        Dim mixSolutionPosition As String
        Dim dynData As SystemData
        Dim field As FieldData
        Dim dissociationEndTimeVariable As String
        Dim dissociationEndReportPoint As String
        Dim stabilizationPeriod As String
        Dim flowMixVariableName As String
        Dim flowMixVolumeVariable As String
        Dim flowMixWithPositionVariable As String
        Dim flowMixWithVolumeVariable As String
        Dim fractionVariable As String
        Dim totalMixVolumeVariable As String
        Dim mixStabilizationPeriodText As String = ""


        'flow position
        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        ' The main flow position identifier appears twice in the TTMix line, once directly and
        ' once through the solutionPosition alias.
        variableName = dynData.ParameterIdentifier

        'mix position
        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
        ' The mix position identifier is used both in TTMix and twice in the inject line below.
        flowMixVariableName = dynData.ParameterIdentifier

        'mix with position
        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
        flowMixWithPositionVariable = dynData.ParameterIdentifier


        injectID = "INJECTID " + """" + Me.GetCommandIdentifierForMethod + """"

        'contact time
        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        ' Only the variable flag is kept here. The contact time field is looked up again later
        ' when the report points are built.
        Dim contactTimeIsVariable As Boolean = field.IsVariable

        'flow rate
        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If field.IsVariable Then
            flowRateValue = field.ParameterIdentifier
        Else
            flowRateValue = CStr(Me.FlowRate)
        End If

        'mix fraction
        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
        ' A fixed fraction is written as CStr(Me.MixWithFraction). A variable one is written as
        ' its parameter identifier.
        If field.IsVariable Then
            fractionVariable = field.ParameterIdentifier
        Else
            fractionVariable = CStr(Me.MixWithFraction)
        End If


        ' mixStabilizationPeriodText stays "" unless the mix stabilization period is used, and it
        ' is only appended in that case.
        If Me.UseMixStabilizationPeriod Then
            field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                mixStabilizationPeriodText = field.ParameterIdentifier
            Else
                mixStabilizationPeriodText = CStr(Me.MixStabilizationPeriod)
            End If
        End If

        volume = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier
        ' The total mix volume identifier goes into TTMix, while the plain volume found just above
        ' does not appear in any line this function writes.
        totalMixVolumeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData).ParameterIdentifier

        ' Both aliases copy identifiers already read, so TTMix repeats variableName and the inject
        ' line repeats flowMixVariableName.
        solutionPosition = variableName
        flowMixVolumeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData).ParameterIdentifier
        mixSolutionPosition = flowMixVariableName
        flowMixWithVolumeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData).ParameterIdentifier


        Dim predipPositionMDLCode As String

        ' With predip on, the first TTMix slot is the mix-with predip position. Otherwise the
        ' mix-with position fills it, so that identifier appears twice in a row.
        If Me.Predip Then
            predipPositionMDLCode = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData).ParameterIdentifier
        Else
            predipPositionMDLCode = flowMixWithPositionVariable
        End If


        'dissociation time 
        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
        If field.IsVariable Then
            dissociationTime = field.ParameterIdentifier
        Else
            dissociationTime = CStr(Me.DissociationTime)
        End If


        ' The first three lines match the version without a mix. The extra NewLine then starts the
        ' TTMix line.
        mDLCode = Environment.NewLine & "Flow " & flowRateValue
        mDLCode &= Environment.NewLine & injectID
        mDLCode &= Environment.NewLine & "Flowpath " & Me.GetFlowPathMDLCode()
        mDLCode &= Environment.NewLine

        ' Both branches write the same seven tokens. The second adds " -w" with no space before
        ' the period, so a fixed period of 20 ends the line with "-w20".
        If Not Me.UseMixStabilizationPeriod Then
            mDLCode &= "TTMix " & predipPositionMDLCode & " " & flowMixWithPositionVariable & " " & solutionPosition & " " & variableName & " " & flowMixVariableName & " " & totalMixVolumeVariable & " " & fractionVariable
        Else
            mDLCode &= "TTMix " & predipPositionMDLCode & " " & flowMixWithPositionVariable & " " & solutionPosition & " " & variableName & " " & flowMixVariableName & " " & totalMixVolumeVariable & " " & fractionVariable & " -w" & mixStabilizationPeriodText
        End If
        ' The case-sensitive purpose check again picks Kinject or Inject, but here the line
        ' injects from the mix position with the mix volume.
        If String.Compare(Me.Purpose, _PURPOSE_QUALITY) = 0 Then
            'quality method
            mDLCodeLine = "* Kinject" & " " & mixSolutionPosition & " " & flowMixVariableName & " " & flowMixVolumeVariable & " " & flowRateValue & " " & dissociationTime
        Else
            mDLCodeLine = "* Inject" & " " & mixSolutionPosition & " " & flowMixVariableName & " " & flowMixVolumeVariable & " " & flowRateValue & " " & dissociationTime
        End If

        If contactTimeIsVariable Then
            contactTimeValue = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
        Else
            contactTimeValue = CStr(Me.ContactTime)
        End If

        ' The report point pair is built exactly as in the version without a mix, chaining the
        ' contact time into the dissociation end point.
        reportPointTimeMDLCode = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, _
                                                                              CStr(Me.RefereableParts().ItemValue(_COMMAND_SPEED)), _
                                                                              Nothing, _
                                                                              contactTimeValue)

        'add dissociation end report point
        dissociationEndTimeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
        dissociationEndReportPoint = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts().ItemValue("DISSTIME")), contactTimeValue, dissociationEndTimeVariable)

        mDLCode &= Environment.NewLine & mDLCodeLine & Environment.NewLine & reportPointTimeMDLCode & Environment.NewLine & dissociationEndReportPoint

        'if extra wash used then add the wash
        If Me.UseExtraWash Then
            dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            Me.ExtraWashPosition = dynData.ParameterIdentifier

            ' With a mix, the extra wash uses the mix volume identifier rather than the injection
            ' volume.
            extraWashVolumeValue = flowMixVolumeVariable

            mDLCode &= Environment.NewLine
            mDLCode &= "Washpos " & Me.ExtraWashPosition & " " & extraWashVolumeValue
        End If

        ' The stabilization Wait line is appended last, the same way as in the version without a
        ' mix.
        If Me.UseStabilizationPeriod Then
            'when using stabilization period add stabilization time to the method code
            field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                stabilizationPeriod = field.ParameterIdentifier
            Else
                stabilizationPeriod = CStr(Me.StabilizationPeriod)
            End If
            mDLCode &= Environment.NewLine
            mDLCode &= "Wait -b " & stabilizationPeriod
        End If

        ' The returned text begins with a line break, like the other generators.
        Return mDLCode
    End Function


    ''' <summary>
    ''' Writes a dual injection: two INJECTID lines, a single Coinject line covering both positions
    ''' and volumes, and three chained report points. It needs the second position, volume, contact
    ''' time, predip and coinject end objects, which are registered outside this file.
    ''' </summary>
    Private Function GenerateCoInjectMethod() As String
        Dim mDLCode As String
        Dim mDLCodeLine As String

        Dim variableName As String
        Dim variableName2 As String
        Dim flowRateValue As String
        Dim volume As String
        Dim volume2 As String
        Dim injectID As String
        Dim dissociationTime As String
        Dim contactTimeValue As String
        Dim contactTime2Value As String
        Dim dynData As SystemData
        Dim field As FieldData
        Dim dissociationEndTimeVariable As String
        Dim dissociationEndReportPoint As String
        Dim stabilizationPeriod As String
        Dim coinjectEndTimeVariable As String
        Dim firstSubCommandInjectReportPoint As String
        Dim secondSubCommandInjectReportPoint As String

        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_POS), SystemData)
        variableName = dynData.ParameterIdentifier

        dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_POS2), SystemData)
        variableName2 = dynData.ParameterIdentifier

        ' The two identifiers differ only in their ":Dual_1" and ":Dual_2" suffixes. With Name
        ' "Cmd" and NameIdentifier 3, this gives INJECTID "Cmd_3:Dual_1" on one line and INJECTID
        ' "Cmd_3:Dual_2" on the next.
        injectID = "INJECTID " + """" + Me.GetCommandIdentifierForMethod + ":Dual_1" + """"
        injectID &= Environment.NewLine & "INJECTID " + """" + Me.GetCommandIdentifierForMethod + ":Dual_2" + """"

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        ' The first and second contact time flags are read independently, so either contact time
        ' can be variable on its own.
        Dim contactTimeIsVariable As Boolean = field.IsVariable

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData)
        Dim contactTime2IsVariable As Boolean = field.IsVariable

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If field.IsVariable Then
            flowRateValue = field.ParameterIdentifier
        Else
            flowRateValue = CStr(Me.FlowRate)
        End If

        volume = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier
        ' Both volumes are system values, so only their identifiers appear in the Coinject and
        ' CoWashpos lines.
        volume2 = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_VOL2), SystemData).ParameterIdentifier

        field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
        If field.IsVariable Then
            dissociationTime = field.ParameterIdentifier
        Else
            dissociationTime = CStr(Me.DissociationTime)
        End If


        Dim predipPositionMDLCode As String
        Dim predipPositionMDLCode2 As String

        ' Each half picks its predip slot on its own. Predip decides the first and Predip2 the
        ' second, each falling back to its own position identifier.
        If Me.Predip Then
            predipPositionMDLCode = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
        Else
            predipPositionMDLCode = variableName
        End If

        If Me.Predip2 Then
            predipPositionMDLCode2 = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION_2), SystemData).ParameterIdentifier
        Else
            predipPositionMDLCode2 = variableName2
        End If


        ' The Flow and Flowpath lines are shared by both halves. The injectID text already
        ' contains its own internal line break.
        mDLCode = Environment.NewLine & "Flow " & flowRateValue
        mDLCode &= Environment.NewLine & injectID
        mDLCode &= Environment.NewLine & "Flowpath " & Me.GetFlowPathMDLCode()
        ' Token order: predip1, position1, volume1, predip2, position2, volume2, flow,
        ' dissociation time. With fixed flow 30 and dissociation 120, the line ends with "30 120".
        mDLCodeLine = "* Coinject" & " " & predipPositionMDLCode & " " & variableName & " " & volume & " " & predipPositionMDLCode2 & " " & variableName2 & " " & volume2 & " " & flowRateValue & " " & dissociationTime


        ' Resolves the first contact time, which is passed as the last argument of the first
        ' report point and the third argument of the second.
        If contactTimeIsVariable Then
            contactTimeValue = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
        Else
            contactTimeValue = CStr(Me.ContactTime)
        End If

        If contactTime2IsVariable Then
            contactTime2Value = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData).ParameterIdentifier
        Else
            contactTime2Value = CStr(Me.ContactTime2)
        End If

        'add first subcommand inject report point
        firstSubCommandInjectReportPoint = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, _
                                                                              CStr(Me.RefereableParts().ItemValue("INJECT1")), _
                                                                              Nothing, _
                                                                              contactTimeValue)

        'add coinject-end report point
        coinjectEndTimeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_RPT_COINJECT_END_TIME), SystemData).ParameterIdentifier
        ' This call takes the contact time as its third argument and the coinject end identifier
        ' as its last, linking it to the first report point.
        secondSubCommandInjectReportPoint = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts().ItemValue("INJECT2")), contactTimeValue, coinjectEndTimeVariable)

        'add dissociation end report point
        dissociationEndTimeVariable = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
        ' The coinject end identifier is passed on as the third argument, so the dissociation end
        ' report point follows the second sub-command rather than the contact time.
        dissociationEndReportPoint = Me.CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts().ItemValue("DISSTIME")), coinjectEndTimeVariable, dissociationEndTimeVariable)

        ' Appends the Coinject line and the three report points in chain order, each on its own
        ' line.
        mDLCode &= Environment.NewLine & mDLCodeLine & Environment.NewLine & firstSubCommandInjectReportPoint & Environment.NewLine & secondSubCommandInjectReportPoint & Environment.NewLine & dissociationEndReportPoint

        If Me.UseExtraWash Then
            dynData = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
            Me.ExtraWashPosition = dynData.ParameterIdentifier

            mDLCode &= Environment.NewLine
            ' One CoWashpos line lists both volumes after the shared extra wash position, in the
            ' same order as in the Coinject line.
            mDLCode &= "CoWashpos " & Me.ExtraWashPosition & " " & volume & " " & volume2

        End If

        ' The stabilization Wait line comes last, the same way as in the single-inject generators.
        If Me.UseStabilizationPeriod Then
            'when using stabilization period add stabilization time to the method code
            field = DirectCast(Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If field.IsVariable Then
                stabilizationPeriod = field.ParameterIdentifier
            Else
                stabilizationPeriod = CStr(Me.StabilizationPeriod)
            End If
            mDLCode &= Environment.NewLine
            mDLCode &= "Wait -b " & stabilizationPeriod
        End If


        ' Like the other generators, the result starts with a line break and has no trailing one.
        Return mDLCode

    End Function


    ''' <summary>
    ''' Joins Name and NameIdentifier with an underscore, e.g. "Cmd" and 3 give "Cmd_3". The
    ''' generators wrap this value in quotes after INJECTID, and co-inject adds its dual suffixes.
    ''' </summary>
    Private Function GetCommandIdentifierForMethod() As String
        Return Me.Name & "_" & CStr(Me.NameIdentifier)

    End Function


#End Region


End Class
