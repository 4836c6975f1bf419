' Maintains the predip dynamic data of a Sample command and the numeric limits of its flow, time
' and volume fields. UpdatePredipFields picks one of three predip layouts from UseMix and
' UseSingleCycleKinetics. It removes the data of the layouts not in use, then creates the data of
' the chosen one. In each creation block the solution is created first, because the Id returned
' for it is passed into the position and volume descriptors. RemovePredipStepPositions clears the
' numbered per step positions made by the single cycle layout, UpdateConstraintValues copies
' minimum and maximum values from GetCurrentConstraints into the range values of existing fields,
' and SetVariableStatus sets the IsVariable flag of one field by key.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class Sample
    Inherits BaseCommand


#Region "Constants"

#End Region

    ''' <summary>
    ''' With includePredip False, both the mix set and the plain or single cycle set are removed;
    ''' with True, only the set for the current layout remains afterwards. Example: includePredip
    ''' True, UseMix False, UseSingleCycleKinetics False and an existing mix set gives removal of
    ''' the three mix keys, then creation of the plain solution, position and volume if the plain
    ''' solution key is missing.
    ''' </summary>
    Private Sub UpdatePredipFields(ByVal includePredip As Boolean)
        If Not includePredip Then
            'remove the dataclassifiers if necessary
            If DataClassifierObjectExists(Sample._DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
                RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_POSITION)
                RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_VOLUME)
            End If
            If DataClassifierObjectExists(Sample._DYN_DATA_PREDIP_SOLUTION) Then
                RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_SOLUTION)
                RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_POSITION)
                ' The plain and single cycle layouts share this solution key, so both the
                ' unsuffixed position and any numbered step positions are cleared to cover
                ' whichever layout created them.
                RemovePredipStepPositions()
                RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_VOLUME)
            End If
        Else
            ' Mix layout: the plain predip set is removed first so only the mix set remains, then
            ' the mix set is created only when its solution key is missing, leaving an existing
            ' mix set and its values untouched.
            If UseMix Then
                'remove the dataclassifiers if necessary
                If DataClassifierObjectExists(Sample._DYN_DATA_PREDIP_SOLUTION) Then
                    RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_SOLUTION)
                    RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_POSITION)
                    RemovePredipStepPositions()
                    RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_VOLUME)
                End If

                ' The mix solution is created with SolutionType.PredipOtherSolution, while the
                ' plain and single cycle layouts use SolutionType.Predip.
                If Not DataClassifierObjectExists(Sample._DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                    ' Mix with predip
                    Dim predipSolutionDesc As New _
                      DynamicDataDescriptor(Id, _
                                            DynamicDataOwnerType.Command, _
                                            _DYN_DATA_MIX_WITH_PREDIP_SOLUTION, _
                                            DynamicDataVaries.CanVary, _
                                            DynamicDataScope.internal, _
                                            DynamicDataType.Solution, _
                                            False, _
                                            Nothing, _
                                            2, "", True, Nothing, SolutionType.PredipOtherSolution)
                    Dim solValue As ValueBase = New StringValue()
                    ' The Id returned for the new solution, not its key, is what the position and
                    ' volume descriptors below receive, so this call has to come before them.
                    Dim predipId As String = CreateSystemData(predipSolutionDesc, solValue, True).Id

                    Dim predipPositionDesc As New _
                      DynamicDataDescriptor(Id, _
                                            DynamicDataOwnerType.Command, _
                                            _DYN_DATA_MIX_WITH_PREDIP_POSITION, _
                                            DynamicDataVaries.CanVary, _
                                            DynamicDataScope.internal, _
                                            DynamicDataType.Position, _
                                            False, _
                                            Nothing, _
                                            2, "", True, predipId)

                    Dim posValue As ValueBase = New PositionValue()
                    CreateSystemData(predipPositionDesc, posValue, True)

                    Dim predipVolumeDesc As New _
                      DynamicDataDescriptor(Id, _
                                            DynamicDataOwnerType.Command, _
                                            _DYN_DATA_MIX_WITH_PREDIP_VOLUME, _
                                            DynamicDataVaries.CanVary, _
                                            DynamicDataScope.internal, _
                                            DynamicDataType.Volume, _
                                            False, _
                                            Nothing, _
                                            2, "", True, predipId)

                    Dim volValue As ValueBase = New IntegerRangeValue()
                    ' The volume range starts open, from Integer.MinValue to Integer.MaxValue;
                    ' UpdateConstraintValues narrows other volume fields but none of the predip
                    ' volume keys.
                    CType(volValue, IntegerRangeValue).Min = Integer.MinValue
                    CType(volValue, IntegerRangeValue).Max = Integer.MaxValue
                    CreateSystemData(predipVolumeDesc, volValue, True)
                End If
            Else
                'remove the dataclassifiers if necessary
                If DataClassifierObjectExists(Sample._DYN_DATA_MIX_WITH_PREDIP_SOLUTION) Then
                    RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
                    RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_POSITION)
                    RemoveDataClassifierObject(Sample._DYN_DATA_MIX_WITH_PREDIP_VOLUME)
                End If

                If UseSingleCycleKinetics Then

                    ' This branch has no existence guard. Any solution, volume and positions,
                    ' unsuffixed or per step, are removed, then the solution and volume are recreated on every
                    ' call, so values already entered for them are discarded.
                    If DataClassifierObjectExists(Sample._DYN_DATA_PREDIP_SOLUTION) Then
                        RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_SOLUTION)
                        RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_POSITION)
                        RemovePredipStepPositions()
                        RemoveDataClassifierObject(Sample._DYN_DATA_PREDIP_VOLUME)
                    End If

                    ' the predip is 'common' for all steps in the sample
                    Dim predipSolutionDesc As New _
                      DynamicDataDescriptor(Id, _
                                            DynamicDataOwnerType.Command, _
                                            _DYN_DATA_PREDIP_SOLUTION, _
                                            DynamicDataVaries.CanVary, _
                                            DynamicDataScope.internal, _
                                            DynamicDataType.Solution, _
                                            False, _
                                            Nothing, _
                                            2, "", True, Nothing, SolutionType.Predip)
                    Dim solValue As ValueBase = New StringValue()
                    Dim predipId As String = CreateSystemData(predipSolutionDesc, solValue, True).Id

                    ' No unsuffixed position is created in this layout; the positions come from
                    ' the loop below, one per step, each receiving the same solution Id.
                    Dim predipVolumeDesc As New _
                      DynamicDataDescriptor(Id, _
                                            DynamicDataOwnerType.Command, _
                                            _DYN_DATA_PREDIP_VOLUME, _
                                            DynamicDataVaries.CanVary, _
                                            DynamicDataScope.internal, _
                                            DynamicDataType.Volume, _
                                            False, _
                                            Nothing, _
                                            2, "", True, predipId)
                    Dim volValue As ValueBase = New IntegerRangeValue()
                    CType(volValue, IntegerRangeValue).Min = Integer.MinValue
                    CType(volValue, IntegerRangeValue).Max = Integer.MaxValue
                    CreateSystemData(predipVolumeDesc, volValue, True)

                    ' each contact time
                    For i As Integer = 1 To _numberOfKinjects
                        ' Keys are suffixed _#1 to _#N with N = _numberOfKinjects; N = 3 gives
                        ' three positions ending _#1, _#2 and _#3. N of zero or less creates no
                        ' position at all, leaving only the solution and volume.
                        Dim predipPositionDesc As New _
                          DynamicDataDescriptor(Id, _
                                                DynamicDataOwnerType.Command, _
                                                _DYN_DATA_PREDIP_POSITION & "_#" & CStr(i), _
                                                DynamicDataVaries.CanVary, _
                                                DynamicDataScope.internal, _
                                                DynamicDataType.Position, _
                                                False, _
                                                Nothing, _
                                                2, "", True, predipId)
                        Dim posValue As ValueBase = New PositionValue()
                        CreateSystemData(predipPositionDesc, posValue, True)
                    Next
                Else
                    ' Plain layout: the mix set has already been removed above, and creation
                    ' happens only when the plain solution key is missing, so repeated calls keep
                    ' the existing solution, position and volume with their values.
                    If Not DataClassifierObjectExists(Sample._DYN_DATA_PREDIP_SOLUTION) Then
                        ' neither Mix with, nor single cycle
                        Dim predipSolutionDesc As New _
                          DynamicDataDescriptor(Id, _
                                                DynamicDataOwnerType.Command, _
                                                _DYN_DATA_PREDIP_SOLUTION, _
                                                DynamicDataVaries.CanVary, _
                                                DynamicDataScope.internal, _
                                                DynamicDataType.Solution, _
                                                False, _
                                                Nothing, _
                                                2, "", True, Nothing, SolutionType.Predip)
                        Dim solValue As ValueBase = New StringValue()
                        Dim predipId As String = CreateSystemData(predipSolutionDesc, solValue, True).Id

                        Dim predipPositionDesc As New _
                          DynamicDataDescriptor(Id, _
                                                DynamicDataOwnerType.Command, _
                                                _DYN_DATA_PREDIP_POSITION, _
                                                DynamicDataVaries.CanVary, _
                                                DynamicDataScope.internal, _
                                                DynamicDataType.Position, _
                                                False, _
                                                Nothing, _
                                                2, "", True, predipId)
                        ' A single unsuffixed position is used here, unlike the numbered positions
                        ' of the single cycle layout; RemovePredipStepPositions only clears the
                        ' numbered ones, so removal paths remove this key separately.
                        Dim posValue As ValueBase = New PositionValue()
                        CreateSystemData(predipPositionDesc, posValue, True)

                        Dim predipVolumeDesc As New _
                          DynamicDataDescriptor(Id, _
                                                DynamicDataOwnerType.Command, _
                                                _DYN_DATA_PREDIP_VOLUME, _
                                                DynamicDataVaries.CanVary, _
                                                DynamicDataScope.internal, _
                                                DynamicDataType.Volume, _
                                                False, _
                                                Nothing, _
                                                2, "", True, predipId)
                        Dim volValue As ValueBase = New IntegerRangeValue()
                        CType(volValue, IntegerRangeValue).Min = Integer.MinValue
                        CType(volValue, IntegerRangeValue).Max = Integer.MaxValue
                        ' Same open volume range as in the other two layouts.
                        CreateSystemData(predipVolumeDesc, volValue, True)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads the constraint list once and writes its minimum and maximum values into the range
    ''' values of the fields in use. Flow and contact time are updated on every call; dissociation
    ''' time, stabilization period and the mix fields only when their flags are set. Each key looked
    ''' up here must already exist, since .Value is used with no Nothing check, and a constraint
    ''' value that cannot convert to Integer throws at its CType.
    ''' </summary>
    Private Sub UpdateConstraintValues(ByVal purposeValue As String)
        Dim currentConstraints As KeyValueList = GetCurrentConstraints()

        ' flow
        Dim flow As FieldData
        ' Flow, contact time, dissociation time, stabilization and fraction are cast to FieldData,
        ' the volumes to SystemData; the object stored under each key must be of that type and
        ' hold an IntegerRangeValue, or the cast throws.
        flow = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        CType(flow.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_FLOW), Integer)
        CType(flow.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_FLOW), Integer)

        ' Contact time
        Dim contactTime As FieldData
        contactTime = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        CType(contactTime.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME), Integer)
        CType(contactTime.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer)

        ' Dissociation time
        If UseDissociationTime Then
            ' The dissociation time field is only looked up when UseDissociationTime is set, so it
            ' need not exist otherwise.
            Dim dissociationTime As FieldData
            dissociationTime = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            CType(dissociationTime.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME), Integer)
            CType(dissociationTime.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME), Integer)
        End If

        ' Like dissociation time, the stabilization field is only looked up when its flag is set,
        ' so it need not exist otherwise.
        If UseStabilizationPeriod Then
            ' stabilization
            Dim stabilization As FieldData
            stabilization = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            CType(stabilization.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD), Integer)
            CType(stabilization.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD), Integer)
        End If


        ' In mix mode the sample volume and the single mix volume both take the MIN_VOLUME and
        ' MAX_VOLUME bounds, while the mix-with volume and the total mix volume share the
        ' TOTAL_MIX_VOLUME bounds. Example: a minimum volume of 10 and maximum of 100 give both
        ' _DYN_DATA_VOL and _DYN_DATA_MIX_VOL the range 10 to 100.
        If UseMix Then
            'fraction
            Dim fraction As FieldData
            fraction = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            CType(fraction.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_FRACTION), Integer)
            CType(fraction.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_FRACTION), Integer)

            'volume
            Dim volume As SystemData
            volume = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
            CType(volume.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(volume.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

            ' mix volume (mix command)
            Dim mixVolume As SystemData
            mixVolume = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData)
            CType(mixVolume.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME), Integer)
            CType(mixVolume.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME), Integer)

            ' mix volume (sample command)
            Dim singleMixVolume As SystemData
            singleMixVolume = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData)
            CType(singleMixVolume.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(singleMixVolume.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)

            ' total mix volume
            Dim totMixVolume As SystemData
            totMixVolume = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData)
            CType(totMixVolume.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME), Integer)
            CType(totMixVolume.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME), Integer)
        Else
            'volume
            Dim volume As SystemData
            ' Without mix only the sample volume is bounded; the mix volume fields are not looked
            ' up, so they need not exist in this mode.
            volume = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData)
            CType(volume.Value, IntegerRangeValue).Min = CType(currentConstraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer)
            CType(volume.Value, IntegerRangeValue).Max = CType(currentConstraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer)
        End If
    End Sub

    ''' <summary>
    ''' An identifier with no object is ignored without error; an object that is found must be a
    ''' FieldData, or the cast throws.
    ''' </summary>
    Private Sub SetVariableStatus(ByVal fieldIdentifier As String, ByVal variable As Boolean)
        Dim dcObject As DataClassifierBase = GetDataClassifierObject(fieldIdentifier)
        If Not dcObject Is Nothing Then
            CType(dcObject, FieldData).IsVariable = variable
        End If
    End Sub

    ''' <summary>
    ''' Removes the per contact time predip positions, numbered from 1 until the first missing key.
    ''' </summary>
    Private Sub RemovePredipStepPositions()
        Dim i As Integer = 1
        ' Example: with _#1, _#2 and _#4 present, the loop removes _#1 and _#2, stops at the
        ' missing _#3 and leaves _#4 in place.
        While DataClassifierObjectExists(_DYN_DATA_PREDIP_POSITION & "_#" & CStr(i))
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_POSITION & "_#" & CStr(i))
            i += 1
        End While
    End Sub

End Class
