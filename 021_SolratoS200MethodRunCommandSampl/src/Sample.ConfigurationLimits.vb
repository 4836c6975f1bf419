' Narrows the stored sample constraint limits so that each one stays inside the range the command
' interface reader reports for the matching instrument command. A single routine walks the
' constraint lists on the SampleConfiguration singleton in turn (quality, speed, kinetics, merged
' injection, double mix, screening, binding level screening and buffer injection). It reuses one
' list variable and one pair of range variables for all of them. Each limit is clamped by raising
' a minimum that is too low and lowering a maximum that is too high, so no bound is ever widened.
' Within a list, flow and volume are clamped before the contact time limit is derived from them,
' so that order must be kept.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class Sample
    Inherits BaseCommand


    ''' <summary>
    ''' Edits every constraint list in place through ItemValue. Each section fetches a range from
    ''' CmdIfcReader, sometimes intersects it with the Washpos volume range, clamps the stored min
    ''' and max into it, and for lists with volumes caps the maximum contact time. The min and max
    ''' of a pair are clamped independently, so nothing here compares one with the other. Calling it
    ''' again with the same reported ranges changes nothing, since every clamped value already lies
    ''' inside its range.
    ''' </summary>
    Private Sub AdjustConfigurationLimits()
        ' Scratch pair that each Get range call on CmdIfcReader fills. Every section refills it
        ' before reading it, so no value carries from one section into the next.
        Dim intLo As Integer, intHi As Integer
        ' Points at the constraint list being clamped. It is reassigned at the start of each
        ' section, so every ItemValue read and write below goes to that section's list.
        Dim klCfg As KeyValueList

        'General Sample stuff
        klCfg = SampleConfiguration.Instance.QualityConstraints
        ' The quality list's flow bounds come from the reader's general flow range, the same call
        ' the speed and kinetics sections make.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetFlowRange(intLo, intHi)
        ' A stored minimum below the reported low end is raised to it, and one already inside is
        ' left alone. For example, stored 5 with range 10..100 becomes 10, while stored 20 stays
        ' 20.
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        ' Likewise a stored maximum above the high end is lowered, e.g. 150 with range 10..100
        ' becomes 100.
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        ' These two hold the Washpos volume range, which each injection volume range below is
        ' intersected with.
        Dim kinject_min_vol As Integer
        Dim kinject_max_vol As Integer
        Dim min_flow As Integer
        Dim contact_time_limit As Integer

        ' The Washpos range is requested with a final argument of 1 and the command's own range
        ' with 2. Both calls fill their output pair before the intersection reads them.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Kinject", intLo, intHi, 2)
        ' Intersects the two ranges by keeping the larger low end and the smaller high end, e.g.
        ' Washpos 10..400 and Kinject 20..500 give 20..400. If the ranges do not overlap, intLo
        ' ends above intHi and both clamps below still run as written.
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        ' The stored volume bounds are clamped into the intersected range, so they meet both the
        ' Kinject and the Washpos limits.
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        ' The minimum flow is read back after its clamp above, so the contact time limit uses the
        ' adjusted value rather than the configured one.
        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        ' The longest contact time is the maximum volume times 60 divided by the minimum flow,
        ' rounded down. The / operator divides as Double, so volume 50 and flow 7 give 3000 / 7 =
        ' 428.57, floored to 428. A minimum flow of 0 makes the quotient infinite (NaN for 0/0),
        ' and CInt then throws an OverflowException that ends the whole routine.
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        ' Only a larger stored contact time is cut down; a smaller one is kept.
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' Dissociation bounds come from the Kinject time range requested with final argument 1.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("Kinject", intLo, intHi, 1)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        ' Stabilization bounds come from the Wait command's time range, called without the extra
        ' argument the Kinject call passes.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = intHi
        End If

        ' Fraction bounds come from the integer range of the Ratio parameter defined for TTMIX.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange("TTMIX", "Ratio", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FRACTION)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FRACTION) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FRACTION)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FRACTION) = intHi
        End If

        ' Total mix volume bounds come from the Volume parameter of TTMIX and are applied
        ' directly, without the Washpos intersection.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange("TTMIX", "Volume", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME) = intHi
        End If

        'SPEED  ANALYSIS
        klCfg = SampleConfiguration.Instance.SpeedConstraints
        ' The speed list repeats the quality steps, but its volume and dissociation ranges come
        ' from the Inject command instead of Kinject.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetFlowRange(intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        ' Washpos is fetched again here, refilling kinject_min_vol and kinject_max_vol before the
        ' Inject intersection.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Inject", intLo, intHi, 2)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        ' Same derivation as for the quality list, now from the speed list's own clamped minimum
        ' flow and maximum volume.
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' Inject's time range, requested with 1, bounds the speed dissociation time.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("Inject", intLo, intHi, 1)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = intHi
        End If

        ' Fraction and total mix volume use the same TTMIX ranges as the quality list, so both
        ' lists end up inside the same reported bounds for these keys.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange("TTMIX", "Ratio", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FRACTION)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FRACTION) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FRACTION)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FRACTION) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange("TTMIX", "Volume", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME) = intHi
        End If

        'KINETIC SCREENING
        klCfg = SampleConfiguration.Instance.KineticsConstraints
        ' The kinetics list gets flow, volume, contact time, dissociation and stabilization
        ' limits, with SeqKinject as the volume and time source. It has no fraction or mix volume
        ' step.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetFlowRange(intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("SeqKinject", intLo, intHi, 2)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' SeqKinject's time range, requested with 1, bounds the kinetics dissociation time.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("SeqKinject", intLo, intHi, 1)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetTimeRange("Wait", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = intHi
        End If

        'MERGED INJECTION
        klCfg = SampleConfiguration.Instance.MergedInjectionConstraints
        ' The merged injection list takes its volume range from the defined parameter named by
        ' _COMMAND_MERGEDINJECT_INJVOLUME on _COMMAND_MERGEDINJECT. It applies that range with no
        ' Washpos intersection.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_MERGEDINJECT, _COMMAND_MERGEDINJECT_INJVOLUME, intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        ' This section has no flow step, so the minimum flow read here is the stored value as
        ' configured; only the maximum volume has just been clamped.
        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' Acidification time bounds come from the PRM7 entry of the same command, read as an
        ' integer range through GetCmdIniIntRange.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_MERGEDINJECT, "PRM7", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_ACIDIFICATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_ACIDIFICATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_ACIDIFICATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_ACIDIFICATION_TIME) = intHi
        End If

        'DOUBLE MIX
        klCfg = SampleConfiguration.Instance.DoubleMixConstraints
        ' The double mix list's flow bounds come from the defined parameter named by
        ' _COMMAND_MERGEDINJECT_INJRATE on _COMMAND_DOUBLE_MIX.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_DOUBLE_MIX, _COMMAND_MERGEDINJECT_INJRATE, intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        ' Its volume bounds come from PRM7 of the double mix command and are applied directly,
        ' with no Washpos intersection.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_DOUBLE_MIX, "PRM7", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        ' Flow and volume were both clamped just above, so this contact limit is derived from
        ' adjusted values, as in the first three lists.
        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' PRM6 bounds the acidification time here, while PRM7 gave the volume. In the merged
        ' injection section, by contrast, PRM7 bounds acidification.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_DOUBLE_MIX, "PRM6", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_ACIDIFICATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_ACIDIFICATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_ACIDIFICATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_ACIDIFICATION_TIME) = intHi
        End If

        ' PRM9 bounds the double mix dissociation time; this list gets no stabilization step.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_DOUBLE_MIX, "PRM9", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        'SCREENING CONDITION
        klCfg = SampleConfiguration.Instance.ScreeningConstraints
        ' The screening list reads all its ranges from entries of _COMMAND_CLEAN_SCREEN: PRM3 for
        ' flow, PRM2 for volume, PRM4 for dissociation and PRM6 for the adaptive wash limit.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_CLEAN_SCREEN, "PRM3", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        ' PRM2's volume range is intersected with the freshly fetched Washpos range, the same way
        ' as the injection commands' ranges above.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_CLEAN_SCREEN, "PRM2", intLo, intHi)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_CLEAN_SCREEN, "PRM4", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        ' The adaptive wash limit is clamped like any other pair; only this section clamps it.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_CLEAN_SCREEN, "PRM6", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_ADAPTIVE_WASH_LIMIT)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_ADAPTIVE_WASH_LIMIT) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_ADAPTIVE_WASH_LIMIT)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_ADAPTIVE_WASH_LIMIT) = intHi
        End If

        'BINDING LEVEL SCREENING
        klCfg = SampleConfiguration.Instance.BindingLevelScreenConstraints
        ' Binding level screening mirrors the screening steps on _COMMAND_BINDING_SCREEN, with the
        ' same PRM3, PRM2 and PRM4 roles and no adaptive wash step.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BINDING_SCREEN, "PRM3", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BINDING_SCREEN, "PRM2", intLo, intHi)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BINDING_SCREEN, "PRM4", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = intHi
        End If

        'BUFFER INJECTION

        klCfg = SampleConfiguration.Instance.BufferInjectionConstraints
        ' Buffer injection reads flow from PRM5 and volume from PRM4 of _COMMAND_BUFFER_INJECTION,
        ' with the volume again limited by Washpos.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BUFFER_INJECTION, "PRM5", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_FLOW) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_FLOW)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_FLOW) = intHi
        End If

        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetVolRange("Washpos", kinject_min_vol, kinject_max_vol, 1)
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BUFFER_INJECTION, "PRM4", intLo, intHi)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME) = intHi
        End If

        ' The general contact time cap is derived from the clamped PRM5 flow and the clamped PRM4
        ' volume.
        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contact_time_limit
        End If

        ' PRM2 bounds the solution A first volume. No Washpos fetch precedes it, so the
        ' intersection reuses kinject_min_vol and kinject_max_vol as filled by the Washpos call a
        ' few steps earlier. Moving or removing that call would change this range.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BUFFER_INJECTION, "PRM2", intLo, intHi)
        If (kinject_min_vol > intLo) Then
            intLo = kinject_min_vol
        End If
        If (kinject_max_vol < intHi) Then
            intHi = kinject_max_vol
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_FIRST_VOLUME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_FIRST_VOLUME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME) = intHi
        End If
        ' The minimum flow is read again, but nothing has written it since the last read, so it
        ' holds the same value. The cap is then derived from the solution A first volume instead
        ' of the general volume, e.g. first volume 30 with flow 20 gives 1800 / 20 = 90.
        min_flow = CInt(klCfg.ItemValue(_CONSTRAINT_MIN_FLOW))
        contact_time_limit = CInt(Math.Floor((CInt(klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME)) * 60) / min_flow))
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_CONTACT_TIME)) > contact_time_limit Then
            klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_CONTACT_TIME) = contact_time_limit
        End If

        ' PRM6's range clamps the solution A second contact time directly; unlike the first
        ' contact time, it is not derived from a volume and a flow.
        Solrato.MethodRun.Model.MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange(_COMMAND_BUFFER_INJECTION, "PRM6", intLo, intHi)
        If CInt(klCfg.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_SECOND_CONTACT_TIME)) < intLo Then
            klCfg.ItemValue(_CONSTRAINT_MIN_SOLUTION_A_SECOND_CONTACT_TIME) = intLo
        End If
        If CInt(klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_SECOND_CONTACT_TIME)) > intHi Then
            klCfg.ItemValue(_CONSTRAINT_MAX_SOLUTION_A_SECOND_CONTACT_TIME) = intHi
        End If

    End Sub

End Class
