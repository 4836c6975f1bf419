' Adds and removes the optional dynamic fields of an Other command: stabilization period, extra
' wash, mix, co-inject, mix stabilization period and dissociation time. Each Update method takes a
' flag. False removes the related data classifier objects by key. True builds a
' DynamicDataDescriptor and a value, then registers them through CreateFieldData or
' CreateSystemData. Defaults and limits come from the settings and constraints lists that
' GetCurrentSettings and GetCurrentConstraints pick by Purpose, so Purpose must already hold a
' recognised value before any include call reads them. Position, volume and overfill entries are
' linked to the Id of a solution entry created just before them, so within each include path the
' solution entry has to be created first.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util


Partial Public Class Other
    Inherits BaseCommand

    '=========================================================
    'Action: UpdateStabilizationPeriodField
    'Desc: Updates the stabilization period field depending 
    '       on whether or not the command is including
    '       stabilization.
    'Params: Boolean - True to include stabilization.
    '        False to remove stabilization.
    '=========================================================
    Private Sub UpdateStabilizationPeriodField(ByVal includeStabilizationPeriod As Boolean)
        ' The include path is guarded by an existence check, so calling this twice with True still
        ' leaves a single stabilization period entry.
        Dim dynDataDesc As DynamicDataDescriptor
        ' Both lists are fetched before the branch, even on the removal path where neither is
        ' read.
        Dim currentConstraints As KeyValueList = GetCurrentConstraints()
        Dim currentSettings As KeyValueList = GetCurrentSettings()

        If (includeStabilizationPeriod = False) Then
            ' First, make sure the dynamic stabilization 
            ' period field is no longer in the list.
            Me.RemoveDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
        Else
            ' First make sure that the field doesn't already exist.
            If (Me.DataClassifierObjectExists(_DYN_DATA_STABILIZATION_PERIOD) = False) Then

                ' Include the field for this command.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_STABILIZATION_PERIOD, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Generic, _
                                                        False, Nothing, 2, String.Empty, True, Nothing, SolutionType.NotASolution)

                ' The default comes from the settings list and the two bounds from the constraints
                ' list for the current Purpose. For example, a setting of 30 with constraints 10
                ' and 120 gives IntegerRangeValue(30, 10, 120). CType converts each Object item to
                ' Integer and throws if it cannot.
                Dim dynDataVal As ValueBase = New IntegerRangeValue(CType(currentSettings.ItemValue(_SETTINGS_STABILIZATION_PERIOD), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer))
                ' Registered as field data with a display text and MethodDefinition visibility,
                ' unlike the position, volume and overfill entries below, which are registered as
                ' system data with no text.
                Me.CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_STABILIZATION_PERIOD, FieldDataVisibility.MethodDefinition)
            End If
        End If

    End Sub

    '=========================================================
    'Action: UpdateExtraWashField
    'Desc: Updates the extra field depending on whether or
    '       not the command is including an extra wash.
    'Params: Boolean - True to include an extra wash.
    '        False to remove an extra wash. 
    '=========================================================
    Private Sub UpdateExtraWashField(ByVal includeExtraWash As Boolean)
        ' The extra wash solution entry is the anchor. Its existence alone guards the creation of
        ' all four extra wash entries, and its Id links the three system entries to it.
        Dim dynDataDesc As DynamicDataDescriptor
        Dim currentConstraints As KeyValueList = GetCurrentConstraints()
        Dim currentSettings As KeyValueList = GetCurrentSettings()

        ' On removal, the solution and all three entries that target it are removed together. No
        ' dependent is left naming a solution Id that no longer exists.
        If (includeExtraWash = False) Then
            ' First make sure that we remove the all extra wash
            ' fields.
            Me.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS)
            Me.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME)
            Me.RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL)
        Else
            ' First make sure the extra wash with solution
            ' field does not already exist.
            If (Me.DataClassifierObjectExists(_DYN_DATA_EXTRA_WASH_W_SOLUTION) = False) Then

                ' Include the extra wash with solution field
                ' for this command.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                       _DYN_DATA_EXTRA_WASH_W_SOLUTION, DynamicDataVaries.CanVary, _
                                                       DynamicDataScope.internal, DynamicDataType.Solution, _
                                                       False, Nothing, 3, String.Empty, True, Nothing, SolutionType.Wash)

                ' The extra wash solution name is taken from the settings list for the current
                ' Purpose. Only the settings list is read in this method, so the constraints
                ' fetched above go unused here.
                Dim dynDataVal As ValueBase = New StringValue
                DirectCast(dynDataVal, StringValue).Value = CStr(currentSettings.ItemValue(_SETTINGS_EXTRA_WASH_SOLUTION))
                ' The Id of the newly created solution field is kept and passed as the target of
                ' the position, volume and overfill descriptors, which ties them to this solution.
                Dim solutionSysFieldId As String = (CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_EXTRA_WASH_SOLUTION, FieldDataVisibility.MethodDefinition)).Id

                ' Include all system defined fields that the
                ' extra wash contains that have the dynamic
                ' field as a target solution. 
                ' extra wash postion.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                               _DYN_DATA_EXTRA_WASH_POS, DynamicDataVaries.CanVary, _
                                                               DynamicDataScope.internal, DynamicDataType.Position, _
                                                               False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' Position, volume and overfill start from default-constructed values. Nothing
                ' from settings or constraints is applied to them, unlike the matching mix
                ' entries, which receive volume bounds.
                dynDataVal = New PositionValue
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' extra wash volume.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                               _DYN_DATA_EXTRA_WASH_VOLUME, DynamicDataVaries.CanVary, _
                                                               DynamicDataScope.internal, DynamicDataType.Volume, _
                                                               False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                dynDataVal = New IntegerRangeValue
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' extra wash overfill
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                               _DYN_DATA_EXTRA_WASH_OVERFILL, DynamicDataVaries.CanVary, _
                                                               DynamicDataScope.internal, DynamicDataType.Overfill, _
                                                               False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                dynDataVal = New IntegerRangeValue
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the constraints list for Purpose by checking quality, then speed, then co-inject. If
    ''' Purpose matches none of the three, Nothing is returned, and any include path that then reads
    ''' a bound through ItemValue fails.
    ''' </summary>
    Private Function GetCurrentConstraints() As KeyValueList
        Dim retList As KeyValueList = Nothing
        If (Purpose.Equals(_PURPOSE_QUALITY)) Then
            retList = OtherConfiguration.Instance.ConstraintsQuality
        ElseIf (Purpose.Equals(_PURPOSE_SPEED)) Then
            retList = OtherConfiguration.Instance.ConstraintsSpeed
        ElseIf (Purpose.Equals(_PURPOSE_COINJECT)) Then
            retList = OtherConfiguration.Instance.ConstraintsCoInject
        End If
        Return retList
    End Function

    ''' <summary>
    ''' Mirrors GetCurrentConstraints for the settings list, using the same three Purpose checks and
    ''' returning Nothing when none match. The two methods must stay in step so that a default and
    ''' its bounds come from the same Purpose.
    ''' </summary>
    Private Function GetCurrentSettings() As KeyValueList
        Dim retList As KeyValueList = Nothing
        If (Purpose.Equals(_PURPOSE_QUALITY)) Then
            retList = OtherConfiguration.Instance.QualitySettings
        ElseIf (Purpose.Equals(_PURPOSE_SPEED)) Then
            retList = OtherConfiguration.Instance.SpeedSettings
        ElseIf (Purpose.Equals(_PURPOSE_COINJECT)) Then
            retList = OtherConfiguration.Instance.CoInjectSettings
        End If
        Return retList
    End Function

    '=========================================================
    'Action: UpdateMixField
    'Desc: Updates the mix field depending 
    '       on the purpose of the command.
    '=========================================================
    Private Sub UpdateMixField(ByVal includeMix As Boolean)
        ' Creates or removes eleven entries in two groups. One group hangs off the mix-with
        ' solution field, the other off a Mix system solution. The only existence check is on
        ' _DYN_DATA_MIX_WITH_SOLUTION, so that one key guards the whole group.
        Dim dynDataDesc As DynamicDataDescriptor
        Dim currentConstraints As KeyValueList = GetCurrentConstraints()
        Dim currentSettings As KeyValueList = GetCurrentSettings()

        If (includeMix = False) Then
            ' First, we need to remove all mix variations
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_POS)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_OVERFILL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_POS)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_OVERFILL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_VIAL_OVERFILL)
            ' Predip fields are re-evaluated with the current Predip value once the mix entries
            ' are gone. The same call is made after the mix entries are created, so both
            ' directions leave predip in step with the mix state.
            Me.UpdatePredipFields(Me.Predip)
            ' Cleared through the property here. The include path instead assigns the backing
            ' field _useMixWithStabilizationPeriod and calls UpdateMixStabilizationPeriodField
            ' itself.
            Me.UseMixStabilizationPeriod = False
        Else
            ' Make sure that the solution sys field
            ' has not already been created for the mix command.
            If (Me.DataClassifierObjectExists(_DYN_DATA_MIX_WITH_SOLUTION) = False) Then

                ' Include the mix solution field.

                ' Mix solution dyn field
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_WITH_SOLUTION, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Solution, _
                                                        False, Nothing, 3, String.Empty, True, Nothing, SolutionType.MixWithSolution)

                ' The mix-with solution is the only mix entry registered as visible field data
                ' with a display text. Its initial name comes from the settings list.
                Dim dynDataVal As ValueBase = New StringValue
                DirectCast(dynDataVal, StringValue).Value = CStr(currentSettings.ItemValue(_SETTINGS_MIX_WITH_SOLUTION))
                ' This Id is the target for the mix-with position, volume and overfill entries.
                ' Further down it is overwritten with the Id of the Mix system solution.
                Dim solutionSysFieldId As String = (CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_MIX_WITH_SOLUTION, FieldDataVisibility.MethodDefinition)).Id

                ' Mix with fraction
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_WITH_FRACTION, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Generic, _
                                                        False, Nothing, 2, String.Empty, True, Nothing, SolutionType.NotASolution)

                ' Fraction default and bounds come from settings and constraints. For example, a
                ' setting of 50 with bounds 0 and 100 gives IntegerRangeValue(50, 0, 100).
                dynDataVal = New IntegerRangeValue(CType(currentSettings.ItemValue(_SETTINGS_MIX_WITH_FRACTION), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_FRACTION), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_FRACTION), Integer))
                Me.CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_MIX_WITH_FRACTION, FieldDataVisibility.MethodDefinition)

                ' mix with positon
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_WITH_POS, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Position, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' The position starts from a default PositionValue and targets the mix-with
                ' solution through solutionSysFieldId.
                dynDataVal = New PositionValue
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' mix with volume
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_WITH_VOL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Volume, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' Only Min and Max are set, from the volume constraints, and the value itself is
                ' left at its default. The same pair also bounds the Mix solution volume further
                ' down.
                dynDataVal = New IntegerRangeValue
                CType(dynDataVal, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
                CType(dynDataVal, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' mix with overfill
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_WITH_OVERFILL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Overfill, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' The mix-with overfill starts from a fixed 40 instead of a settings value. The
                ' solution 2 overfill in the co-inject fields does the same.
                dynDataVal = New IntegerRangeValue(40)
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' Mix solution sys field
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_SOLUTION, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Solution, _
                                                        False, Nothing, 3, String.Empty, True, Nothing, SolutionType.Mix)

                ' The Mix solution is created as system data with the fixed name "Mix", so it
                ' carries no display text and no value from settings.
                dynDataVal = New StringValue
                DirectCast(dynDataVal, StringValue).Value = "Mix"
                ' Reassigned. From here on, the position, volume, total volume and both overfill
                ' entries target the Mix system solution, not the mix-with solution field.
                solutionSysFieldId = (Me.CreateSystemData(dynDataDesc, dynDataVal, True)).Id

                ' Mix solution with positon
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_POS, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Position, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' The Mix position starts from a default PositionValue.
                dynDataVal = New PositionValue
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' mix solution with volume
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_VOL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Volume, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' Bounded by the same volume constraints as the mix-with volume above.
                dynDataVal = New IntegerRangeValue
                CType(dynDataVal, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
                CType(dynDataVal, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' total mix volume
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_TOTAL_MIX_VOL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.MixVialVolume, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' The total mix volume has its own pair of constraints, separate from the
                ' per-solution volume bounds.
                dynDataVal = New IntegerRangeValue
                CType(dynDataVal, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME), Integer)
                CType(dynDataVal, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME), Integer)
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' mix solution with overfill
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_OVERFILL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Overfill, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' The overfill value comes from the command interface reader for the mix command.
                ' The mix vial overfill below makes the identical call, so both start from the
                ' same number.
                dynDataVal = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5))
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                ' mix solution mix vial with overfill
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_VIAL_OVERFILL, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.MixVialOverfill, _
                                                        False, Nothing, 3, String.Empty, True, solutionSysFieldId, SolutionType.NotASolution)

                ' Same source and arguments as the overfill above, but the descriptor carries the
                ' MixVialOverfill type.
                dynDataVal = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5))
                Me.CreateSystemData(dynDataDesc, dynDataVal, True)

                'update predip 
                Me.UpdatePredipFields(Me.Predip)

                ' now update timed field
                If (String.Compare(CStr(currentSettings.ItemValue(_SETTINGS_USE_MIX_STABILIZATION_PERIOD)), _USED_YES, True) = 0) Then
                    ' This branch runs only when the setting matches _USED_YES, ignoring case. Any
                    ' other value, including Nothing from CStr, takes the Else branch and removes
                    ' the mix stabilization field.
                    _useMixWithStabilizationPeriod = True
                    UpdateMixStabilizationPeriodField(True)
                Else
                    _useMixWithStabilizationPeriod = False
                    ' Called with False so a mix stabilization field left from an earlier state is
                    ' removed.
                    UpdateMixStabilizationPeriodField(False)
                End If

            End If 'exists
        End If
    End Sub

    '=========================================================
    'Action: UpdateCoInjectSpecificFields
    'Desc: Updates the CoInject specific fields depending 
    '       on the purpose of the command.
    '=========================================================
    Private Sub UpdateCoInjectSpecificFields(ByVal includeCoInject As Boolean)
        ' Unlike the other include paths, this one has no existence guard. The solution 2, volume
        ' 2 and overfill 2 entries are removed right before they are created again.
        Dim dynDataDesc As DynamicDataDescriptor
        Dim currentConstraints As KeyValueList = GetCurrentConstraints()
        Dim currentSettings As KeyValueList = GetCurrentSettings()

        If (includeCoInject = True) Then
            'contact time2
            'Contact time 2 - field
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_CONTACT_TIME2, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Generic, _
                                                    False, Nothing, 2, String.Empty, True, Nothing, SolutionType.NotASolution)

            ' CInt and CType(..., Integer) perform the same Object-to-Integer conversion. The
            ' contact time 2 default and bounds come from the settings and constraints for the
            ' current Purpose.
            Dim dynDataVal As ValueBase = New IntegerRangeValue(CInt(currentSettings.ItemValue(_SETTINGS_CONTACT_TIME2)), _
                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME2), Integer), _
                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME2), Integer))
            Me.CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_CONTACT_TIME_2, FieldDataVisibility.MethodDefinition)

            ' End injection(s) - system field.
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_RPT_COINJECT_END_TIME, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Generic, _
                                                    False, Nothing, 0, String.Empty, True, Nothing, SolutionType.NotASolution)

            ' The co-inject end time entry is system data with a default IntegerRangeValue. No
            ' settings or constraints are applied to it.
            dynDataVal = New IntegerRangeValue
            Me.CreateSystemData(dynDataDesc, dynDataVal, True)

            ' Create solution2 field description.
            Me.RemoveDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            ' Solution 2 is the one descriptor here with True in the fifth argument, and the
            ' position 2 descriptor below matches it. The other co-inject entries pass False.
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_SOLUTION_NAME2, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Solution, _
                                                    True, Nothing, 1, String.Empty, True, Nothing, SolutionType.OtherSolution)

            ' Create solution2 field value with value from settings.
            dynDataVal = New StringValue
            ' The initial solution 2 name comes from the settings list for the current Purpose.
            DirectCast(dynDataVal, StringValue).Value = CStr(currentSettings.ItemValue(_SETTING_SOLUTION2))

            ' Create Solution2 data field and get the id.
            Dim solutionSysFieldId2 As String = (CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_SOLUTION_2, FieldDataVisibility.MethodDefinition)).Id

            ' Now Create the Solution 2 position dependent on Solution 2
            ' field being there. (Position 2 field.)
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                           _DYN_DATA_POS2, DynamicDataVaries.CanVary, _
                                                           DynamicDataScope.internal, DynamicDataType.Position, _
                                                           True, Nothing, 1, String.Empty, True, solutionSysFieldId2, SolutionType.NotASolution)

            ' Position 2 targets the solution 2 field through solutionSysFieldId2, the Id returned
            ' by CreateFieldData just above.
            dynDataVal = New PositionValue
            Me.CreateSystemData(dynDataDesc, dynDataVal, True)

            ' Create the volume for solution 2
            Me.RemoveDataClassifierObject(_DYN_DATA_VOL2)
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_VOL2, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Volume, _
                                                    False, Nothing, 1, String.Empty, True, solutionSysFieldId2, SolutionType.NotASolution)


            ' The default comes from the _SETTINGS_VOLUME setting, while the bounds come from the
            ' separate VOLUME2 constraints.
            dynDataVal = New IntegerRangeValue(CType(currentSettings.ItemValue(_SETTINGS_VOLUME), Integer), _
                                               CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME2), Integer), _
                                               CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME2), Integer))
            Me.CreateSystemData(dynDataDesc, dynDataVal, True)

            ' Create a system field for the overfill of solution 2
            Me.RemoveDataClassifierObject(_DYN_DATA_OVERFILL2)
            dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_OVERFILL2, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Overfill, _
                                                    False, Nothing, 1, String.Empty, True, solutionSysFieldId2, SolutionType.NotASolution)

            ' Overfill 2 starts from a fixed 40 and targets solution 2, just as the mix-with
            ' overfill does for its solution.
            dynDataVal = New IntegerRangeValue(40)
            Me.CreateSystemData(dynDataDesc, dynDataVal, True)

            ' A case-insensitive match against _USED_YES sets _usePredip2 and also adds or removes
            ' the predip 2 fields. This keeps the flag and the fields in agreement at the moment
            ' co-inject is included.
            If (String.Compare(CStr(currentSettings.ItemValue(_SETTINGS_PREDIP2)), _USED_YES, True) = 0) Then
                _usePredip2 = True
                UpdatePredip2Fields(True)
            Else
                _usePredip2 = False
                UpdatePredip2Fields(False)
            End If
            ' Including co-inject ends with UseMix set to False. This runs after every co-inject
            ' entry has been created.
            Me.UseMix = False


        Else
            ' remove solution2 + contact time 2
            Me.RemoveDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            ' Removal covers solution 2, its position, volume and overfill, contact time 2, the
            ' predip 2 solution and position, and the end time entry. The predip 2 entries are
            ' removed directly instead of through UpdatePredip2Fields, so _usePredip2 keeps its
            ' last value.
            Me.RemoveDataClassifierObject(_DYN_DATA_POS2)
            Me.RemoveDataClassifierObject(_DYN_DATA_VOL2)
            Me.RemoveDataClassifierObject(_DYN_DATA_OVERFILL2)
            Me.RemoveDataClassifierObject(_DYN_DATA_CONTACT_TIME2)
            Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION_2)
            Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION_2)
            Me.RemoveDataClassifierObject(_DYN_DATA_RPT_COINJECT_END_TIME)
        End If

    End Sub

    '=========================================================
    'Action: UpdateMixStabilizationPeriodField
    'Desc: Updates the Mix Stabilization period field 
    '       depending on whether or not the command is
    '       including mix stabilization.
    'Params: Boolean - True is including mix stabilization.
    '        False is removing mix stabilization.
    '=========================================================
    Private Sub UpdateMixStabilizationPeriodField(ByVal includeMixStabilizationPeriod As Boolean)
        ' The lists are fetched only inside the include branch, so removal never reads settings or
        ' constraints.
        If (includeMixStabilizationPeriod = False) Then
            ' First, make sure the dynamic stabilization 
            ' period field is no longer in the list.
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD)
        Else
            ' First make sure that the field doesn't already exist.
            If (Me.DataClassifierObjectExists(_DYN_DATA_MIX_STABILIZATION_PERIOD) = False) Then
                Dim dynDataDesc As DynamicDataDescriptor
                Dim currentConstraints As KeyValueList = GetCurrentConstraints()
                Dim currentSettings As KeyValueList = GetCurrentSettings()

                ' Include the field for this command.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_MIX_STABILIZATION_PERIOD, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Generic, _
                                                        False, Nothing, 3, String.Empty, True, Nothing, SolutionType.NotASolution)

                ' The default and bounds come from the mix stabilization keys of the current
                ' Purpose. For example, a setting of 60 with bounds 0 and 300 gives
                ' IntegerRangeValue(60, 0, 300).
                Dim dynDataVal As ValueBase = New IntegerRangeValue(CType(currentSettings.ItemValue(_SETTINGS_MIX_STABILIZATION_PERIOD), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_MIX_STABILIZATION_PERIOD), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_MIX_STABILIZATION_PERIOD), Integer))
                ' Registered as field data with its own display text, alongside the ordinary
                ' stabilization period field, which uses a different key.
                Me.CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_MIX_STABILIZATION_PERIOD, FieldDataVisibility.MethodDefinition)
            End If
        End If

    End Sub

    '=========================================================
    'Action: UpdateDissociationTimeField
    'Desc: Updates the Dissociation Time field 
    '       depending on whether or not the command is
    '       using it.
    'Params: Boolean - True is including diss. time.
    '        False is removing diss. time.
    '=========================================================
    Private Sub UpdateDissociationTimeField(ByVal includeDissociationTime As Boolean)
        ' Same include-once and remove pattern as the stabilization period field, with the include
        ' branch tested first.
        If (includeDissociationTime = True) Then
            ' First make sure that the field doesn't already exist.
            If (Me.DataClassifierObjectExists(_DYN_DATA_DISSOCIATION_TIME) = False) Then
                Dim dynDataDesc As DynamicDataDescriptor
                Dim currentConstraints As KeyValueList = GetCurrentConstraints()
                Dim currentSettings As KeyValueList = GetCurrentSettings()

                ' Include the field for this command.
                dynDataDesc = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                        _DYN_DATA_DISSOCIATION_TIME, DynamicDataVaries.CanVary, _
                                                        DynamicDataScope.internal, DynamicDataType.Generic, _
                                                        False, Nothing, 2, String.Empty, True, Nothing, SolutionType.NotASolution)

                ' The default and bounds come from the dissociation time keys for the current
                ' Purpose. A setting that cannot be converted to Integer makes CType throw before
                ' any field is created.
                Dim dynDataVal As ValueBase = New IntegerRangeValue(CType(currentSettings.ItemValue(_SETTINGS_DISSOCIATION_TIME), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME), Integer), _
                                                                      CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME), Integer))
                Me.CreateFieldData(dynDataDesc, dynDataVal, Me.Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.MethodDefinition)
            End If
        Else
            ' Removal runs whether or not the field currently exists.
            Me.RemoveDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
        End If
    End Sub

End Class
