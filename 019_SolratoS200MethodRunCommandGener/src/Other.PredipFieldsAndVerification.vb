' Creates or removes the predip-related dynamic data fields, copies min/max limits into the
' command's range-valued fields, and checks the command's field values before a run.
' UpdatePredipFields and UpdatePredip2Fields add or drop groups of linked solution, position and
' volume fields, depending on whether predip and mix are in use. UpdateConstraintValues copies
' limits from GetCurrentConstraints into the IntegerRangeValue of each active field.
' VerifyMethodVariables runs VerifyFieldData, VerifyFlowPath and the volume checks in a fixed
' order. Each check returns 0 or 1 and appends localized text to one shared StringBuilder, and
' VerifyMethodVariables adds up the results.
Imports Solrato.MethodRun.Model
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Util
Imports System.Text
Imports System.Collections.Specialized

Partial Public Class Other
    Inherits BaseCommand

#Region "private methods"
    ''' <summary>
    ''' Writes Min and Max into the IntegerRangeValue of each active field, in place, through the
    ''' object that GetDataClassifierObject returns. Flow and contact time are always updated.
    ''' Stabilization period, dissociation time and the mix fields are updated only when their Use
    ''' flags are set. Each value is cast directly to IntegerRangeValue, so a field holding any
    ''' other value type raises InvalidCastException.
    ''' </summary>
    Private Sub UpdateConstraintValues(ByVal purposeValue As String)
        'Recalculate value limits from constraint dlg. fields
        Dim list As KeyValueList = GetCurrentConstraints()

        ' Flow and contact time are read as FieldData, while the volume fields further down are
        ' read as SystemData, so each key must refer to an object of the matching type.
        Dim dataClassifier As FieldData = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        CType(dataClassifier.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_FLOW), Integer)
        CType(dataClassifier.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_FLOW), Integer)

        dataClassifier = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        CType(dataClassifier.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME), Integer)
        CType(dataClassifier.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer)

        If UseStabilizationPeriod Then
            dataClassifier = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            CType(dataClassifier.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer)
            CType(dataClassifier.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer)
        End If

        If UseDissociationTime Then
            dataClassifier = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            CType(dataClassifier.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME), Integer)
            CType(dataClassifier.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME), Integer)
        End If

        ' With mix, four volume fields are updated. The main volume, mix-with volume and mix
        ' volume all take the same _CONSTRAINT_MIN_VOLUME/_CONSTRAINT_MAX_VOLUME pair. Only the
        ' total mix volume has its own pair of limits.
        If UseMix Then
            dataClassifier = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            CType(dataClassifier.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_FRACTION), Integer)
            CType(dataClassifier.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_FRACTION), Integer)

            Dim systemData As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
            CType(systemData.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(systemData.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

            systemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            CType(systemData.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(systemData.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

            systemData = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            CType(systemData.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(systemData.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

            systemData = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            CType(systemData.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME), Integer)
            CType(systemData.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME), Integer)
        Else
            Dim systemData As SystemData = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
            CType(systemData.Value, IntegerRangeValue).Min = CType(list.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(systemData.Value, IntegerRangeValue).Max = CType(list.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
        End If

    End Sub

    ''' <summary>
    ''' This method alters the value of the instance variable of a data field.
    ''' </summary>
    ''' <param name="fieldIdentifier">A <see cref="System.String"/> specifying the object id of the field.</param>
    ''' <param name="variable">A <see cref="System.Boolean"/> specifying a variable (true) or fixed value (false).</param>
    Private Sub SetVariableStatus(ByVal fieldIdentifier As String, ByVal variable As Boolean)
        ' A missing field is skipped without error. A field of any type other than FieldData makes
        ' the cast throw.
        Dim val As DataClassifierBase = Me.GetDataClassifierObject(fieldIdentifier)
        If Not val Is Nothing Then
            CType(val, FieldData).IsVariable = variable
        End If
    End Sub

    ''' <summary>
    ''' The check uses the Id of the resolved field object, not the dynamicData key itself, so the
    ''' collection must hold object ids. StringCollection.Contains does an exact, case-sensitive
    ''' match.
    ''' </summary>
    Private Function IsFieldUserDefined(ByVal userDefinedVariables As StringCollection, ByVal dynamicData As String) As Boolean

        Return userDefinedVariables.Contains(Me.GetDataClassifierObject(dynamicData).Id)

    End Function

    ''' <summary>
    ''' Returns 0 or 1 so the caller can add the result straight into its running error count. A
    ''' flow path value that is not in GetCurrentFlowPathValues appends one message line, filled
    ''' with GuiName and the offending value. For example, a value of "A" with current values
    ''' {"B","C"} adds a message and returns 1.
    ''' </summary>
    Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, _
    ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, _
    ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder) As Integer
        Dim extText As New StringBuilder
        Dim flowPathValue As String = ""
        Dim verified As Boolean = True

        extText.Length = 0
        ' The check runs when the flow path field is not user-defined, or whenever
        ' unconditionalVerification is True. Because this is a non-short-circuit Or,
        ' IsFieldUserDefined is evaluated in both cases.
        If Not Me.IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH) Or unconditionalVerification Then
            If verified Then
                ' Flowpathform
                flowPathValue = CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

                If Not Me.GetCurrentFlowPathValues().Contains(flowPathValue) Then
                    verified = False
                    Dim text As String
                    text = Solrato.MessageManagement.MessageManager.Instance.GetMessageText( _
                        messageSection, _
                        messageKey, _
                        New String() {Me.GuiName, flowPathValue})
                    message.Append(text & " " & extText.ToString & Environment.NewLine)
                End If
            End If
        End If

        If verified Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Keeps at most one group of three predip fields (solution, position, volume) on the command.
    ''' The solution field of a group acts as the marker for the whole group: when it exists, its
    ''' position and volume partners are assumed to exist too, and all three are removed together.
    ''' Calling this again with the same includePredip and UseMix creates nothing new. Switching
    ''' UseMix swaps the plain group for the mix-with group, or the reverse.
    ''' </summary>
    Private Sub UpdatePredipFields(ByVal includePredip As Boolean)
        ' When predip is off, both groups are removed if present, whatever the value of UseMix.
        If Not includePredip Then
            If Me.DataClassifierObjectExists(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
                Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION)
                Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_VOLUME)
            End If
            If Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_SOLUTION) Then
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION)
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION)
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME)
            End If
        Else
            If Me.UseMix Then
                If Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_SOLUTION) Then
                    Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION)
                    Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION)
                    Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME)
                End If
                ' With mix, the predip fields use SolutionType.PredipOtherSolution. Any plain
                ' predip fields are removed first, so at most one of the two sets exists.
                If Not Me.DataClassifierObjectExists(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                    Dim desc As DynamicDataDescriptor
                    Dim data As ValueBase
                    Dim id As String

                    ' The arguments differ from the plain predip solution below only in the key
                    ' and in SolutionType.PredipOtherSolution. The position and volume descriptors
                    ' pass the Id returned here in the same slot, which links them to this
                    ' solution field.
                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_MIX_WITH_PREDIP_SOLUTION, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Solution, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        Nothing, _
                        SolutionType.PredipOtherSolution)

                    data = New StringValue
                    ' The Id must be captured here before the position and volume descriptors are
                    ' built, because both of them reference it.
                    id = Me.CreateSystemData(desc, data, True).Id

                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_MIX_WITH_PREDIP_POSITION, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Position, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        id, _
                        SolutionType.NotASolution)

                    data = New PositionValue
                    Me.CreateSystemData(desc, data, True)

                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_MIX_WITH_PREDIP_VOLUME, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Volume, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        id, _
                        SolutionType.NotASolution)

                    ' The new volume range starts at the full Int32 span, so it places no limit
                    ' until other code narrows it.
                    data = New IntegerRangeValue
                    CType(data, IntegerRangeValue).Min = Int32.MinValue
                    CType(data, IntegerRangeValue).Max = Int32.MaxValue
                    Me.CreateSystemData(desc, data, True)
                End If
            Else    ' Not Me.UseMix()
                ' Without mix, any mix-with predip group is removed first, so the plain predip
                ' group never coexists with it.
                If Me.DataClassifierObjectExists(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                    Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
                    Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION)
                    Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_VOLUME)
                End If
                If Not Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_SOLUTION) Then
                    Dim desc As DynamicDataDescriptor
                    Dim data As ValueBase
                    Dim id As String

                    ' The plain predip solution uses SolutionType.PreDip, in contrast to the
                    ' PredipOtherSolution type used in the mix case.
                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_PREDIP_SOLUTION, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Solution, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        Nothing, _
                        SolutionType.PreDip)

                    data = New StringValue
                    id = Me.CreateSystemData(desc, data, True).Id

                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_PREDIP_POSITION, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Position, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        id, _
                        SolutionType.NotASolution)

                    data = New PositionValue
                    Me.CreateSystemData(desc, data, True)

                    desc = New DynamicDataDescriptor(Me.Id, _
                        DynamicDataOwnerType.Command, _
                        _DYN_DATA_PREDIP_VOLUME, _
                        DynamicDataVaries.CanVary, _
                        DynamicDataScope.internal, _
                        DynamicDataType.Volume, _
                        False, _
                        Nothing, _
                        2, _
                        String.Empty, _
                        True, _
                        id, _
                        SolutionType.NotASolution)

                    data = New IntegerRangeValue
                    CType(data, IntegerRangeValue).Min = Int32.MinValue
                    CType(data, IntegerRangeValue).Max = Int32.MaxValue
                    Me.CreateSystemData(desc, data, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Manages a second, independent group of predip fields with the _2 keys. It does not depend on
    ''' UseMix and always uses SolutionType.PreDip. As in UpdatePredipFields, the solution field
    ''' marks whether the group exists, so repeated calls create no duplicates.
    ''' </summary>
    Private Sub UpdatePredip2Fields(ByVal includePredip As Boolean)
        If Not includePredip Then
            If Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_SOLUTION_2) Then
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION_2)
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION_2)
                Me.RemoveDataClassifierObject(_DYN_DATA_PREDIP_VOLUME_2)
            End If
        Else
            If Not Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_SOLUTION_2) Then
                Dim desc As DynamicDataDescriptor
                Dim data As ValueBase
                Dim id As String

                desc = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_PREDIP_SOLUTION_2, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Solution, _
                    False, _
                    Nothing, _
                    2, _
                    String.Empty, _
                    True, _
                    Nothing, _
                    SolutionType.PreDip)

                data = New StringValue
                ' The returned Id links the position and volume fields created next to this
                ' solution field.
                id = Me.CreateSystemData(desc, data, True).Id

                desc = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_PREDIP_POSITION_2, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Position, _
                    False, _
                    Nothing, _
                    2, _
                    String.Empty, _
                    True, _
                    id, _
                    SolutionType.NotASolution)

                data = New PositionValue
                Me.CreateSystemData(desc, data, True)

                desc = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_PREDIP_VOLUME_2, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Volume, _
                    False, _
                    Nothing, _
                    2, _
                    String.Empty, _
                    True, _
                    id, _
                    SolutionType.NotASolution)

                ' The volume range starts unbounded, at Int32.MinValue to Int32.MaxValue.
                data = New IntegerRangeValue
                CType(data, IntegerRangeValue).Min = Int32.MinValue
                CType(data, IntegerRangeValue).Max = Int32.MaxValue
                Me.CreateSystemData(desc, data, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' runMode is passed as unconditionalVerification to every check. When runMode is True,
    ''' user-defined fields are verified too. Each check adds 0 or 1 to invalidCount, and the method
    ''' returns True only when the total stays 0. Error messages build up in message in the order
    ''' the checks run.
    ''' </summary>
    Private Function VerifyMethodVariables(ByVal runMode As Boolean, _
    ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, _
    ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder) As Boolean
        Dim invalidCount As Integer = 0

        invalidCount += Me.VerifyFieldData(runMode, _
            _DYN_DATA_SOLUTION_NAME, _
            "", _
            _VERIFY_MESSAGE_SECTION, _
            _VERIFY_MESSAGE_SOLUTION, _
            fieldList, methodValues, userDefinedVariables, message)

        ' The second solution and, further down, the second contact time and second volume are
        ' checked only when Purpose equals _PURPOSE_COINJECT exactly, since String.Equals is
        ' case-sensitive.
        If Me.Purpose.Equals(_PURPOSE_COINJECT) Then
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_SOLUTION_NAME2, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_SOLUTION2, _
                fieldList, methodValues, userDefinedVariables, message)
        End If

        ' A snapshot of the count is taken before the check, so a change in the count afterwards
        ' shows that this one check failed. For example, a count of 1 before and 2 after marks
        ' contact time as invalid.
        Dim count1 As Integer = invalidCount
        invalidCount += Me.VerifyFieldData(runMode, _
            _DYN_DATA_CONTACT_TIME, _
            "", _
            _VERIFY_MESSAGE_SECTION, _
            _VERIFY_MESSAGE_CONTACT_TIME, _
            fieldList, methodValues, userDefinedVariables, message)
        Dim contactTimeHasInvalidValues As Boolean

        ' contactTimeHasInvalidValues is set only when the contact time check added an error.
        ' The volume check further down reads it.
        If count1 <> invalidCount Then
            contactTimeHasInvalidValues = True
        End If

        Dim contactTime2HasInvalidValues As Boolean

        If Me.Purpose.Equals(_PURPOSE_COINJECT) Then
            Dim count2 As Integer = invalidCount
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_CONTACT_TIME2, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_CONTACT_TIME2, _
                fieldList, methodValues, userDefinedVariables, message)
            ' contactTime2HasInvalidValues, like contactTimeHasInvalidValues, becomes True only
            ' when the second contact time check added an error. It is read only in the coinject
            ' branch further down.
            If count2 <> invalidCount Then
                contactTime2HasInvalidValues = True
            End If
        End If

        Dim count3 As Integer = invalidCount
        invalidCount += Me.VerifyFieldData(runMode, _
            _DYN_DATA_FLOW, _
            "", _
            _VERIFY_MESSAGE_SECTION, _
            _VERIFY_MESSAGE_FLOW_RATE, _
            fieldList, methodValues, userDefinedVariables, message)
        Dim flowRateHasInvalidValues As Boolean

        ' Flow rate failing, just like contact time failing, stops the volume checks from running,
        ' so no volume message is added for values that rest on a failed input.
        If count3 <> invalidCount Then
            flowRateHasInvalidValues = True
        End If

        ' Dissociation time is always verified here, even though UpdateConstraintValues sets its
        ' limits only when UseDissociationTime is True.
        invalidCount += Me.VerifyFieldData(runMode, _
            _DYN_DATA_DISSOCIATION_TIME, _
            "", _
            _VERIFY_MESSAGE_SECTION, _
            _VERIFY_MESSAGE_DISSOCIATION_TIME, _
            fieldList, methodValues, userDefinedVariables, message)

        If Me.UseMix Then
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_MIX_WITH_SOLUTION, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_MIX_WITH_SOLUTION, _
                fieldList, methodValues, userDefinedVariables, message)
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_MIX_WITH_FRACTION, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_MIX_WITH_FRACTION, _
                fieldList, methodValues, userDefinedVariables, message)
            ' The mix stabilization period is checked only when both UseMix and
            ' UseMixStabilizationPeriod are set.
            If Me.UseMixStabilizationPeriod Then
                invalidCount += Me.VerifyFieldData(runMode, _
                    _DYN_DATA_MIX_STABILIZATION_PERIOD, _
                    "", _
                    _VERIFY_MESSAGE_SECTION, _
                    _VERIFY_MESSAGE_MIX_STABILIZATION_PERIOD, _
                    fieldList, methodValues, userDefinedVariables, message)
            End If
        End If

        ' The flow path is checked unconditionally, with runMode deciding whether a user-defined
        ' flow path is included.
        invalidCount += Me.VerifyFlowPath(runMode, _
            _VERIFY_MESSAGE_SECTION, _
            _VERIFY_MESSAGE_FLOW_PATH, _
            fieldList, methodValues, userDefinedVariables, message)

        ' The volume check runs only if neither contact time nor flow failed. Without mix, only
        ' solution 1's volume is checked. With mix, VerifyMixVolumes checks the solution, mix and
        ' mix-with volumes under their own message keys.
        If Not contactTimeHasInvalidValues And Not flowRateHasInvalidValues Then
            If Not Me.UseMix Then
                invalidCount += Me.VerifySolution1Volume(runMode, _
                    _VERIFY_MESSAGE_SECTION, _
                    _VERIFY_MESSAGE_VOLUME, _
                    fieldList, methodValues, userDefinedVariables, message)
            Else
                invalidCount += Me.VerifyMixVolumes(runMode, _
                    _VERIFY_MESSAGE_SECTION, _
                    _VERIFY_MESSAGE_SOLUTION_VOLUME, _
                    _VERIFY_MESSAGE_MIX_VOLUME, _
                    _VERIFY_MESSAGE_MIX_WITH_VOLUME, _
                    fieldList, methodValues, userDefinedVariables, message)
            End If
        End If

        If Me.Purpose.Equals(_PURPOSE_COINJECT) Then
            ' The second volume uses the second contact time flag but shares the single flow rate
            ' flag, since only one flow field is checked.
            If Not contactTime2HasInvalidValues And Not flowRateHasInvalidValues Then
                invalidCount += Me.VerifySolution2Volume(runMode, _
                    _VERIFY_MESSAGE_SECTION, _
                    _VERIFY_MESSAGE_VOLUME2, _
                    fieldList, methodValues, userDefinedVariables, message)
            End If
        End If

        If Me.UseStabilizationPeriod Then
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_STABILIZATION_PERIOD, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_STABILZATION_PERIOD, _
                fieldList, methodValues, userDefinedVariables, message)
        End If

        If Me.UseExtraWash Then
            invalidCount += Me.VerifyFieldData(runMode, _
                _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
                "", _
                _VERIFY_MESSAGE_SECTION, _
                _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, _
                fieldList, methodValues, userDefinedVariables, message)
        End If

        If invalidCount > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns True as soon as Purpose matches a key in GetPurposes. On no match, it appends a
    ''' message that is not localized, unlike the other checks, and adds no trailing newline.
    ''' </summary>
    Private Function VerifyPurpose(ByRef message As StringBuilder) As Boolean
        Dim myPurpose As String = Me.Purpose
        For Each kvp As DictionaryEntry In Me.GetPurposes()
            If CStr(kvp.Key) = myPurpose Then
                Return True
            End If
        Next
        message.Append("Command " & Me.Id & " has an unknown type.")
        Return False
    End Function

    '''<summary>
    '''This method controls the verification of given method elements.
    '''</summary>
    '''<remarks>Note that this verification routine verifies both alphanumerical and
    '''non-alphanumercial data. Further note that the routine always makes a 
    '''verification based on field values stored as instance variables. (The fieldList
    '''is used exclusively to obtain the updated values of variables held in the 
    '''variable table.)
    '''</remarks>
    '''<param name="unconditionalVerification">A <see cref = "System.Boolean" >Boolean</see> specifying whether the 
    '''verification applies to user defined fields (which have a variable value
    '''in the method) as well as to unknown fields.</param>
    '''<param name="dynamicData">A <see cref = "System.String" >string</see> specifying the field (a dynamic data object) to be
    '''verified.</param>
    '''<param name="optionalMessageArgument">A <see cref = "System.String" >String</see> holding an additional argument inserted
    '''into the text string retrieved using 'messageSection' and 'messageKey'.</param>
    '''<param name="messageSection">A string key specifying the message section, i.e. file, in which the message is
    '''stored.</param>
    '''<param name="messageKey">The string key to look for in the message text file.</param>
    '''<param name="fieldList">A (dictionary) <see cref = "KeyValueList" >list</see> object holding the updated values of all 
    '''data fields enabling retrieval of the value of an arbitrary method element 
    '''parameter. I.e. identical to the fieldList of the Verify methods.</param>
    '''<param name="message">A <see cref = "System.Text.StringBuilder" >string builder</see> used to compose the verification message
    ''' from the 'infos to user' retrieved.</param>
    '''<returns>An integer stating the number of verifications that failed, i.e. 
    '''verification errors: 0 implies a successful verfication; 1 implies 
    '''verification errors.</returns>
    Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, _
    ByVal dynamicData As String, ByVal optionalMessageArgument As String, _
    ByVal messageSection As String, ByVal messageKey As String, _
    ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, _
    ByVal userDefinedVariables As StringCollection, ByRef message As StringBuilder) As Integer
        ' Returns 1 when the field fails and 0 otherwise, including when it is skipped because it
        ' is user-defined and unconditionalVerification is False.
        Dim verified As Boolean = True

        If Not Me.IsFieldUserDefined(userDefinedVariables, dynamicData) Or unconditionalVerification Then
            ' The field must be a FieldData, or this cast throws.
            Dim data As FieldData = CType(Me.GetDataClassifierObject(dynamicData), FieldData)
            ' A variable field is checked against its current value in fieldList, looked up by the
            ' field's Id. A fixed field is checked against the value it stores itself, through the
            ' overload without a value argument.
            If data.IsVariable Then
                If Not fieldList Is Nothing Then
                    If Not Me.VerifyValue(data, optionalMessageArgument, CStr(fieldList.ItemValue(data.Id)), messageSection, messageKey, message) Then
                        verified = False
                    End If
                Else
                    ' With no fieldList, the value overload still runs, but it passes Nothing as
                    ' the value to Verify instead of falling back to the stored value.
                    If Not Me.VerifyValue(data, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then
                        verified = False
                    End If
                End If
            Else
                If Not Me.VerifyValue(data, optionalMessageArgument, messageSection, messageKey, message) Then
                    verified = False
                End If
            End If
        End If

        If verified Then
            Return 0
        Else
            Return 1
        End If

    End Function

    '''<summary>
    '''This method verifies a given system value and composes an error message, should the verification fail.
    '''</summary>
    '''<param name="field">A <see cref = "FieldData" >field data</see> object representing a global method field.</param>
    '''<param name="optionalMessageArgument">A string holding an additional argument inserted 
    '''into the text string retrieved using 'messageSection' and 'messageKey'.</param>
    '''<param name="value">A string holding the field value to be verified.</param>
    '''<param name="messageSection">A string key specifying the message section, i.e. file, in which the message is
    '''stored.</param>
    '''<param name="messageKey">The string key to look for in the message text file.</param>
    '''<param name="message">A <see cref = "System.Text.StringBuilder" >string builder</see> used to compose the verification message
    '''from the 'infos to user' retrieved.</param>
    '''<returns>A boolean stating the result of the verification, i.e. True = OK.</returns>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, _
    ByVal value As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
        Dim text As String
        Dim extText As New StringBuilder
        Dim args() As String

        ' The message arguments are GuiName, the checked value and the optional argument, in that
        ' order, matching the placeholders that messageKey expects.
        args = New String() {Me.GuiName, value, optionalMessageArgument}
        ' Verify may write extra detail into extText, which is appended after the main message
        ' text.
        If Not field.Value.Verify(value, extText) Then
            Dim valueInCommandText As String

            text = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            message.Append(text)
            message.Append(" " & extText.ToString)
            ' For a fixed field, a second message built from _VERIFY_MESSAGE_VALUE_IN_CMD with
            ' GuiName and CycleReference.name is appended, so the user can tell the value is set
            ' in the command itself.
            If Not field.IsVariable And TypeOf field Is FieldData Then
                args = New String() {Me.GuiName, Me.CycleReference.name}
                valueInCommandText = " " & Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(valueInCommandText)
            End If

            ' Every failure ends with exactly one newline, so each error in the shared builder
            ' takes its own line.
            message.Append(Environment.NewLine)

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Checks the value the field already stores rather than a value passed in. The message uses
    ''' field.Value.ToString as its second argument, and the composed text has the same layout as
    ''' the other overload.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, _
    ByVal messageSection As String, ByVal messageKey As String, ByVal message As StringBuilder) As Boolean
        Dim text As String
        Dim extText As New StringBuilder
        Dim args() As String

        args = New String() {Me.GuiName, field.Value.ToString, optionalMessageArgument}
        ' The one-argument Verify checks the stored value and writes any detail into extText.
        If Not field.Value.Verify(extText) Then
            Dim valueInCommandText As String

            text = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            message.Append(text)
            message.Append(" " & extText.ToString)
            ' The extra message about a value set in the command is added only for fixed fields,
            ' which are the only ones that reach this overload from VerifyFieldData.
            If Not field.IsVariable And TypeOf field Is FieldData Then
                args = New String() {Me.GuiName, Me.CycleReference.name}
                valueInCommandText = " " & Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(valueInCommandText)
            End If
            message.Append(Environment.NewLine)

            Return False
        Else
            Return True
        End If

    End Function

#End Region

End Class
