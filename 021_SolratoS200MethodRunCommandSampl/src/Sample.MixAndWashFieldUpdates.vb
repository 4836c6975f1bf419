' Adds or removes groups of dynamic data fields on the Sample command. Each group covers one
' feature: mix, mix stabilization period, adaptive wash, dissociation time or flow rate, and a
' Boolean decides whether its fields exist. Creating a group builds a DynamicDataDescriptor per
' field, takes starting values from GetCurrentSettings and bounds from GetCurrentConstraints, and
' creates either field data shown at method definition or system data. Dependent fields pass the
' Id of a solution field as the descriptor's last argument, so that solution field must be created
' first. UpdateMixField also drives UpdatePredipFields and UpdateMixStabilizationPeriodField, and
' UpdateFlowRateFieldVariability rebuilds its field on every call.
Option Explicit On 
Option Strict On

Imports System.Math
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer.Registration.Attributes

Partial Public Class Sample
    Inherits BaseCommand

#Region "Fields"

#Region "Dynamic Data Classifiers"

#End Region

#Region "Constraints"

#End Region

#Region "Settings"

#End Region

#Region "Captions"

#End Region

#End Region

#Region "Constructors"

#End Region

#Region "Updates According To Settings"

    ''' <summary>
    ''' Builds or tears down the whole mix group. Only _DYN_DATA_MIX_WITH_SOLUTION is checked for
    ''' existence, so the eleven mix classifiers are treated as present or absent together. A second
    ''' call with True creates nothing, and a call with False issues every removal whatever
    ''' currently exists.
    ''' </summary>
    Private Sub UpdateMixField(ByVal includeMix As Boolean)
        Dim fld As DynamicDataDescriptor
        Dim constraints As KeyValueList = Nothing
        Dim settings As KeyValueList = Nothing

        ' Settings and constraints are read before the branch even though only the create branch
        ' uses them.
        constraints = Me.GetCurrentConstraints
        settings = Me.GetCurrentSettings

        ' Removal path. Predip fields are refreshed with the current Predip value after the mix
        ' fields go. The stabilization flag is cleared through the UseMixStabilizationPeriod
        ' property, whereas the create path writes _useMixWithStabilizationPeriod and calls
        ' UpdateMixStabilizationPeriodField itself.
        If Not includeMix Then

            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_POS)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_WITH_OVERFILL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_POS)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_OVERFILL)
            Me.RemoveDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL)
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_VIAL_OVERFILL)
            Me.UpdatePredipFields(Me.Predip)
            Me.UseMixStabilizationPeriod = False

        Else
            ' The mix-with solution classifier acts as the marker for the whole group, so this
            ' guard prevents duplicate descriptors when the method is called repeatedly with True.
            If Not Me.DataClassifierObjectExists(_DYN_DATA_MIX_WITH_SOLUTION) Then

                ' mix with solution goes to ServiceCommand Mix Solution field 
                ' mix with location goes to Hardware ServiceCommand move bottle to xy
                ' Mix with % goes to Hardware Command mix fraction
                ' mix with volume goes to Hardware Command mix Volume
                ' mix with overfill goes to hardware command overfill

                ' mix field
                Dim mixWithSolutionIdentifier As String
                Dim mixSolutionIdentifier As String

                ' Parent of the mix-with position, volume and overfill fields. It passes Nothing
                ' where dependent fields pass a solution Id and is tagged
                ' SolutionType.MixWithSolution. Every descriptor in the mix group passes 3 in the
                ' same argument slot.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_WITH_SOLUTION, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Solution, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    Nothing, _
                    SolutionType.MixWithSolution)
                ' CType on the stored setting gives Nothing when the setting value is Nothing, so
                ' the field then starts with no solution name.
                Dim mixWithSolution As ValueBase = New StringValue()
                DirectCast(mixWithSolution, StringValue).Value = CType(settings.ItemValue(_SETTINGS_MIX_WITH_SOLUTION), String)
                ' The user-editable solution starts from the settings default. The Id is taken
                ' from the created field data.
                mixWithSolutionIdentifier = Me.CreateFieldData(fld, mixWithSolution, Me.Name, False, _TEXT_MIX_WITH_SOLUTION, FieldDataVisibility.MethodDefinition).Id

                ' Linked to the mix-with solution through mixWithSolutionIdentifier. It is created
                ' as system data with an empty PositionValue, so it is not given a caption or
                ' method-definition visibility here.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_WITH_POS, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.POSITION, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixWithSolutionIdentifier)
                Dim pos As ValueBase = New PositionValue()
                Me.CreateSystemData(fld, pos, True)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_WITH_VOL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.VOLUME, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixWithSolutionIdentifier)
                ' The mix-with volume is bounded by the total-mix-volume constraints, the same
                ' pair used for the total mix volume field below, not by the per-volume
                ' constraints.
                Dim vol As ValueBase = New IntegerRangeValue()
                With DirectCast(vol, IntegerRangeValue)
                    .Min = CInt(constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME))
                    .Max = CInt(constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME))
                End With
                Me.CreateSystemData(fld, vol, True)


                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_WITH_OVERFILL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.OVERFILL, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixWithSolutionIdentifier)
                ' GetOverfill is called again for each of the three overfill fields, so each one
                ' gets its own IntegerRangeValue instance built from the same arguments.
                Dim over As ValueBase = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5))
                Me.CreateSystemData(fld, over, True)

                ' This is a fixed system field whose value is always "Mix". Its Id, held in
                ' mixSolutionIdentifier, links the mix position, volume, total volume and
                ' both overfill fields below, so it must be created before them.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_SOLUTION, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Solution, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    Nothing, _
                    SolutionType.Mix)
                ' The value is fixed here rather than read from settings, and the field is created
                ' as system data, not field data.
                Dim mixSolutionDef As ValueBase = New StringValue()
                DirectCast(mixSolutionDef, StringValue).Value = "Mix"
                mixSolutionIdentifier = Me.CreateSystemData(fld, mixSolutionDef, True).Id

                ' From here on, dependent fields link to mixSolutionIdentifier, the fixed "Mix"
                ' solution, not to the user's mix-with solution.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_POS, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.POSITION, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixSolutionIdentifier)
                Dim posdef As ValueBase = New PositionValue()
                Me.CreateSystemData(fld, posdef, True)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_VOL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.VOLUME, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixSolutionIdentifier)
                ' Unlike the mix-with volume and the total mix volume, this volume uses the plain
                ' minimum and maximum volume constraints.
                Dim voldef As ValueBase = New IntegerRangeValue()
                With DirectCast(voldef, IntegerRangeValue)
                    .Min = CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME))
                    .Max = CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME))
                End With
                Me.CreateSystemData(fld, voldef, True)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_TOTAL_MIX_VOL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.MixVialVolume, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixSolutionIdentifier)
                ' Typed MixVialVolume instead of VOLUME, and bounded by the same total-mix-volume
                ' pair as the mix-with volume.
                Dim totalVol As ValueBase = New IntegerRangeValue()
                With DirectCast(totalVol, IntegerRangeValue)
                    .Min = CInt(constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME))
                    .Max = CInt(constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME))
                End With
                Me.CreateSystemData(fld, totalVol, True)
                ' Two overfill fields hang off the fixed mix solution. This one is typed OVERFILL
                ' and the next one MixVialOverfill, and both take their value from the same
                ' GetOverfill call.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_OVERFILL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.OVERFILL, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixSolutionIdentifier)
                Dim defver As ValueBase = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5))
                Me.CreateSystemData(fld, defver, True)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_VIAL_OVERFILL, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.MixVialOverfill, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    mixSolutionIdentifier)
                Dim defver1 As ValueBase = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5))
                Me.CreateSystemData(fld, defver1, True)


                ' The fraction field is linked to no solution (Nothing) and, unlike the position,
                ' volume and overfill fields, is created as field data with a caption, so it
                ' appears at method definition.
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_WITH_FRACTION, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Generic, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    Nothing)
                ' The arguments are the fraction setting followed by the minimum and maximum
                ' fraction constraints. CInt converts each stored object, so a non-numeric setting
                ' or constraint raises a conversion error here before any field is created.
                Dim fraction As ValueBase = New IntegerRangeValue( _
                CInt(settings.ItemValue(_SETTINGS_MIX_WITH_FRACTION)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MIN_FRACTION)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MAX_FRACTION)))
                Me.CreateFieldData(fld, fraction, Me.Name, False, _TEXT_MIX_WITH_FRACTION, FieldDataVisibility.MethodDefinition)

                ' Predip fields are refreshed only after the whole mix group exists, matching the
                ' refresh in the removal branch.
                Me.UpdatePredipFields(Me.Predip)

                ' The comparison is ordinal and ignores case, so any casing of _USED_YES enables
                ' the stabilization period and any other setting value disables it. This only runs
                ' when the mix group is freshly created, so an existing group keeps its
                ' stabilization state.
                If String.Compare(CType(settings.ItemValue(_SETTINGS_USE_MIX_STABILIZATION_PERIOD), String), _USED_YES, StringComparison.OrdinalIgnoreCase) = 0 Then
                    ' The field is written directly here, while the removal branch goes through
                    ' the UseMixStabilizationPeriod property.
                    _useMixWithStabilizationPeriod = True
                    Me.UpdateMixStabilizationPeriodField(True)
                Else
                    _useMixWithStabilizationPeriod = False
                    Me.UpdateMixStabilizationPeriodField(False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds or removes the single stabilization-period field. Repeated calls with True leave one
    ''' field, because creation is skipped once the classifier exists.
    ''' </summary>
    Private Sub UpdateMixStabilizationPeriodField(ByVal includeMixStabilizationPeriod As Boolean)
        Dim fld As DynamicDataDescriptor
        Dim constraints As KeyValueList = Nothing
        Dim settings As KeyValueList = Nothing

        constraints = Me.GetCurrentConstraints
        settings = Me.GetCurrentSettings

        If Not includeMixStabilizationPeriod Then
            Me.RemoveDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD)
        Else
            If Not Me.DataClassifierObjectExists(_DYN_DATA_MIX_STABILIZATION_PERIOD) Then
                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_MIX_STABILIZATION_PERIOD, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.Generic, _
                    False, _
                    Nothing, _
                    3, _
                    "", _
                    True, _
                    Nothing)
                ' The arguments are the stabilization-period setting, then the minimum and maximum
                ' stabilization-period constraints, in the same pattern as the mix fraction.
                Dim stabLevel As ValueBase = New IntegerRangeValue( _
                    CInt(settings.ItemValue(_SETTINGS_MIX_STABILIZATION_PERIOD)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MIN_MIX_STABILIZATION_PERIOD)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MAX_MIX_STABILIZATION_PERIOD)))
                Me.CreateFieldData(fld, stabLevel, Me.Name, False, _TEXT_MIX_STABILIZATION_PERIOD, FieldDataVisibility.MethodDefinition)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Manages four adaptive-wash classifiers. The solution field is the existence marker and the
    ''' parent, and the value, position and volume fields all link to its Id. Every descriptor here
    ''' passes 6 in the slot where the mix group passes 3.
    ''' </summary>
    Private Sub UpdateAdaptiveWashField(ByVal includeAdaptiveWash As Boolean)
        Dim fld As DynamicDataDescriptor
        Dim constraints As KeyValueList = Nothing
        Dim settings As KeyValueList = Nothing

        constraints = Me.GetCurrentConstraints
        settings = Me.GetCurrentSettings

        If Not includeAdaptiveWash Then
            ' Removal covers all four classifiers; the solution is listed first, but no removal
            ' depends on another here.
            Me.RemoveDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION)
            Me.RemoveDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE)
            Me.RemoveDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION)
            Me.RemoveDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VOLUME)
        Else
            If Not Me.DataClassifierObjectExists(_DYN_DATA_ADAPTIVE_WASH_SOLUTION) Then
                ' Tagged SolutionType.Wash and linked to no parent, so it must exist before its
                ' three dependents are built.
                fld = New DynamicDataDescriptor(Me.Id, _
                DynamicDataOwnerType.Command, _
                _DYN_DATA_ADAPTIVE_WASH_SOLUTION, _
                DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, _
                DynamicDataType.Solution, _
                False, _
                Nothing, _
                6, _
                "", _
                True, _
                Nothing, SolutionType.Wash)
                Dim solution As ValueBase = New StringValue()
                DirectCast(solution, StringValue).Value = CType(settings.ItemValue(_SETTINGS_ADAPTIVE_WASH_SOLUTION), String)
                ' The returned field-data Id is held in adaptiveSolutionIdentifier and passed to
                ' the value, position and volume descriptors below.
                Dim adaptiveSolutionIdentifier As String = Me.CreateFieldData(fld, solution, Me.Name, False, _TEXT_ADAPTIVE_WASH_SOLUTION, FieldDataVisibility.MethodDefinition).Id

                fld = New DynamicDataDescriptor(Me.Id, _
                DynamicDataOwnerType.Command, _
                _DYN_DATA_ADAPTIVE_WASH_VALUE, _
                DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, _
                DynamicDataType.Generic, _
                False, _
                Nothing, _
                6, _
                "", _
                True, _
                adaptiveSolutionIdentifier)
                ' Although linked to the wash solution, the value field is created as field data
                ' with a caption, so it is shown at method definition, unlike the position and
                ' volume below.
                Dim fraction As ValueBase = New IntegerRangeValue( _
                CInt(settings.ItemValue(_SETTINGS_ADAPTIVE_WASH_VALUE)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MIN_ADAPTIVE_WASH_LIMIT)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MAX_ADAPTIVE_WASH_LIMIT)))
                Me.CreateFieldData(fld, fraction, Me.Name, False, _TEXT_ADAPTIVE_WASH_VALUE, FieldDataVisibility.MethodDefinition)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_ADAPTIVE_WASH_POSITION, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.POSITION, _
                    False, _
                    Nothing, _
                    6, _
                    "", _
                    True, _
                    adaptiveSolutionIdentifier)
                ' The position starts empty and is created as system data, in the same way as the
                ' mix positions.
                Dim pos As ValueBase = New PositionValue()
                Me.CreateSystemData(fld, pos, True)

                fld = New DynamicDataDescriptor(Me.Id, _
                    DynamicDataOwnerType.Command, _
                    _DYN_DATA_ADAPTIVE_WASH_VOLUME, _
                    DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, _
                    DynamicDataType.VOLUME, _
                    False, _
                    Nothing, _
                    6, _
                    "", _
                    True, _
                    adaptiveSolutionIdentifier)
                ' The volume is seeded from the same adaptive-wash value setting and limit
                ' constraints as the value field, so both start with the same value and range.
                Dim vol As ValueBase = New IntegerRangeValue( _
                    CInt(settings.ItemValue(_SETTINGS_ADAPTIVE_WASH_VALUE)), _
                     CInt(constraints.ItemValue(_CONSTRAINT_MIN_ADAPTIVE_WASH_LIMIT)), _
                     CInt(constraints.ItemValue(_CONSTRAINT_MAX_ADAPTIVE_WASH_LIMIT)))

                Me.CreateSystemData(fld, vol, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other methods, settings and constraints are read only when the field is actually
    ''' created, so the removal path and a repeat call with True skip those lookups.
    ''' </summary>
    Private Sub UpdateDissociationTimeField(ByVal includeDissociationTime As Boolean)
        Dim fld As DynamicDataDescriptor
        Dim constraints As KeyValueList = Nothing
        Dim settings As KeyValueList = Nothing

        If includeDissociationTime Then
            If Not Me.DataClassifierObjectExists(_DYN_DATA_DISSOCIATION_TIME) Then
                constraints = Me.GetCurrentConstraints
                settings = Me.GetCurrentSettings

                ' The dissociation-time descriptor passes 2 in the slot where the mix group passes
                ' 3 and adaptive wash passes 6.
                fld = New DynamicDataDescriptor(Me.Id, _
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
                    Nothing)
                ' The arguments are the dissociation-time setting and its minimum and maximum
                ' constraints, converted with CInt like the other range fields.
                Dim dissocationTime As ValueBase = New IntegerRangeValue( _
                    CInt(settings.ItemValue(_SETTINGS_DISSOCIATION_TIME)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)))
                Me.CreateFieldData(fld, dissocationTime, Me.Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.MethodDefinition)

            End If
        Else
            ' Removal is issued whether or not the field currently exists.
            Me.RemoveDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
        End If
    End Sub


    ''' <summary>
    ''' Unlike the other methods there is no existence check: the flow field is always removed and
    ''' then rebuilt, so every call replaces it.
    ''' </summary>
    Private Sub UpdateFlowRateFieldVariability(ByVal flowRateCanVary As Boolean)
        Dim fld As DynamicDataDescriptor
        Dim constraints As KeyValueList = Me.GetCurrentConstraints
        Dim flowValue As ValueBase
        ' FlowRate is read before the field is removed, and the rebuilt field starts from that
        ' value within the minimum and maximum flow constraints.
        Dim flow As Integer = Me.FlowRate

        ' Removing first means the same _DYN_DATA_FLOW key is never created twice, whichever
        ' branch runs.
        Me.RemoveDataClassifierObject(_DYN_DATA_FLOW)

        If flowRateCanVary Then
            fld = New DynamicDataDescriptor(Me.Id, _
                DynamicDataOwnerType.Command, _
                _DYN_DATA_FLOW, _
                DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, _
                DynamicDataType.Generic, _
                False, _
                Nothing, _
                1, _
                "", _
                True, _
                Nothing)
            ' Both branches use the same value and range. They were written with
            ' DynamicDataVaries VARIES in this one and CONSTANT in the other; the model's
            ' enum has CanVary for both, so the two fields are now built alike.
            flowValue = New IntegerRangeValue( _
                flow, _
                CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)))
            ' After either branch exactly one flow field exists, created as field data with the
            ' flow-rate caption and method-definition visibility.
            Me.CreateFieldData(fld, flowValue, Me.Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)
        Else
            fld = New DynamicDataDescriptor(Me.Id, _
                DynamicDataOwnerType.Command, _
                _DYN_DATA_FLOW, _
                DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, _
                DynamicDataType.Generic, _
                False, _
                Nothing, _
                 1, _
                "", _
                True, _
                Nothing)
            flowValue = New IntegerRangeValue( _
                flow, _
                CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)), _
                CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)))
            ' The false branch ends in the same state as the true branch, one rebuilt flow field
            ' holding the value read from FlowRate.
            Me.CreateFieldData(fld, flowValue, Me.Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)
        End If
    End Sub

#End Region

End Class
