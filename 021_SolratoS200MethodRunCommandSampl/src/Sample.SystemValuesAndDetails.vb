' Computes the per-cycle system data for a sample command and keys each value by the Id of its
' data classifier. The data covers the injection volume, overfill volumes for the inject, kinject,
' seqK, mix and buffer-injection paths, predip labels, the dissociation end time and wash volumes.
' Each input comes from the cycle's commandValues when its classifier is variable, and from the
' command's own property otherwise. GetCommandSpecificInformation calls
' GetCalculatedSystemDataValues and reads back the volume it stored, so the keys used in both must
' stay aligned. GetFieldByEnum maps field types to classifiers, and GetCommandDetails renders the
' settings as readable text lines.
Imports System.Windows.Forms
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer

Imports Solrato.Framework
Imports System.Collections.Specialized

Partial Public Class Sample
    Inherits BaseCommand

    ''' <summary>
    ''' Builds a new KeyValueList on each call and caches nothing, so repeated calls repeat every
    ''' overfill lookup through MethodManager.Instance.CmdIfcReader; methodValues is not read. One
    ''' branch handles mix runs and one handles plain runs. Sections for buffer injection,
    ''' dissociation end time, extra wash and adaptive wash follow and apply to both branches.
    ''' </summary>
    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList) As KeyValueList
        Dim calculatedLoopExtendedCommandSystemDataValues As New KeyValueList
        ' These Integers start at 0. dissociationTimeValue stays 0 when UseDissociationTime is
        ' off, which makes the RPT dissociation end time equal the contact time.
        Dim flowRateValue As Integer
        Dim contactTimeValue As Integer
        Dim dissociationTimeValue As Integer


        ' This pattern recurs throughout: a variable classifier means the value differs per cycle
        ' and is looked up by its Id in commandValues. CInt throws if that entry cannot be
        ' converted to a number.
        If Me.GetDataClassifierObject(_DYN_DATA_FLOW).IsVariable Then
            Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_FLOW).Id
            flowRateValue = CInt(commandValues.ItemValue(id))
        Else
            flowRateValue = Me.FlowRate
        End If

        If Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME).IsVariable Then
            Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME).Id
            contactTimeValue = CInt(commandValues.ItemValue(id))
        Else
            contactTimeValue = Me.ContactTime
        End If

        ' The / operator yields a Double, which is rounded to Integer on assignment with banker's
        ' rounding. Flow 30 and contact 120 give 3600 / 60 = 60, while flow 10 and contact 45 give
        ' 7.5, stored as 8.
        Dim volume As Integer = flowRateValue * contactTimeValue / 60
        'MixVolume = injection volume + overfill system data value

        If Me.UseMix Then
            ' In a mix run, the mix overfill is the purpose-specific injection overfill (item 2,
            ' plus item 1 unless predip is on) plus the TTMIX item 5 overfill.
            Dim dataMixOverfill As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_OVERFILL).Id

            Dim overfill As Integer

            ' Example: with Kinject item 2 = 20, item 1 = 10 and TTMIX item 5 = 15, a quality
            ' purpose without predip gives overfill 45. With predip it gives 35, because item 1 is
            ' skipped.
            Select Case Purpose
                Case _PURPOSE_SCK
                    Dim sckOverfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("SeqKInject", 2)
                    ' neededSckOverfill starts at 0 and only grows when predip is off, so with
                    ' predip the sum is just SeqKInject item 2 plus TTMIX item 5.
                    Dim neededSckOverfill As Integer
                    If Me.Predip Then
                        'no predip within seqK loop, run volumen is already for qualitiy command
                    Else
                        neededSckOverfill += MethodManager.Instance.CmdIfcReader.GetOverfill("SeqKInject", 1)
                    End If
                    overfill = sckOverfill + neededSckOverfill + MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5)
                Case _PURPOSE_QUALITY
                    Dim kinjectOverfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 2)
                    Dim neededKinjectOverfill As Integer
                    If Me.Predip Then
                        'no predip within kinject loop, run volumen is already for qualitiy command
                    Else
                        neededKinjectOverfill += MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                    End If
                    overfill = kinjectOverfill + neededKinjectOverfill + MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5)
                ' Every purpose other than SCK and quality, including buffer injection, screening
                ' and binding screen, uses the Inject overfills in this mix branch.
                Case Else
                    Dim injectOverfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2)
                    Dim neededInjectOverfill As Integer
                    If Me.Predip Then
                        'no predip within inject loop, run volumen is already for qualitiy command
                    Else
                        neededInjectOverfill += MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
                    End If
                    overfill = injectOverfill + neededInjectOverfill + MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5)
            End Select

            calculatedLoopExtendedCommandSystemDataValues.Add(dataMixOverfill, overfill)
            'vial_overfill for mix solution
            Dim dyn_data_mix_vial_overfill As String = GetDataClassifierObject(_DYN_DATA_MIX_VIAL_OVERFILL).Id
            ' The vial overfill for the mix solution is the TTMIX item 5 value alone, the same
            ' part that was added into overfill above.
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_vial_overfill, MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5))

            Dim dataOverfill As String = Me.GetDataClassifierObject(_DYN_DATA_OVERFILL).Id
            Dim mixAsOverfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 4)  'TTMIX_MIX_AS
            Dim neededOverfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 3) 'from ttmix
            ' The overfill entry holds TTMIX item 4 plus item 3. neededOverfill is reused below
            ' for different quantities, so this value only lives until it is added here.
            mixAsOverfill += neededOverfill
            calculatedLoopExtendedCommandSystemDataValues.Add(dataOverfill, mixAsOverfill)

            'predip
            Dim dataMixWithOverfill As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_OVERFILL).Id
            Dim mixWithOverfill As Integer
            mixWithOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 2)
            ' The reset is needed so that item 3 from above is not carried into the mix-with
            ' overfill.
            neededOverfill = 0
            ' The mix-with overfill is TTMIX item 2, plus TTMIX item 1 when predip is off. With
            ' predip, the item 1 volume is instead stored separately as the mix-with predip volume
            ' further down.
            If Me.Predip Then
                'no predip within mix loop, run volumen is already for register command
            Else
                neededOverfill += MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 1)
            End If
            mixWithOverfill += neededOverfill
            calculatedLoopExtendedCommandSystemDataValues.Add(dataMixWithOverfill, mixWithOverfill)

            Dim dyn_data_mix_vol As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_VOL).Id
            ' This entry keeps the flow-times-contact volume. volume itself is overwritten after
            ' the TTMIX calculation below, and in mix runs GetCommandSpecificInformation reads
            ' this entry rather than the _DYN_DATA_VOL one.
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_vol, volume)
            'total volumen here
            Dim mixVolume As Integer
            Select Case Purpose
                Case _PURPOSE_QUALITY, _PURPOSE_SCK
                    neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                Case Else
                    neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
            End Select

            ' Subtracting TTMIX item 5 removes the vial part that overfill included, leaving only
            ' the injection overfill; the dead volume constant is then added. Example: volume 60
            ' and overfill 45 with TTMIX item 5 = 15 give 60 + 30 +
            ' _GUESSED_DEADVOLUME_IN_MIX_VIAL.
            mixVolume = volume + (overfill - MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 5)) + _GUESSED_DEADVOLUME_IN_MIX_VIAL
            Dim dyn_data_total_mix_vol As String = Me.GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL).Id
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_total_mix_vol, mixVolume)

            ' The total mix volume, including dead volume, is what gets passed to the TTMIX volume
            ' calculation below.
            Dim dataMixingVolume As Integer = mixVolume

            Dim mixWithVolume As Integer
            Dim dyn_data_mix_with_vol As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL).Id

            Dim mixWithFraction As Integer
            ' mixWithFraction follows the same variable-or-fixed rule and becomes the Ratio part
            ' of the parameter string.
            If Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION).IsVariable Then
                Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION).Id
                mixWithFraction = CInt(commandValues.ItemValue(id))
            Else
                mixWithFraction = Me.MixWithFraction
            End If

            ' Produces text such as "Volume=100;Ratio=50" from the total mix volume and the
            ' fraction.
            Dim ParameterString As String = "Volume=" & CStr(dataMixingVolume) & ";" & "Ratio=" & CStr(mixWithFraction)
            ' Items 2 and 4 of TTMIX are calculated from the same parameter string. The item 2
            ' result is the mix-with volume; the item 4 result replaces volume and is stored under
            ' the volume classifier.
            mixWithVolume = MethodManager.Instance.CmdIfcReader.GetCalculatedVolume("TTMIX", 2, ParameterString)
            volume = MethodManager.Instance.CmdIfcReader.GetCalculatedVolume("TTMIX", 4, ParameterString)
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_with_vol, mixWithVolume)
            Dim dyn_data_vol As String = Me.GetDataClassifierObject(_DYN_DATA_VOL).Id
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_vol, volume)

            Dim dyn_data_mix_solution As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_SOLUTION).Id
            ' The mix solution is always labelled with the fixed text "Mix".
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_solution, "Mix")

            ' With predip, the mix-with solution name gets a " (predip)" suffix, and the TTMIX
            ' item 1 overfill becomes the predip volume. This is the same item 1 volume that the
            ' mix-with overfill above leaves out.
            If Predip Then
                Dim mixWithSolutionText As String
                If Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION).IsVariable Then
                    Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION).Id
                    mixWithSolutionText = CStr(commandValues.ItemValue(id)) & " (predip)"
                Else
                    mixWithSolutionText = Me.MixWithSolution & " (predip)"
                End If
                Dim dyn_data_mix_with_predip As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION).Id
                calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_with_predip, mixWithSolutionText)
                ' mix_with_predip_volume
                Dim dyn_data_mix_with_predip_vol As String = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_VOLUME).Id
                calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_mix_with_predip_vol, MethodManager.Instance.CmdIfcReader.GetOverfill("TTMIX", 1))
            End If
        Else
            ' In a plain run, the overfill depends on the purpose. SCK, quality and the default
            ' branch add item 1 only when predip is off. Binding screen, screening and buffer
            ' injection each take a single command overfill and ignore predip.
            Dim dataOverfill As String = Me.GetDataClassifierObject(_DYN_DATA_OVERFILL).Id

            Dim overfill As Integer
            Dim neededOverfill As Integer
            If Purpose.Equals(_PURPOSE_SCK) = True Then
                overfill = MethodManager.Instance.CmdIfcReader.GetOverfill("SeqKInject", 2)
                If Me.Predip Then
                    'no predip within seqK loop, run volumen is already for qualitiy command
                Else
                    neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("SeqKInject", 1)
                    overfill += neededOverfill
                End If
            ElseIf Purpose.Equals(_PURPOSE_QUALITY) = True Then
                overfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 2)
                If Me.Predip Then
                    'no predip within kinject loop, run volumen is already for qualitiy command
                Else
                    neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                    overfill += neededOverfill
                End If
            ElseIf Purpose.Equals(_PURPOSE_BINDING_LEVEL_SCREEN) = True Then
                ' overfill is still 0 at this point, so += just assigns; for example, the binding
                ' screen overfill equals that command's item 1 value.
                neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_BINDING_SCREEN, 1)
                overfill += neededOverfill
            ElseIf Purpose.Equals(_PURPOSE_SCREENING) = True Then
                neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_CLEAN_SCREEN, 1)
                overfill += neededOverfill
            ElseIf Purpose.Equals(_PURPOSE_BUFFER_INJECTION) = True Then
                ' Buffer injection uses item 2 for this overfill. Item 1 of the same command is
                ' stored later as the solution A overfill.
                neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_BUFFER_INJECTION, 2)
                overfill += neededOverfill
            Else
                overfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2)
                If Me.Predip Then
                    'no predip within inject loop, run volumen is already for qualitiy command
                Else
                    neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
                    overfill += neededOverfill
                End If
            End If
            calculatedLoopExtendedCommandSystemDataValues.Add(dataOverfill, overfill)

            Dim dyn_data_vol As String = Me.GetDataClassifierObject(_DYN_DATA_VOL).Id
            ' Without mix, the volume entry is the unchanged flow-times-contact volume, so
            ' GetCommandSpecificInformation reads it directly.
            calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_vol, volume)
            If Me.Predip Then
                ' Single cycle kinetics adds one predip solution entry and one predip volume entry
                ' per kinject, from 1 to _numberOfKinjects; a count below 1 adds none. Every
                ' iteration uses the same two classifier Ids and the same text, with Kinject item
                ' 1 as the volume.
                If Me.UseSingleCycleKinetics Then
                    For i As Integer = 1 To Me._numberOfKinjects
                        Dim predipSolutionText As String
                        If Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).IsVariable Then
                            Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                            ' The predip label is the sample name, then " (predip)", then whatever
                            ' GetUserDefinedColumnsContent returns for this cycle's values.
                            predipSolutionText = CStr(commandValues.ItemValue(id)) & " (predip)" & Me.GetUserDefinedColumnsContent(commandValues)
                        Else
                            predipSolutionText = Me.SampleName & " (predip)" & Me.GetUserDefinedColumnsContent(commandValues)
                        End If
                        Dim dyn_data_predip_solution As String = Me.GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION).Id
                        calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_predip_solution, predipSolutionText)
                        ' predip_volume
                        Dim dyn_data_predip_vol As String = Me.GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME).Id
                        neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                        calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_predip_vol, neededOverfill)
                    Next
                Else
                    Dim predipSolutionText As String
                    If Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).IsVariable Then
                        Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                        predipSolutionText = CStr(commandValues.ItemValue(id)) & " (predip)" & Me.GetUserDefinedColumnsContent(commandValues)
                    Else
                        predipSolutionText = Me.SampleName & " (predip)" & Me.GetUserDefinedColumnsContent(commandValues)
                    End If
                    Dim dyn_data_predip_solution As String = Me.GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION).Id
                    calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_predip_solution, predipSolutionText)
                    ' predip_volume
                    Dim dyn_data_predip_vol As String = Me.GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME).Id
                    ' Quality uses the Kinject item 1 overfill as the predip volume; every other
                    ' purpose uses the Inject item 1 overfill. This matches the item 1 part that
                    ' the overfill branches above leave out when predip is on.
                    If Purpose.Equals(_PURPOSE_QUALITY) = True Then
                        neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                    Else
                        neededOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
                    End If
                    calculatedLoopExtendedCommandSystemDataValues.Add(dyn_data_predip_vol, neededOverfill)
                End If
            End If
        End If
        ' Buffer injection recomputes volume over the three summed contact times and stores it as
        ' the solution A first volume. The times come from the command's properties even when the
        ' contact time classifier is variable, while the flow rate is the per-cycle value.
        ' Example: 30 + 120 + 60 = 210, which at flow 30 gives 6300 / 60 = 105.
        If Me.Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
            Dim addedContactTime As Integer = Me.SolutionAFirstContactTime + Me.ContactTime + Me.SolutionASecondContactTime
            volume = flowRateValue * addedContactTime / 60
            Dim paramName As String
            paramName = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_VOL).Id
            calculatedLoopExtendedCommandSystemDataValues.Add(paramName, volume)
            paramName = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_OVERFILL).Id
            ' The solution A overfill is item 1 of the buffer injection command.
            Dim overfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_BUFFER_INJECTION, 1)
            calculatedLoopExtendedCommandSystemDataValues.Add(paramName, overfill)
        End If
        If Me.UseDissociationTime Then
            If Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME).IsVariable Then
                Dim id As String = Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME).Id
                ' The entry is converted to text first and then to Integer, so a stored value such
                ' as "300" is accepted.
                dissociationTimeValue = CInt(CStr(commandValues.ItemValue(id)))
            Else
                dissociationTimeValue = Me.DissociationTime
            End If
        End If

        ' Example: contact 120 and dissociation 300 give an end time of 420; with dissociation
        ' off, it stays 120.
        Dim RPTDissociationEndTime As Integer = contactTimeValue + dissociationTimeValue
        Dim RPTDissociationEndTimeSysdata As String = Me.GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME).Id
        calculatedLoopExtendedCommandSystemDataValues.Add(RPTDissociationEndTimeSysdata, RPTDissociationEndTime)

        If Me.UseExtraWash Then
            Dim extraWashVolumeDataClassifierForVolume As String
            Dim extraWashVolumeDataClassifierForOverfill As String

            extraWashVolumeDataClassifierForVolume = Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME).Id
            ' The extra wash volume is always stored as 0; only its overfill, Washpos item 1,
            ' carries a value.
            calculatedLoopExtendedCommandSystemDataValues.Add(extraWashVolumeDataClassifierForVolume, 0)

            extraWashVolumeDataClassifierForOverfill = Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL).Id
            Dim overfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1)
            calculatedLoopExtendedCommandSystemDataValues.Add(extraWashVolumeDataClassifierForOverfill, overfill)
        End If

        If Me.UseAdaptiveWash Then
            Dim adaptiveWashVolumeDataClassifierForVolume As String

            adaptiveWashVolumeDataClassifierForVolume = Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VOLUME).Id

            Dim overfill As Integer = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_CLEAN_SCREEN, 2)
            ' The adaptive wash volume is taken from the clean screen command's item 2 overfill,
            ' not from a flow calculation.
            calculatedLoopExtendedCommandSystemDataValues.Add(adaptiveWashVolumeDataClassifierForVolume, overfill)
        End If
        Return calculatedLoopExtendedCommandSystemDataValues
    End Function

    ''' <summary>
    ''' Returns the classifier that backs a given FieldDataType. Enum values without a case return
    ''' Nothing, so callers must handle that result.
    ''' </summary>
    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
        Dim field As DataClassifierBase = Nothing
        Select Case enumType
            Case CInt(FieldDataType.Solution) 'Sample
                field = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME)
            Case CInt(FieldDataType.AcidSolutionName)
                field = Me.GetDataClassifierObject(_DYN_DATA_ACID_NAME)
            Case CInt(FieldDataType.WaitAfterAcidificationTime)
                field = Me.GetDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME)
            Case CInt(FieldDataType.NeutralizationSolutionName)
                field = Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME)
            Case CInt(FieldDataType.FlowRate)
                field = Me.GetDataClassifierObject(_DYN_DATA_FLOW)
            Case CInt(FieldDataType.ContactTime)
                field = Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            Case CInt(FieldDataType.DissociationTime)
                field = Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
            Case CInt(FieldDataType.ExtraWashWith)
                field = Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            Case CInt(FieldDataType.StabilizationPeriod)
                field = Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
            Case CInt(FieldDataType.Concentration)
                field = Me.GetDataClassifierObject(_DYN_DATA_CONC)
            Case CInt(FieldDataType.DilutionFactor)
                field = Me.GetDataClassifierObject(_DYN_DATA_DILUTIONFACTOR)
            Case CInt(FieldDataType.MolecularWeight)
                field = Me.GetDataClassifierObject(_DYN_DATA_MW)
            Case CInt(FieldDataType.DiffCoeficient)
                field = Me.GetDataClassifierObject(_DYN_DATA_DIFF_COEFICIENT)
            Case CInt(FieldDataType.Blank)
                field = Me.GetDataClassifierObject(_DYN_DATA_BLANK)
            Case CInt(FieldDataType.ConcentrationKinj1)
                ' The five kinject concentrations use literal classifier names ending in #1 to #5
                ' instead of named constants.
                field = Me.GetDataClassifierObject("sample_conc_#1")
            Case CInt(FieldDataType.ConcentrationKinj2)
                field = Me.GetDataClassifierObject("sample_conc_#2")
            Case CInt(FieldDataType.ConcentrationKinj3)
                field = Me.GetDataClassifierObject("sample_conc_#3")
            Case CInt(FieldDataType.ConcentrationKinj4)
                field = Me.GetDataClassifierObject("sample_conc_#4")
            Case CInt(FieldDataType.ConcentrationKinj5)
                field = Me.GetDataClassifierObject("sample_conc_#5")
            Case CInt(FieldDataType.MixWithSolution)
                field = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)
            Case CInt(FieldDataType.AdaptiveWashSolution)
                field = Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION)
            Case CInt(FieldDataType.AdaptiveWashValue)
                field = Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE)
            Case CInt(FieldDataType.SolutionA)
                field = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME)
            Case CInt(FieldDataType.SolutionAFirstContactTime)
                field = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)
            Case CInt(FieldDataType.SolutionASecondContactTime)
                field = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME)
        End Select
        Return field
    End Function

    ''' <summary>
    ''' Runs the full system data calculation only to read back one volume, then wraps that volume
    ''' in a SampleSpecificInformation.
    ''' </summary>
    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As Solrato.MethodRun.Util.KeyValueList, ByVal methodValues As Solrato.MethodRun.Util.KeyValueList) As Object
        Dim calculatedData As KeyValueList = Me.GetCalculatedSystemDataValues(commandValues, methodValues)
        Dim dyn_data_vol As String
        ' In both branches, the entry read holds the flow-times-contact volume. Mix runs store it
        ' under the mix volume key, because their volume key holds the TTMIX item 4 result. CInt
        ' throws if the key is missing from the result.
        If Not Me.UseMix Then
            dyn_data_vol = Me.GetDataClassifierObject(_DYN_DATA_VOL).Id
        Else
            dyn_data_vol = Me.GetDataClassifierObject(_DYN_DATA_MIX_VOL).Id
        End If

        Dim volume As Integer = CInt(calculatedData.ItemValue(dyn_data_vol))
        Dim sampleInformation As New SampleSpecificInformation
        sampleInformation.SetSampleVolume(volume)
        Return sampleInformation
    End Function

    ''' <summary>
    ''' Builds display lines in a fixed order: type, sample, contact time, dissociation, flow, flow
    ''' path, predip, solution A, mix, extra wash, stabilization, adaptive wash, then user-defined
    ''' columns. Each field shows "varies by cycle" when its classifier is variable; otherwise it
    ''' shows the command's property value.
    ''' </summary>
    Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
        Dim details As New StringCollection

        'Command
        details.Add("Type: " & CStr(Me.GetPurposes.ItemValue(Me.Purpose)))
        ' For SCK, the concentrations-per-cycle text is looked up in NumberOfKinjectSettings,
        ' keyed by NumberOfKinjects formatted with the current culture.
        If Purpose = _PURPOSE_SCK Then
            details.Add("Concentrations per cycle: " & CStr(Me.NumberOfKinjectSettings.ItemValue(Me.NumberOfKinjects.ToString(System.Globalization.CultureInfo.CurrentCulture))))
        End If
        Dim currentField As FieldData

        ' Each lookup is cast to FieldData with CType, which throws if the classifier is of
        ' another type.
        currentField = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData)
        If currentField.IsVariable Then
            details.Add(currentField.UiText & ": varies by cycle")
        Else
            details.Add(currentField.UiText & ": " & SampleName)
        End If

        currentField = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
        If currentField.IsVariable Then
            details.Add(currentField.UiText & ": varies by cycle")
        Else
            details.Add(currentField.UiText & ": " & CStr(Me.ContactTime))
        End If

        ' The dissociation time is hidden for buffer injection even when it is enabled.
        If Me.UseDissociationTime = True AndAlso Me.Purpose <> _PURPOSE_BUFFER_INJECTION Then
            currentField = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.DissociationTime))
            End If
        End If

        currentField = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
        If currentField.IsVariable Then
            details.Add(currentField.UiText & ": varies by cycle")
        Else
            details.Add(currentField.UiText & ": " & CStr(Me.FlowRate))
        End If

        currentField = CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData)
        If currentField.IsVariable Then
            details.Add(currentField.UiText & ": varies by cycle")
        Else
            details.Add(currentField.UiText & ": " & Me.FlowPath)
        End If

        ' SCK runs show no predip line here and, further down, no "Mix: No" line.
        If Me.Purpose <> _PURPOSE_SCK Then
            If Me.Predip Then
                details.Add("Predip: Yes")
            Else
                details.Add("Predip: No")
            End If
        End If

        ' The three solution A lines appear only for buffer injection, the same purpose that
        ' stores the solution A volume and overfill in the calculation.
        If Purpose = _PURPOSE_BUFFER_INJECTION Then
            'Sample A
            currentField = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & Me.SolutionA)
            End If

            'Sample A first contact time
            currentField = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.SolutionAFirstContactTime))
            End If

            'Sample A second contact time
            currentField = CType(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.SolutionASecondContactTime))
            End If
        End If

        If Me.UseMix Then
            currentField = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & Me.MixWithSolution)
            End If
            currentField = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.MixWithFraction))
            End If
        Else
            If Me.Purpose <> _PURPOSE_SCK Then
                details.Add("Mix: No")
            End If
        End If

        ' Disabled options still produce a line such as "Extra wash: No", except for adaptive
        ' wash, which adds nothing when it is off.
        If Me.UseExtraWash Then
            currentField = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & Me.ExtraWashWith)
            End If
        Else
            details.Add("Extra wash: No")
        End If

        If Me.UseStabilizationPeriod Then
            currentField = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.StabilizationPeriod))
            End If
        Else
            details.Add("Stabilization period: No")
        End If

        If Me.UseAdaptiveWash = True Then
            currentField = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & Me.AdaptiveWashSolution)
            End If
            currentField = CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData)
            If currentField.IsVariable Then
                details.Add(currentField.UiText & ": varies by cycle")
            Else
                details.Add(currentField.UiText & ": " & CStr(Me.AdaptiveWashValue))
            End If
        End If

        Dim userDefinedParameterUIName As String
        ' User-defined columns always show "varies by cycle": their keys supply the label, and no
        ' value is ever printed.
        For udColumnIndex As Integer = 0 To Me.UserDefinedColumns.Count - 1
            userDefinedParameterUIName = CStr(Me.UserDefinedColumns.Item(udColumnIndex).Key)
            details.Add(userDefinedParameterUIName & ": varies by cycle")
        Next udColumnIndex

        Return details
    End Function

End Class
