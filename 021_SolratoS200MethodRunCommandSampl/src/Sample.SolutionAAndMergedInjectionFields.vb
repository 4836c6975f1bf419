' Maintains the sample command's dynamic data entries for two options, solution A and merged
' injection, creating them when an option is on and removing them by key when it is off. Each
' group is built as a small tree: a solution name entry is created first, and its returned Id is
' passed as the parent of the position, volume, overfill or time entries under it. Default values
' come from the current settings list and range bounds from the current constraints list, both
' fetched once at the start of a method. The merged injection method also calls the two pre-dip
' methods with its own flag, so the pre-dip acid and neutralization entries appear and disappear
' together with merged injection. Entries made with CreateFieldData carry a label text and
' MethodDefinition visibility, while the rest go through CreateSystemData, which takes neither.
Imports System.Drawing
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.S200.MethodRun.CommandCapture

Partial Public Class Sample
    Inherits BaseCommand

#Region "Constants"

    'UI related Constants

    'total volume measured (during filling) in the
    'mixing vial and the real total volume of the
    'sample. This should be much lower than the constraint 
    'for the overfill in the mixing vial

#End Region

    ''' <summary>
    ''' Updates field data relating to solution A, e.g. field input boxes in the GUI.
    ''' </summary>
    ''' <param name="useSolutionA">If true, solution A will be used in the sample command. 
    ''' If False, it is not used and some of fields data will be deleted if necessary.</param>
    ''' <remarks></remarks>
    Private Sub UpdateSolutionAFileds(ByVal useSolutionA As Boolean)

        ' du and vb are reused for every entry. Each descriptor and value pair is handed to a
        ' create call before the next pair overwrites them.
        Dim du As DynamicDataDescriptor
        Dim vb As ValueBase

        ' Both lists are read once here. Settings supply the starting names and contact times, and
        ' constraints supply the lower and upper bounds used below.
        Dim constraints As KeyValueList = GetCurrentConstraints()
        Dim gvSettings As KeyValueList = GetCurrentSettings()

        If (useSolutionA = True) Then
            ' Only the existence of the name entry is tested, and the children are not checked
            ' separately. Calling with True a second time therefore leaves the existing group
            ' unchanged instead of adding a second set.
            If Not Me.DataClassifierObjectExists(_DYN_DATA_SAMPLE_A_NAME) Then
                ' The name entry has no parent and carries the solution type; the entries
                ' hanging under it use SolutionType.NotASolution.
                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_NAME, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Solution, False, Nothing, 1, "", True, _
                    Nothing, SolutionType.FlankingSolution)
                vb = New StringValue
                ' The name value is seeded from the solution A name in the settings, so a newly
                ' built group starts with the configured default solution name.
                CType(vb, StringValue).Value = CStr(gvSettings.ItemValue(_SETTINGS_SOLUTION_A_NAME))

                Dim solutionA_name_Parent As String = Nothing
                ' The name entry must be created before any child, because its Id is the parent
                ' for every other solution A descriptor. Creating a child earlier would pass
                ' Nothing as its parent.
                solutionA_name_Parent = CreateFieldData(du, vb, Name, False, _TEXT_SOLUTION_A, FieldDataVisibility.MethodDefinition).Id


                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_POS, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Position, False, Nothing, 1, "", True, _
                    solutionA_name_Parent, SolutionType.NotASolution)
                vb = New PositionValue
                ' The position starts as an empty PositionValue and is a system entry, so no label
                ' or visibility is given.
                CreateSystemData(du, vb, True)

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_OVERFILL, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Overfill, False, Nothing, 1, "", True, _
                    solutionA_name_Parent, SolutionType.NotASolution)
                ' The overfill uses the single-argument IntegerRangeValue constructor with 40. The
                ' same constructor and number are used for the mixing vial overfill and the
                ' neutralization overfill.
                vb = New IntegerRangeValue(40)
                CreateSystemData(du, vb, True)


                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_FIRST_VOL, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 1, "", True, _
                    solutionA_name_Parent, SolutionType.NotASolution)
                ' The first argument is a fixed 2 rather than a settings value, and the bounds
                ' come from the solution A first volume constraints. For example, with constraints
                ' 1 and 50 this builds IntegerRangeValue(2, 1, 50).
                vb = New IntegerRangeValue(2, CInt(constraints.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_FIRST_VOLUME)), _
                                           CInt(constraints.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME)))
                CreateSystemData(du, vb, True)

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Generic, False, Nothing, 1, "", True, _
                    solutionA_name_Parent, SolutionType.NotASolution)

                ' Unlike the first volume, the contact times take their first argument from
                ' settings. For example, a setting of 60 with constraints 10 and 600 builds
                ' IntegerRangeValue(60, 10, 600). They are also made with CreateFieldData, so each
                ' one gets its own label text.
                vb = New IntegerRangeValue(CInt(gvSettings.ItemValue(_SETTINGS_SOLUTION_A_FIRST_CONTACT_TIME)), _
                                           CInt(constraints.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_FIRST_CONTACT_TIME)), _
                                           CInt(constraints.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_CONTACT_TIME)))
                CreateFieldData(du, vb, Name, False, _TEXT_SOLUTION_A_FIRST_CONTACT_TIME, FieldDataVisibility.MethodDefinition)

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME, _
                                               DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Generic, _
                                               False, Nothing, 1, "", True, solutionA_name_Parent, SolutionType.NotASolution)
                ' The second contact time follows the same pattern with its own settings and
                ' constraint keys, and it is also parented under the solution A name.
                vb = New IntegerRangeValue(CInt(gvSettings.ItemValue(_SETTINGS_SOLUTION_A_SECOND_CONTACT_TIME)), _
                                           CInt(constraints.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_SECOND_CONTACT_TIME)), _
                                           CInt(constraints.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_SECOND_CONTACT_TIME)))
                CreateFieldData(du, vb, Name, False, _TEXT_SOLUTION_A_SECOND_CONTACT_TIME, FieldDataVisibility.MethodDefinition)
            End If

        Else
            ' All six solution A keys, the name and its children alike, are removed without an
            ' existence check here. Turning the option off and on again rebuilds the whole group
            ' from the current settings and constraints.
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_POS)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_VOL)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_A_OVERFILL)

        End If

    End Sub

    ''' <summary>
    ''' Updates field data relating to merged injection, e.g. field input boxes in the GUI.
    ''' </summary>
    ''' <param name="mergedInjectionInUse">If true, merged injection will be used in the sample command. 
    ''' If False, merging injection is not used and some of fields data will be deleted if necessary.</param>
    ''' <remarks></remarks>
    Private Sub UpdateDynamicDataDescriptorsSpecificForMergedInjectionPurpose(ByVal mergedInjectionInUse As Boolean)
        Dim du As DynamicDataDescriptor
        Dim vb As ValueBase

        ' In this method gvSettings is read only for the neutralization solution name. Every
        ' integer value, including the starting ones, is taken from the constraints list.
        Dim constraints As KeyValueList = GetCurrentConstraints()
        Dim gvSettings As KeyValueList = GetCurrentSettings()

        If (mergedInjectionInUse = False) Then
            ' Thirteen keys are removed, covering the mixing vial, acid, acidification time,
            ' neutralization and the two total volume entries. The pre-dip entries are handled by
            ' the calls after the If block.
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_MIX_VOL)
            RemoveDataClassifierObject(_DYN_DATA_SAMPLE_MIX_OVERFILL)
            RemoveDataClassifierObject(_DYN_DATA_ACID_NAME)
            RemoveDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME)
            RemoveDataClassifierObject(_DYN_DATA_ACID_POS)
            RemoveDataClassifierObject(_DYN_DATA_ACID_VOL)
            RemoveDataClassifierObject(_DYN_DATA_ACID_OVERFILL)
            RemoveDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME)
            RemoveDataClassifierObject(_DYN_DATA_NEUTRALIZATION_POS)
            RemoveDataClassifierObject(_DYN_DATA_NEUTRALIZATION_VOL)
            RemoveDataClassifierObject(_DYN_DATA_NEUTRALIZATION_OVERFILL)
            RemoveDataClassifierObject(_DYN_DATA_MERGED_INJECTION_TOT_VOL)
            RemoveDataClassifierObject(_DYN_DATA_DOUBLE_MIX_TOT_VOL)

        Else

            ' The sample name entry must already exist, because its Id becomes the parent of the
            ' mixing vial volume and overfill. If GetDataClassifierObject returned Nothing,
            ' reading .Id would throw a NullReferenceException.
            Dim sampleNameDataClassifierID As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id


            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                               _DYN_DATA_SAMPLE_MIX_VOL, DynamicDataVaries.CanVary, _
                               DynamicDataScope.internal, DynamicDataType.MixVialVolume, False, Nothing, 1, "", True, _
                               sampleNameDataClassifierID, SolutionType.NotASolution)
            ' The mixing vial volume takes its start value, minimum and maximum all from the
            ' constraints list. For example, values 500, 100 and 1000 build IntegerRangeValue(500,
            ' 100, 1000).
            vb = New IntegerRangeValue(CInt(constraints.ItemValue(_SETTINGS_VOLUME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)))
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                               _DYN_DATA_SAMPLE_MIX_OVERFILL, DynamicDataVaries.CanVary, _
                               DynamicDataScope.internal, DynamicDataType.MixVialOverfill, False, Nothing, 1, "", True, _
                               sampleNameDataClassifierID, SolutionType.NotASolution)
            vb = New IntegerRangeValue(40)
            CreateSystemData(du, vb, True)

            ' The acid name is a top-level entry with SolutionType.OtherSolution. It passes True
            ' as the seventh descriptor argument, where the solution A name passes False.
            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_ACID_NAME, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Solution, True, Nothing, 1, "", True, _
                Nothing, SolutionType.OtherSolution)
            vb = New StringValue
            Dim acid_name_Parent As String = Nothing
            ' The acid name's StringValue gets no value assigned. Its Id parents the acid
            ' position, volume and overfill, while the acidification time created next is
            ' top-level with a Nothing parent.
            acid_name_Parent = CreateFieldData(du, vb, Name, False, _TEXT_ACID_SOLUTION, FieldDataVisibility.MethodDefinition).Id

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_ACIDIFICATION_TIME, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Generic, False, Nothing, 1, "", True, _
                Nothing, SolutionType.NotASolution)
            ' The acidification time takes its start value and bounds from constraints, and it is
            ' made with CreateFieldData, so it gets a label.
            vb = New IntegerRangeValue(CInt(constraints.ItemValue(_SETTINGS_ACIDIFICATION_TIME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MIN_ACIDIFICATION_TIME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MAX_ACIDIFICATION_TIME)))
            CreateFieldData(du, vb, Name, False, _TEXT_ACIDIDIFICATION_TIME, FieldDataVisibility.MethodDefinition)

            ' The acid and neutralization positions pass True as the seventh argument, unlike the
            ' solution A position.
            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_ACID_POS, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Position, True, Nothing, 1, "", True, _
                acid_name_Parent, SolutionType.NotASolution)
            vb = New PositionValue
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_ACID_VOL, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 1, "", True, _
                acid_name_Parent, SolutionType.NotASolution)
            ' The acid volume shares its start value key with the mixing vial volume but uses the
            ' acid volume constraint keys for its bounds.
            vb = New IntegerRangeValue(CInt(constraints.ItemValue(_SETTINGS_VOLUME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MIN_ACID_VOLUME)), _
                                       CInt(constraints.ItemValue(_CONSTRAINT_MAX_ACID_VOLUME)))
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_ACID_OVERFILL, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Overfill, False, Nothing, 1, "", True, _
                acid_name_Parent, SolutionType.NotASolution)
            ' The acid overfill is built from the _GUESSED_DEADVOLUME_IN_MIX_VIAL constant instead
            ' of the 40 used for the other overfills.
            vb = New IntegerRangeValue(_GUESSED_DEADVOLUME_IN_MIX_VIAL)
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_NEUTRALIZATION_NAME, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Solution, True, Nothing, 1, "", True, _
                Nothing, SolutionType.OtherSolution)
            vb = New StringValue
            ' Unlike the acid name, the neutralization name is seeded from the settings. Its Id
            ' then parents the neutralization position, volume and overfill below.
            CType(vb, StringValue).Value = CStr(gvSettings.ItemValue(_SETTINGS_NEUTRALIZATION_SOLUTION))
            Dim neutralization_name_Parent As String = Nothing
            neutralization_name_Parent = CreateFieldData(du, vb, Name, False, _TEXT_NEUTRALIZATION_SOLUTION, FieldDataVisibility.MethodDefinition).Id

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_NEUTRALIZATION_POS, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Position, True, Nothing, 1, "", True, _
                neutralization_name_Parent, SolutionType.NotASolution)
            vb = New PositionValue
            CreateSystemData(du, vb, True)

            ' The neutralization volume key is removed just before it is created again. The entry
            ' that remains therefore carries the bounds from the current neutralization volume
            ' constraints.
            RemoveDataClassifierObject(_DYN_DATA_NEUTRALIZATION_VOL)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                    _DYN_DATA_NEUTRALIZATION_VOL, DynamicDataVaries.CanVary, _
                    DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 1, "", True, _
                    neutralization_name_Parent, SolutionType.NotASolution)
            vb = New IntegerRangeValue(CInt(constraints.ItemValue(_SETTINGS_VOLUME)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MIN_NEUTRALIZATION_VOLUME)), _
                    CInt(constraints.ItemValue(_CONSTRAINT_MAX_NEUTRALIZATION_VOLUME)))
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_NEUTRALIZATION_OVERFILL, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Overfill, False, Nothing, 1, "", True, _
                neutralization_name_Parent, SolutionType.NotASolution)
            vb = New IntegerRangeValue(40)
            CreateSystemData(du, vb, True)

            du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                _DYN_DATA_MERGED_INJECTION_TOT_VOL, DynamicDataVaries.CanVary, _
                DynamicDataScope.internal, DynamicDataType.Generic, False, Nothing, 1, "", True, _
                Nothing, SolutionType.NotASolution)
            ' The total volume is built with the parameterless constructor, and only Min and Max
            ' are set from constraints, for example 200 and 2000. No start value is assigned here.
            vb = New IntegerRangeValue()
            CType(vb, IntegerRangeValue).Min = CInt(constraints.ItemValue(_CONSTRAINT_MIN_MERGEDINJECTION_TOT_VOL))
            CType(vb, IntegerRangeValue).Max = CInt(constraints.ItemValue(_CONSTRAINT_MAX_MERGEDINJECTION_TOT_VOL))
            CreateSystemData(du, vb, True)

        End If

        ' These calls run after both branches. The pre-dip acid and neutralization groups are
        ' therefore created or removed in step with merged injection.
        UpdatePredipAcidSolutionFields(mergedInjectionInUse)
        UpdatePredipNeutralizationSolutionFields(mergedInjectionInUse)

    End Sub

    ''' <summary>
    ''' Updates field data relating to pre-dip acid solution, e.g. field input boxes in the GUI.
    ''' </summary>
    ''' <param name="usePredipAcidSolution">If true, pre-dip acid solution will be used in the sample command. 
    ''' If False, it is not used and some of fields data will be deleted if necessary.</param> 
    Private Sub UpdatePredipAcidSolutionFields(ByVal usePredipAcidSolution As Boolean)
        If (usePredipAcidSolution = True) Then 'show predip acid fields
            ' Existence of the name entry guards the whole group, so repeated calls with True add
            ' nothing.
            If Not Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_ACID_NAME) Then

                ' The pre-dip descriptors pass 2 where the other groups pass 1, and the name uses
                ' SolutionType.PredipOtherSolution.
                Dim du As New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_PREDIP_ACID_NAME, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Solution, False, Nothing, 2, "", True, _
                                                    Nothing, SolutionType.PredipOtherSolution)
                Dim vb As ValueBase = New StringValue

                Dim predipAcidNameParent As String = Nothing
                ' The pre-dip name is a system entry with no label, unlike the solution A, acid
                ' and neutralization names. Its Id is still the parent for the position and volume
                ' below.
                predipAcidNameParent = CreateSystemData(du, vb, True).Id

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                               _DYN_DATA_PREDIP_ACID_POS, DynamicDataVaries.CanVary, _
                                               DynamicDataScope.internal, DynamicDataType.Position, False, Nothing, 2, "", True, _
                                               predipAcidNameParent, SolutionType.NotASolution)
                vb = New PositionValue
                CreateSystemData(du, vb, True)

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                               _DYN_DATA_PREDIP_ACID_VOL, DynamicDataVaries.CanVary, _
                                               DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 2, "", True, _
                                               predipAcidNameParent, SolutionType.NotASolution)
                vb = New IntegerRangeValue()
                ' Min and Max are set to the Integer limits, so the volume range spans -2147483648
                ' to 2147483647 and adds no bound of its own.
                CType(vb, IntegerRangeValue).Min = Integer.MinValue
                CType(vb, IntegerRangeValue).Max = Integer.MaxValue
                CreateSystemData(du, vb, True)

            End If
        Else
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_ACID_NAME)
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_ACID_POS)
            ' Removes the three pre-dip acid keys: the name and its two children.
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_ACID_VOL)
        End If
    End Sub

    ''' <summary>
    ''' Updates field data relating to pre-dip neutralization solution, e.g. field input boxes in the GUI.
    ''' </summary>
    ''' <param name="useNeutralizationSolution">If true, pre-dip neutralization solution will be used in the sample command. 
    ''' If False, it is not used and some of fields data will be deleted if necessary.</param> 
    Private Sub UpdatePredipNeutralizationSolutionFields(ByVal useNeutralizationSolution As Boolean)
        If (useNeutralizationSolution = True) Then 'show predip neutralization fields
            ' This follows the same structure as the pre-dip acid group, keyed on the pre-dip
            ' neutralization name entry.
            If Not Me.DataClassifierObjectExists(_DYN_DATA_PREDIP_NEUTR_NAME) Then

                Dim du As New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                                    _DYN_DATA_PREDIP_NEUTR_NAME, DynamicDataVaries.CanVary, _
                                                    DynamicDataScope.internal, DynamicDataType.Solution, False, Nothing, 2, "", True, _
                                                    Nothing, SolutionType.PredipOtherSolution)
                Dim vb As ValueBase = New StringValue

                Dim predipAcidNameParent As String = Nothing
                ' The variable shares the acid group's name, but here it holds the Id of the
                ' pre-dip neutralization name entry. That Id parents the position and volume
                ' below.
                predipAcidNameParent = CreateSystemData(du, vb, True).Id

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                               _DYN_DATA_PREDIP_NEUTR_POS, DynamicDataVaries.CanVary, _
                                               DynamicDataScope.internal, DynamicDataType.Position, False, Nothing, 2, "", True, _
                                               predipAcidNameParent, SolutionType.NotASolution)
                vb = New PositionValue
                CreateSystemData(du, vb, True)

                du = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, _
                                               _DYN_DATA_PREDIP_NEUTR_VOL, DynamicDataVaries.CanVary, _
                                               DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 2, "", True, _
                                               predipAcidNameParent, SolutionType.NotASolution)
                vb = New IntegerRangeValue()
                ' As with the pre-dip acid volume, the Integer limits leave the range unbounded
                ' within the Integer type.
                CType(vb, IntegerRangeValue).Min = Integer.MinValue
                CType(vb, IntegerRangeValue).Max = Integer.MaxValue
                CreateSystemData(du, vb, True)
            End If
        Else
            ' Removes the three pre-dip neutralization keys: the name and its two children.
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_NEUTR_NAME)
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_NEUTR_POS)
            RemoveDataClassifierObject(_DYN_DATA_PREDIP_NEUTR_VOL)
        End If
    End Sub

End Class
