Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Util
Imports Solrato.S200.MethodRun.CommandCapture

#Region "Enumerations"

#End Region

''' <summary>
''' The Sample command
''' </summary>
Partial Public Class Sample
    Inherits BaseCommand

    'Number of Kinjects to run
    Private _numberOfKinjects As Integer


    'purpose of this command
    Private _purpose As String

    'property that defines if the stabilisation period is used or not
    Private _useStabilizationPeriod As Boolean

    'property which determines whether extra wash needs to be used
    Private _useExtraWash As Boolean

    'property which determines whether extra wash with buffer injection has to be applied
    Private _useExtraWashWithBuffer As Boolean

    'property which determines whether the adaptive wash has to be used
    Private _useAdaptiveWash As Boolean

    'property which determines whether the mix has to be used
    Private _useMix As Boolean

    'property which determines whether the dissociation time has to be used
    Private _useDissociationTime As Boolean

    'property which determines whether predip is used or not
    Private _usePredip As Boolean

    'is Mix with stabilisation period used
    Private _useMixWithStabilizationPeriod As Boolean

    'soleley needed to keep track of variables through multiple UI screens
    Private _originalVariableNames As ArrayList

    'Evaluation purpose information
    Private _evaluationPurpose As String

    'data used to optimize the MixInject solution 
    Private _duringLoad As Boolean
    ''' <summary>
    ''' Until assigned, these fields and _maxNoOfConcPerCycle hold 0, 0, Nothing and 0. A first
    ''' comparison against a GUI value therefore finds no earlier entry. They are instance
    ''' fields, so each Sample keeps its own last values.
    ''' </summary>
    Private _lastFlowRateInGUI As Integer
    Private _lastContactTimeInGUI As Integer
    Private _lastFlowPathInGUI As String
    Private _maxNoOfConcPerCycle As Integer

    'text of the last non SCK purpose , to set it back from SCK
    Private _lastNonSCKEvaluationPurpose As String

    'The name of the ligand, only used by the GUI for displaying in the Sensogram, the Sample command does not 
    'need this information to do its task, this is why this information is not stored in the instance or generated 
    ' code
    Private _ligandName As String

    ''' <summary>
    ''' Each event has its own delegate type, so a handler must match that delegate's signature.
    ''' RaiseEvent works only inside the declaring class, which here includes every partial part
    ''' of Sample.
    ''' </summary>
    Public Event NumberOfKinjectsChanged As NumberOfKinjectsChangedEventHandler
    Public Event PurposeChanged As PurposeChangedEventHandler
    Public Event EvaluationPurposeChanged As EvaluationPurposeChangedEventHandler
    ''' <summary>
    ''' This event has no Changed suffix, unlike the others. Handlers must refer to it as
    ''' SolutionName.
    ''' </summary>
    Public Event SolutionName As SolutionNameEventHandler
    Public Event AcidSolutionNameChanged As AcidSolutionNameChangedEventHandler
    Public Event NeutralizationSolutionNameChanged As NeutralizationSolutionNameChangedEventHandler
    Public Event FlowRateChanged As FlowRateChangedEventHandler
    Public Event ContactTimeChanged As ContactTimeChangedEventHandler
    Public Event DissociationTimeChanged As DissociationTimeChangedEventHandler
    Public Event UseStabilizationPeriodChanged As UseStabilizationPeriodChangedEventHandler
    Public Event StabilizationPeriodChanged As StabilizationPeriodChangedEventHandler
    Public Event UseExtraWashChanged As UseExtraWashChangedEventHandler
    Public Event ExtraWashWithChanged As ExtraWashWithChangedEventHandler
    Public Event VariableStatusChanged As VariableStatusChangedEventHandler
    Public Event PredipChanged As PredipChangedEventHandler
    Public Event UseMixChanged As UseMixChangedEventHandler
    Public Event UseAdaptiveWashChanged As UseAdaptiveWashChangedEventHandler
    Public Event UseDissociationTimeChanged As UseDissociationTimeChangedEventHandler
    Public Event MixWithSolutionChanged As MixWithSolutionChangedEventHandler
    Public Event MixWithFractionChanged As MixWithFractionChangedEventHandler
    Public Event UseMixStabilizationPeriodChanged As UseMixStabilizationPeriodChangedEventHandler
    Public Event MixStabiliationPeriodChanged As MixStabiliationPeriodChangedEventHandler
    Public Event FlowPathChanged As FlowPathChangedEventHandler
    Public Event SolutionAContactTimeChanged As SolutionAContactTimeChangedEventHandler


#Region "User options set in setup"


#End Region

#Region "Initialization of Parameters on the dynamic columns"

    ''' <summary>
    ''' Only the string values here are used outside the class. Private constants can be seen
    ''' from every partial part of Sample, so renaming a constant means changing every part.
    ''' Editing a value changes the key itself.
    ''' </summary>
    Private Const _COMMAND_USE_SINGLE_CYCLE_KINETICS_ATTRIBUTE_NAME As String = "useSingleCycleKinetics"

    Private Const _COMMAND_NUMBER_OF_KINJECTS_ATTRIBUTE_NAME As String = "numberOfKinjects"
    Private Const _COMMAND_PURPOSE_ATTRIBUTE_NAME As String = "purpose"
    Private Const _COMMAND_EVALUATION_PURPOSE_ATTRIBUTE_NAME As String = "evaluationPurpose"
    Private Const _COMMAND_USE_MIX_ATTRIBUTE_NAME As String = "useMix"
    Private Const _COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME As String = "useMixStabilizationPeriod"
    Private Const _COMMAND_USE_PREDIP_ATTRIBUTE_NAME As String = "usePredip"
    ''' <summary>
    ''' The key text is useStablizationPeriod exactly as written, not the spelling of the
    ''' constant name. The value is the key, so it stays character for character.
    ''' </summary>
    Private Const _COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME As String = "useStablizationPeriod"
    Private Const _COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME As String = "useExtraWash"
    Private Const _COMMAND_USE_EXTRA_WASH_WITH_BUFFER_ATTRIBUTE_NAME As String = "useExtraWashWithBuffer"
    Private Const _COMMAND_USE_ADAPTIVE_WASH_NAME As String = "useAdaptiveWash"


    ''' <summary>
    ''' userDefinedColumns and userDefinedColumn differ only by the final letter. Choose the
    ''' plural or the singular constant on purpose, because they are separate names.
    ''' </summary>
    Private Const _COMMAND_USER_DEFINED_COLUMNS As String = "userDefinedColumns"
    Private Const _COMMAND_USER_DEFINED_COLUMN As String = "userDefinedColumn"
    Private Const _COMMAND_USER_DEFINED_COLUMN_KEY As String = "key"
    Private Const _COMMAND_USER_DEFINED_COLUMN_VALUE As String = "value"
    ''' <summary>
    ''' This suffix is the text inside every Sample_A key below. "sample" &amp; "_SampA" &amp;
    ''' "_pos" gives "sample_SampA_pos", which is the value of _DYN_DATA_SAMPLE_A_POS. Those
    ''' keys are written out in full, so changing this constant does not change them.
    ''' </summary>
    Private Const _COMMAND_SAMPLE_A As String = "_SampA"
#End Region


#Region "Sample dynamic data"


    ''' <summary>
    ''' Every dynamic data key in this region begins with this text. Most continue with an
    ''' underscore, but sampleflow_path, samplemix_stab_time, samplemergeTotvol,
    ''' sampledblemixTotvol and sampledil_fact follow it directly, so a test for the prefix
    ''' "sample_" does not match those five keys.
    ''' </summary>
    Private Const _COMMAND_NAME As String = "sample"

    'Sample
    Private Const _DYN_DATA_SAMPLE_NAME As String = "sample_name"
    Private Const _DYN_DATA_POS As String = "sample_pos"
    Private Const _DYN_DATA_VOL As String = "sample_volume"
    Private Const _DYN_DATA_OVERFILL As String = "sample_overfill"

    'Sample_A 
    Private Const _DYN_DATA_SAMPLE_A_NAME As String = "sample_SampA_name"
    Private Const _DYN_DATA_SAMPLE_A_POS As String = "sample_SampA_pos"
    ''' <summary>
    ''' Sample A has a first volume key only. The contact time is the only value that comes as a
    ''' pre and post pair.
    ''' </summary>
    Private Const _DYN_DATA_SAMPLE_A_FIRST_VOL As String = "sample_SampA_pre_vol"
    Private Const _DYN_DATA_SAMPLE_A_OVERFILL As String = "sample_SampA_overfill"
    Private Const _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME As String = "sample_SampA_pre_contact_time"
    ''' <summary>
    ''' The pre and post contact time keys are separate literals. Replacing "pre" with "post" in
    ''' one does not give the other, so each has to be copied exactly as written.
    ''' </summary>
    Private Const _DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME As String = "sample_SampA_post_concatc_time"

    'Sample Mix
    Private Const _DYN_DATA_SAMPLE_MIX_VOL As String = "sample_sample_mix_volume"
    ''' <summary>
    ''' sample_sample_mix_volume and sample_sample_mix_overfill are different keys from
    ''' sample_mix_volume and sample_mix_overfill further down. Reading one of them does not
    ''' give the value of the other.
    ''' </summary>
    Private Const _DYN_DATA_SAMPLE_MIX_OVERFILL As String = "sample_sample_mix_overfill"


    'Acid
    Private Const _DYN_DATA_ACID_NAME As String = "sample_acid_name"
    Private Const _DYN_DATA_ACIDIFICATION_TIME As String = "sample_acid_time"
    Private Const _DYN_DATA_ACID_POS As String = "sample_acid_pos"
    Private Const _DYN_DATA_ACID_VOL As String = "sample_acid_volume"
    Private Const _DYN_DATA_ACID_OVERFILL As String = "sample_acid_overfill"

    'Neutralization
    Private Const _DYN_DATA_NEUTRALIZATION_NAME As String = "sample_neutr_name"
    Private Const _DYN_DATA_NEUTRALIZATION_POS As String = "sample_neutr_pos"
    Private Const _DYN_DATA_NEUTRALIZATION_VOL As String = "sample_neutr_volume"
    Private Const _DYN_DATA_NEUTRALIZATION_OVERFILL As String = "sample_neutr_overfill"

    'Flow
    Private Const _DYN_DATA_FLOW As String = "sample_flow"
    Private Const _DYN_DATA_FLOW_PATH As String = "sampleflow_path"

    'Purpose
    Private Const _DYN_DATA_PURPOSE As String = "sample_purpose"

    'Contact Time
    Private Const _DYN_DATA_CONTACT_TIME As String = "sample_cont_time"

    'Dissociation time
    Private Const _DYN_DATA_DISSOCIATION_TIME As String = "sample_diss"

    'Stabilization period
    Private Const _DYN_DATA_STABILIZATION_PERIOD As String = "sample_stab"
    'Extra wash 
    Private Const _DYN_DATA_EXTRA_WASH_W_SOLUTION As String = "sample_wash_sol"
    Private Const _DYN_DATA_EXTRA_WASH_POS As String = "sample_wash_pos"
    Private Const _DYN_DATA_EXTRA_WASH_VOLUME As String = "sample_extra_wash_vol"
    ''' <summary>
    ''' Case is part of this value. "Wash" is capitalised here while the other keys are lower
    ''' case after "sample_", so a case-sensitive match needs this exact casing.
    ''' </summary>
    Private Const _DYN_DATA_EXTRA_WASH_OVERFILL As String = "sample_extra_Wash_Ove"
    'RPT per cycle dissociation end time
    Private Const _DYN_DATA_RPT_DISSOCIATION_END_TIME As String = "sample_end_diss"
    ' Predip 
    Private Const _DYN_DATA_PREDIP_SOLUTION As String = "sample_predip_solution"
    Private Const _DYN_DATA_PREDIP_POSITION As String = "sample_predip_pos"
    Private Const _DYN_DATA_PREDIP_VOLUME As String = "sample_predip_vol"

    '----------------- Mix with Sample --------------------------------
    'Mix with solution
    Private Const _DYN_DATA_MIX_WITH_SOLUTION As String = "sample_mixWi_solution"

    'Mix with Fraction
    Private Const _DYN_DATA_MIX_WITH_FRACTION As String = "sample_mixWi_fraction"
    'Mix with Position
    Private Const _DYN_DATA_MIX_WITH_POS As String = "sample_mixWi_pos"
    'Mix with Volume
    Private Const _DYN_DATA_MIX_WITH_VOL As String = "sample_mixWi_volume"
    'Mix with Overfill
    Private Const _DYN_DATA_MIX_WITH_OVERFILL As String = "sample_mixWi_overfill"
    'Mix with predip Solution
    Private Const _DYN_DATA_MIX_WITH_PREDIP_SOLUTION As String = "sample_predip_mw_sol"
    'Mix with predip Position
    Private Const _DYN_DATA_MIX_WITH_PREDIP_POSITION As String = "sample_predip_mw_pos"
    'Mix with predip Volume
    Private Const _DYN_DATA_MIX_WITH_PREDIP_VOLUME As String = "sample_predip_mw_vol"

    '-------------------------- end Mix with Sample -------------------------------------

    'Mix With 
    'Mix Position
    Private Const _DYN_DATA_MIX_POS As String = "sample_mix_pos"

    'Mix Volume
    Private Const _DYN_DATA_MIX_VOL As String = "sample_mix_volume"

    'Mix Stabilization Period
    Private Const _DYN_DATA_MIX_STABILIZATION_PERIOD As String = "samplemix_stab_time"

    'Adaptive Wash
    Private Const _DYN_DATA_ADAPTIVE_WASH_POSITION As String = "sample_adap_wash_pos"
    Private Const _DYN_DATA_ADAPTIVE_WASH_VOLUME As String = "sample_adap_wash_vol"
    Private Const _DYN_DATA_ADAPTIVE_WASH_SOLUTION As String = "sample_adap_wash_sol"
    Private Const _DYN_DATA_ADAPTIVE_WASH_VALUE As String = "sample_adap_wash_val"

    'TOTAL Valume
    Private Const _DYN_DATA_TOTAL_MIX_VOL As String = "sample_totMix_vol"
    ''' <summary>
    ''' This is the third overfill key tied to mixing, next to sample_sample_mix_overfill and
    ''' sample_mix_overfill. All three are separate entries, and one never stands in for
    ''' another.
    ''' </summary>
    Private Const _DYN_DATA_MIX_VIAL_OVERFILL As String = "sample_totMix_over"
    Private Const _DYN_DATA_MIX_OVERFILL As String = "sample_mix_overfill"

    'Mix Solution
    Private Const _DYN_DATA_MIX_SOLUTION As String = "sample_mix_solution"

    'Diff Coeficient
    Private Const _DYN_DATA_DIFF_COEFICIENT As String = "sample_diff_coeficient"

    Private Const _DYN_DATA_BLANK As String = "sample_blank"

    'Merged injection 
    Private Const _DYN_DATA_MERGED_INJECTION_TOT_VOL As String = "samplemergeTotvol"

    'Double mix 
    Private Const _DYN_DATA_DOUBLE_MIX_TOT_VOL As String = "sampledblemixTotvol"

    'Predip acid
    Private Const _DYN_DATA_PREDIP_ACID_NAME As String = "sample_PredAcidName"
    Private Const _DYN_DATA_PREDIP_ACID_POS As String = "sample_PredAcidPos"
    Private Const _DYN_DATA_PREDIP_ACID_VOL As String = "sample_PredAcidVol"

    'Predip Neutralization
    Private Const _DYN_DATA_PREDIP_NEUTR_NAME As String = "sample_PredNeuName"
    Private Const _DYN_DATA_PREDIP_NEUTR_POS As String = "sample_PredNeuPos"
    Private Const _DYN_DATA_PREDIP_NEUTR_VOL As String = "sample_PredNeuVol"

    'Mw Mainly to apply the correction to the concentration 
    Private Const _DYN_DATA_MW As String = "sample_mw"

    'Concentration
    Private Const _DYN_DATA_CONC As String = "sample_conc"

    'Dilution Factor
    Private Const _DYN_DATA_DILUTIONFACTOR As String = "sampledil_fact"

    'ConcentrationB
    Private Const _DYN_DATA_CONC_B As String = "sample_concB"

    'ConcentrationA
    Private Const _DYN_DATA_CONC_A As String = "sample_concA"

    'ConcentrationBFixx
    Private Const _DYN_DATA_CONC_B_FIX As String = "sample_concBFix"

    'Conc1
    Private Const _DYN_DATA_CONC_1 As String = "sample_conc1"

    'Conc2
    Private Const _DYN_DATA_CONC_2 As String = "sample_conc2"

    'Mw1
    Private Const _DYN_DATA_MW_1 As String = "sample_mw1"

    'Mw2
    Private Const _DYN_DATA_MW_2 As String = "sample_mw2"

#End Region


#Region "text to be used by GUI"
    'different purposes
    Private Const _PURPOSE_SPEED As String = "Speed"
    Private Const _PURPOSE_QUALITY As String = "Quality"
    ''' <summary>
    ''' The text for this purpose is "Kinetics", not "SCK". Any comparison against the purpose
    ''' text, including the one that restores _lastNonSCKEvaluationPurpose, has to use this
    ''' value.
    ''' </summary>
    Private Const _PURPOSE_SCK As String = "Kinetics"
    Private Const _PURPOSE_SCREENING As String = "Screening"
    Private Const _PURPOSE_BINDING_LEVEL_SCREEN As String = "BindingLevelScreen"
    ''' <summary>
    ''' The purpose texts BindingLevelScreen and BufferInjection are not the same as the command
    ''' names BindScreInject and TempBuffInject. A purpose text cannot be used where a command
    ''' name is expected.
    ''' </summary>
    Private Const _PURPOSE_BUFFER_INJECTION As String = "BufferInjection"


#End Region

#Region "Constraints for the Sample command"

    'constraint for the flow
    Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
    ''' <summary>
    ''' Constraint keys come in min and max pairs. The exceptions are maxAcidPlusSampleVolume
    ''' and maxABASolutionInjectionVolume, which have only an upper key, so there is no lower
    ''' bound to read for them.
    ''' </summary>
    Private Const _CONSTRAINT_MAX_FLOW As String = "maxFlow"

    'constraints for the contact times
    Private Const _CONSTRAINT_MIN_CONTACT_TIME As String = "minContactTime"
    Private Const _CONSTRAINT_MAX_CONTACT_TIME As String = "maxContactTime"

    'constraints for the dissociation times
    Private Const _CONSTRAINT_MIN_DISSOCIATION_TIME As String = "minDissociationTime"
    Private Const _CONSTRAINT_MAX_DISSOCIATION_TIME As String = "maxDissociationTime"

    'constraints for the stabilisation periods
    Private Const _CONSTRAINT_MIN_STABILIZATION_PERIOD As String = "minStabilizationPeriod"
    Private Const _CONSTRAINT_MAX_STABILIZATION_PERIOD As String = "maxStabilizationPeriod"

    'constraints for the volumes
    Private Const _CONSTRAINT_MIN_VOLUME As String = "minVolume"
    Private Const _CONSTRAINT_MAX_VOLUME As String = "maxVolume"

    'constraints for the total mix volumes
    Private Const _CONSTRAINT_MIN_TOTAL_MIX_VOLUME As String = "minTotalMixVolume"
    Private Const _CONSTRAINT_MAX_TOTAL_MIX_VOLUME As String = "maxTotalMixVolume"

    'constraints for the fractions (mix)
    Private Const _CONSTRAINT_MIN_FRACTION As String = "minFraction"
    Private Const _CONSTRAINT_MAX_FRACTION As String = "maxFraction"

    'constraints for the mix with stabilisation periods
    Private Const _CONSTRAINT_MIN_MIX_STABILIZATION_PERIOD As String = "minMixStabilizationPeriod"
    Private Const _CONSTRAINT_MAX_MIX_STABILIZATION_PERIOD As String = "maxMixStabilizationPeriod"

    'constraints for the acid volumes
    Private Const _CONSTRAINT_MIN_ACID_VOLUME As String = "minAcidVolume"
    Private Const _CONSTRAINT_MAX_ACID_VOLUME As String = "maxAcidVolume"

    'constraints for the acidification time
    Private Const _CONSTRAINT_MIN_ACIDIFICATION_TIME As String = "minAcidificationTime"
    Private Const _CONSTRAINT_MAX_ACIDIFICATION_TIME As String = "maxAcidificationTime"

    'constraints for the neutralisation volumes
    Private Const _CONSTRAINT_MIN_NEUTRALIZATION_VOLUME As String = "minNeutralizationVolume"
    Private Const _CONSTRAINT_MAX_NEUTRALIZATION_VOLUME As String = "maxNeutralizationVolume"

    'constraints for the merged injection total volume 
    Private Const _CONSTRAINT_MIN_MERGEDINJECTION_TOT_VOL As String = "minMergedInjectionTotVol"
    Private Const _CONSTRAINT_MAX_MERGEDINJECTION_TOT_VOL As String = "maxMergedInjectionTotVol"

    'constraints for the double mix total volume 
    Private Const _CONSTRAINT_MIN_DOUBLEMIX_TOT_VOL As String = "minDoubleMixTotVol"
    Private Const _CONSTRAINT_MAX_DOUBLEMIX_TOT_VOL As String = "maxDoubleMixTotVol"

    'constraints for the acid plus sample volume 
    Private Const _CONSTRAINT_MAX_ACID_PLUS_SAMPLE_VOL As String = "maxAcidPlusSampleVolume"

    'constraints for the adaptive wash
    Private Const _CONSTRAINT_MIN_ADAPTIVE_WASH_LIMIT As String = "minAdaptiveWashLimit"
    ''' <summary>
    ''' The adaptive wash limits bound the value whose label, _TEXT_ADAPTIVE_WASH_VALUE, gives
    ''' the unit as RU.
    ''' </summary>
    Private Const _CONSTRAINT_MAX_ADAPTIVE_WASH_LIMIT As String = "maxAdaptiveWashLimit"

    ' solution A
    Private Const _CONSTRAINT_MIN_SOLUTION_A_FIRST_VOLUME As String = "minSolutionAFirstVolume"
    Private Const _CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME As String = "maxSolutionAFirstVolume"

    ' solution A first contact time
    Private Const _CONSTRAINT_MIN_SOLUTION_A_FIRST_CONTACT_TIME As String = "minSolutionAFirstContactTime"
    Private Const _CONSTRAINT_MAX_SOLUTION_A_FIRST_CONTACT_TIME As String = "maxSolutionAFirstContactTime"


    ' solution A second contact time
    Private Const _CONSTRAINT_MIN_SOLUTION_A_SECOND_CONTACT_TIME As String = "minSolutionASecondContactTime"
    Private Const _CONSTRAINT_MAX_SOLUTION_A_SECOND_CONTACT_TIME As String = "maxSolutionASecondContactTime"

    ' Max ABA solution injection
    Private Const _CONSTRAINT_MAX_ABA_SOLUTION_INJECTION_VOLUME As String = "maxABASolutionInjectionVolume"
#End Region

#Region "setting values for the Sample command"
    'setting for the default flow value
    Private Const _SETTINGS_FLOW As String = "defaultFlow"

    'setting for the default solution
    Private Const _SETTINGS_SOLUTION As String = "defaultSolution"

    'setting for the default acid solution
    Private Const _SETTINGS_ACID_SOLUTION As String = "defaultAcidSolution"

    'setting for the default neutralization solution
    Private Const _SETTINGS_NEUTRALIZATION_SOLUTION As String = "defaultNeutralizationSolution"

    'setting for the default contact time
    Private Const _SETTINGS_CONTACT_TIME As String = "defaultContactTime"

    'setting for the default dissociation time
    Private Const _SETTINGS_DISSOCIATION_TIME As String = "defaultDissociationTime"

    'setting for the default use stabilization period
    Private Const _SETTINGS_USE_STABILIZATION_PERIOD As String = "defaultUseStabilizationPeriod"

    'setting for the default stabilization period
    Private Const _SETTINGS_STABILIZATION_PERIOD As String = "defaultStabilizationPeriod"

    'setting for the extra wash volume
    Private Const _SETTINGS_USE_EXTRA_WASH As String = "defaultUseExtraWash"

    'setting for the extra wash solution
    Private Const _SETTINGS_EXTRA_WASH_SOLUTION As String = "defaultExtraWashSolution"

    'setting for the default molecuare weight
    Private Const _SETTINGS_MOLECULEWEIGHT As String = "defaultMoleculeWeight"

    'setting for the default concentration
    Private Const _SETTINGS_CONCENTRATION As String = "defaultConcentration"

    'setting for the default volume
    Private Const _SETTINGS_VOLUME As String = "defaultVolume"

    'setting for the default acidification time
    Private Const _SETTINGS_ACIDIFICATION_TIME As String = "defaultAcidificationTime"

    'setting for the predip usage
    Private Const _SETTINGS_PREDIP As String = "defaultUsePredip"

    'setting for the default mix with
    Private Const _SETTINGS_USE_MIX_WITH As String = "defaultUseMixWith"

    'setting for the default mix with solution
    Private Const _SETTINGS_MIX_WITH_SOLUTION As String = "defaultMixWithSolution"

    'setting for the default mix with fraction
    Private Const _SETTINGS_MIX_WITH_FRACTION As String = "defaultMixWithFraction"

    'setting for the default use mix stabilization period
    Private Const _SETTINGS_USE_MIX_STABILIZATION_PERIOD As String = "defaultUseMixStabilizationPeriod"

    'setting for the default mix stabilization period
    Private Const _SETTINGS_MIX_STABILIZATION_PERIOD As String = "defaultMixStabilizationPeriod"

    'setting for the minergedInjectionFraction
    Private Const _SETTINGS_MERGED_INJECTION_FRACTION As String = "defaultMergedInjectionFraction"

    'setting for the doubleMixFraction
    Private Const _SETTINGS_DOUBLE_MIX_FRACTION As String = "defaultDoubleMixFraction"

    'setting for the default use adaptive wash
    Private Const _SETTINGS_USE_ADAPTIVE_WASH As String = "defaultUseAdaptiveWash"

    'setting for the default adaptive wash solution
    Private Const _SETTINGS_ADAPTIVE_WASH_SOLUTION As String = "defaultAdaptiveWashSoultion"

    'setting for the default adaptive wash value
    Private Const _SETTINGS_ADAPTIVE_WASH_VALUE As String = "defaultAdaptiveWashValue"

    'setting for the default solution A
    Private Const _SETTINGS_SOLUTION_A_NAME As String = "defaultSolutionAName"

    'setting for the default solution A first contact time
    Private Const _SETTINGS_SOLUTION_A_FIRST_CONTACT_TIME As String = "defaultSolutionAFirstContactTime"

    'setting for the default solution A second contact time
    Private Const _SETTINGS_SOLUTION_A_SECOND_CONTACT_TIME As String = "defaultSolutionASecondContactTime"


#End Region

#Region "texts to be used by the GUI"
    'default text to be used if necessary
    Private Const _TEXT_SOLUTION As String = "Sample solution"
    Private Const _TEXT_ACID_SOLUTION As String = "Acid solution"
    ''' <summary>
    ''' This is the label for the acidification time. It is shown as a wait in seconds, not as a
    ''' volume.
    ''' </summary>
    Private Const _TEXT_ACIDIDIFICATION_TIME As String = "Wait after acidification (s)"
    Private Const _TEXT_NEUTRALIZATION_SOLUTION As String = "Neutralization solution"
    Private Const _TEXT_CONCENTRATION As String = "Concentration"
    Private Const _TEXT_MOLECULEWEIGHT As String = "Molecular weight"
    Private Const _TEXT_CONTACT_TIME As String = "Contact time (s)"
    Private Const _TEXT_DISSOCIATION_TIME As String = "Dissociation time (s)"
    ''' <summary>
    ''' This label contains the non-ASCII character µ. The source file must be saved in an
    ''' encoding that keeps it, or the unit shown to the user changes.
    ''' </summary>
    Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
    Private Const _TEXT_FLOW_PATH As String = "Flow path"
    Private Const _TEXT_EXTRA_WASH_SOLUTION As String = "Extra wash solution"
    Private Const _TEXT_STABILIZATION_PERIOD As String = "Stabilization period (s)"
    Private Const _TEXT_PREDIP As String = "Predip"

    'mix with controls
    Private Const _TEXT_MIX_WITH_SOLUTION As String = "Mix solution"
    Private Const _TEXT_MIX_WITH_FRACTION As String = "Mix fraction (%)"
    Private Const _TEXT_MIX_STABILIZATION_PERIOD As String = "Mix stabilization period (s)"

    'adaptive wash controls
    Private Const _TEXT_ADAPTIVE_WASH_SOLUTION As String = "Adaptive wash solution"
    Private Const _TEXT_ADAPTIVE_WASH_VALUE As String = "Adaptive wash value (RU)"

    'solution a
    Private Const _TEXT_SOLUTION_A As String = "Flanking solution (A)"
    ''' <summary>
    ''' The pre-sample and post-sample labels belong to the flanking solution A. Their settings,
    ''' constraints and verify keys all carry the first and second naming.
    ''' </summary>
    Private Const _TEXT_SOLUTION_A_FIRST_CONTACT_TIME As String = "Pre-sample contact time"
    Private Const _TEXT_SOLUTION_A_SECOND_CONTACT_TIME As String = "Post-sample contact time"

    ' Keyword patterns of the predefined evaluation columns, and the fixed sample overfill (ul).
    Private Const _UITEXT_DECIDED_BY_SAMPLE_SOLUTION As String = "Sample"
    Private Const _UITEXT_CONCB_CALIBRATION As String = "ConcB"
    Private Const _UITEXT_CONCA_VARIABLE As String = "ConcA"
    Private Const _UITEXT_CONCB_FIX As String = "ConcBFix"
    Private Const _UITEXT_CONC_1 As String = "Conc1"
    Private Const _UITEXT_CONC_2 As String = "Conc2"
    Private Const _UITEXT_MW1 As String = "MW1"
    Private Const _UITEXT_MW2 As String = "MW2"
    Private Const _DEFAULT_OVER_FILL As Integer = 20


#End Region

#Region "Predefined columns"

#Region "Predefined colums for the Kinjects"


    'The following constants define the predefined table names
    Private Const _PREDEFINED_COLUMN_KINJ1_CONCENTRATION = "concentrationKinj1"
    ''' <summary>
    ''' Predefined Kinject concentration columns exist only for Kinject 1 to 9. A Kinject index
    ''' above 9 has no column name here.
    ''' </summary>
    Private Const _PREDEFINED_COLUMN_KINJ2_CONCENTRATION = "concentrationKinj2"
    Private Const _PREDEFINED_COLUMN_KINJ3_CONCENTRATION = "concentrationKinj3"
    Private Const _PREDEFINED_COLUMN_KINJ4_CONCENTRATION = "concentrationKinj4"
    Private Const _PREDEFINED_COLUMN_KINJ5_CONCENTRATION = "concentrationKinj5"
    Private Const _PREDEFINED_COLUMN_KINJ6_CONCENTRATION = "concentrationKinj6"
    Private Const _PREDEFINED_COLUMN_KINJ7_CONCENTRATION = "concentrationKinj7"
    Private Const _PREDEFINED_COLUMN_KINJ8_CONCENTRATION = "concentrationKinj8"
    Private Const _PREDEFINED_COLUMN_KINJ9_CONCENTRATION = "concentrationKinj9"

    'Huge
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ1 = "concentration1Kinj1"
    ''' <summary>
    ''' The concentration1 and concentration2 sets use the same numbering as the single set,
    ''' with the set number placed before "Kinj". For example, concentration1Kinj3 is set 1,
    ''' Kinject 3.
    ''' </summary>
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ2 = "concentration1Kinj2"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ3 = "concentration1Kinj3"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ4 = "concentration1Kinj4"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ5 = "concentration1Kinj5"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ6 = "concentration1Kinj6"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ7 = "concentration1Kinj7"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ8 = "concentration1Kinj8"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION1_KINJ9 = "concentration1Kinj9"

    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ1 = "concentration2Kinj1"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ2 = "concentration2Kinj2"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ3 = "concentration2Kinj3"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ4 = "concentration2Kinj4"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ5 = "concentration2Kinj5"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ6 = "concentration2Kinj6"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ7 = "concentration2Kinj7"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ8 = "concentration2Kinj8"
    Private Const _PREDEFINED_COLUMN_CONCENTRATION2_KINJ9 = "concentration2Kinj9"


    'predefined columns
    Private Const _PREDEFINED_COLUMN_CONCENTRATION = "concentration"
    ''' <summary>
    ''' "concentration" is also the value of _EVALUATION_PURPOSE_CONCENTRATION. A plain string
    ''' test cannot tell a predefined column name from an evaluation purpose, so the caller must
    ''' already know which kind of value it holds.
    ''' </summary>
    Private Const _PREDEFINED_COLUMN_MOLECULAR_WEIGHT = "molecularWeight"
    Private Const _PREDEFINED_COLUMN_DILUTION_FACTOR = "dilutionFactor"

    'Concentration B (Normalization Ligand)
    Private Const _PREDEFINED_COLUMN_CONC_B = "concBCalibration"

    'Concentration A (Variable ligand)
    Private Const _PREDEFINED_COLUMN_CONC_A = "concAVariable"

    'Concentration B (Fix)
    Private Const _PREDEFINED_COLUMN_CONC_BFIX = "concBFix"

    'Conc 1 
    Private Const _PREDEFINED_COLUMN_CONC_1 = "conc1"

    'Conc 2 
    Private Const _PREDEFINED_COLUMN_CONC_2 = "conc2"

    'Mw 1
    Private Const _PREDEFINED_COLUMN_MW_1 = "mw1"

    'Mw 2
    Private Const _PREDEFINED_COLUMN_MW_2 = "mw2"

    'Diffusion coeficient
    Private Const _PREDEFINED_COLUMN_DIFF_COEFICIENT As String = "diffCoeficient"

    'Blank
    Private Const _PREDEFINED_COLUMN_BLANK As String = "blank"
#End Region

#End Region


#Region "use in General evaluation purpose"
    'Evaluation purpose information
    Private Const _EVALUATION_PURPOSE_KINETICS_AFFINITY As String = "kineticsAffinity"
    ''' <summary>
    ''' These evaluation purpose texts start with a lower-case letter, unlike the purpose texts
    ''' Speed to BufferInjection. No value appears in both sets.
    ''' </summary>
    Private Const _EVALUATION_PURPOSE_THERMODYNAMICS As String = "thermodynamics"
    Private Const _EVALUATION_PURPOSE_CONCENTRATION As String = "concentration"
    Private Const _EVALUATION_PURPOSE_AFFINITY_IN_SOLUTION As String = "affinityInSolution"
    Private Const _EVALUATION_PURPOSE_KINETICS_HETEROGENOUS As String = "kineticsHeterogenousAnalyte"
    Private Const _EVALUATION_PURPOSE_GENERAL As String = "general"

#End Region

    'text used to display whether an option is used or not
    Private Const _USED_YES As String = "Yes"
    Private Const _USED_NO As String = "No"


#Region "setup configuration secfile"
    'the section file name
    Private Const SAMPLE_CONFIGURATION_SECTION_NAME As String = "commandSample/sampleConfiguration"

#End Region

#Region "verification texts"

    ' Name of keys for resource containing Verify errors 
    Private Const _VERIFY_MESSAGE_SOLUTION As String = "InvalidSolution"
    ''' <summary>
    ''' Each value is a resource key, not the message text. Changing a value means the resource
    ''' must contain an entry with the new key.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_ACID_SOLUTION As String = "InvalidAcidSolution"
    Private Const _VERIFY_MESSAGE_ACIDIFICATION_TIME As String = "InvalidAcidificationTime"
    Private Const _VERIFY_MESSAGE_NEUTRALIZATION_SOLUTION As String = "InvalidNeutralizationSolution"
    Private Const _VERIFY_MESSAGE_MW As String = "InvalidMoleculeWeight"
    Private Const _VERIFY_MESSAGE_CONCENTRATION As String = "InvalidConcentration"
    Private Const _VERIFY_MESSAGE_DILUTION_FACTOR As String = "InvalidDilutionFactor"
    Private Const _VERIFY_MESSAGE_DIFF_COEFICIENT As String = "InvalidDiffCoeficient"
    Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
    Private Const _VERIFY_MESSAGE_CONTACT_TIME As String = "InvalidContactTime"
    Private Const _VERIFY_MESSAGE_PRE_CONTACT_TIME As String = "InvalidPreContactTime"
    Private Const _VERIFY_MESSAGE_POST_CONTACT_TIME As String = "InvalidPostContactTime"
    Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
    Private Const _VERIFY_MESSAGE_DISSOCIATION_TIME As String = "InvalidDissociationTime"
    Private Const _VERIFY_MESSAGE_EXTRAWASH_SOLUTION As String = "InvalidExtraWashSolution"
    Private Const _VERIFY_MESSAGE_STABILIZATION_PERIOD As String = "InvalidStabilizationPeriod"
    Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"

    'general verification message key and value
    Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
    ''' <summary>
    ''' ValueDefinedInCommand is a general key, kept separate from the field-specific Invalid
    ''' keys above it.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"

    'new texts for mix with sample
    Private Const _VERIFY_MESSAGE_MIX_WITH_SOLUTION As String = "InvalidMixWithSolution"
    Private Const _VERIFY_MESSAGE_MIX_WITH_FRACTION As String = "InvalidMixWithFraction"
    Private Const _VERIFY_MESSAGE_MIX_VOLUME As String = "InvalidMixVolume"
    Private Const _VERIFY_MESSAGE_MIX_WITH_VOLUME As String = "InvalidMixWithVolume"
    'Update from sampleDosq.inc 3.2.1.x
    Private Const _VERIFY_MESSAGE_SOLUTION_VOLUME As String = "InvalidSolutionVolume"


    'message used if userdefined column is not of the expected type
    Private Const _VERIFY_MESSAGE_USER_DEFINED_COLUMN As String = "InvalidUserDefinedColumn"

    ''' <summary>
    ''' This key is separate from InvalidStabilizationPeriod. The mix stabilization period and
    ''' the plain stabilization period are reported under different keys.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_MIX_STABILIZATION_PERIOD As String = "InvalidMixStabilizationPeriod"
    'Message used if the contact time is too small while using a fixed flow rate 
    Private Const _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW As String = "InvalidVolumeWithFixedFlowRate"
    'message used when the contact time is out of range
    Private Const _VERIFY_MESSAGE_CONTACT_TIME_RANGE As String = "ContactTimeRange"

    'message used when SPR optic is used 
    Private Const _VERIFY_MESSAGE_ENSURE_DETECTION_MULTI As String = "InvalidDetection"

    'message used when the predefined column Total injection volume is not defined
    Private Const _VERIFY_MESSAGE_MERGED_INJECTION_TOTVOL As String = "InvalidMergedInjectionTotVol"

    'message used when the predefined column Total volume is not defined
    Private Const _VERIFY_MESSAGE_DOUBLE_MIX_TOTVOL As String = "InvalidDoubleMixTotVol"

    'Message used if the neutralization volume is incompatible with a mixing step 
    Private Const _VERIFY_MESSAGE_NEUTRALIZATION_VOL As String = "InvalidNeutralizationVol"

    'Message used if the neutralization volume is incompatible with a fixed flow rate 
    Private Const _VERIFY_MESSAGE_NEUTRALIZATION_VOL_WITH_FIXED_FLOW As String = "InvalidNeutralizationVolWithFixedFlowRate"

    'Message used if the acid plus sample volume is invalid 
    Private Const _VERIFY_MESSAGE_ACID_PLUS_SAMPLE_VOL As String = "InvalidAcidPlusSampleVol"

    'message used when the adaptive wash solution is incompatible
    Private Const _VERIFY_MESSAGE_ADAPTIVE_WASH_SOLUTION As String = "InvalidAdaptiveWashSolution"
    'message used when the adaptive wash value is incompatible
    Private Const _VERIFY_MESSAGE_ADAPTIVE_WASH_VALUE As String = "InvalidAdaptiveWashValue"

    'messages used for solution A
    Private Const _VERIFY_MESSAGE_SOLUTION_A As String = "InvalidSolutionA"
    'verify message used when solutionA first contact time is out of range
    Private Const _VERIFY_MESSAGE_SOLUTION_A_FIRST_CONTCT_TIME As String = "InvalidSolutionAFirstContactTimeRange"
    'verify message used when solutionA second contact time is out of range
    Private Const _VERIFY_MESSAGE_SOLUTION_A_SECOND_CONTCT_TIME As String = "InvalidSolutionASecondContactTimeRange"
    ''' <summary>
    ''' The solution A first volume and the total ABA volume each have their own key. The
    ''' constraint for the ABA volume has only an upper value, maxABASolutionInjectionVolume.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_SOLUTION_A_FIRST_VOLUME As String = "InvalidSolutionAFirstVolume"
    Private Const _VERIFY_MESSAGE_TOTAL_ABA_VOLUME As String = "InvalidTotalABAVolume"
    Private Const _VERIFY_MESSAGE_MAX_TOTAL_CONTACT_TIME As String = "InvalidMaxTotalContactTime"

#End Region

#Region "usesDetectionType 3.0"
    ''' <summary>
    ''' SINGLE, DUAL and MULTI are upper case. A case-sensitive comparison needs them exactly in
    ''' this form.
    ''' </summary>
    Private Const _DETECTION_SINGLE As String = "SINGLE"
    Private Const _DETECTION_DUAL As String = "DUAL"
    Private Const _DETECTION_MULTI As String = "MULTI"
#End Region

#Region "Dual use flowPathType 3.1.11"
    ''' <summary>
    ''' BOTH is its own value. It is not FIRST and SECOND joined into one string.
    ''' </summary>
    Private Const _FLOWPATH_DUAL_FIRST As String = "FIRST"
    Private Const _FLOWPATH_DUAL_SECOND As String = "SECOND"
    Private Const _FLOWPATH_DUAL_BOTH As String = "BOTH"
#End Region


    ''' <summary>
    ''' This path is one string of four comma-separated numbers with no spaces. "1, 2, 3, 4" or
    ''' "1,2,3" is a different value and does not equal it.
    ''' </summary>
    Private Const _FLOWPATH_MERGED_INJECTION As String = "1,2,3,4"

#Region "Texts for the Summary"
    'The following constants are used to display the summary
    ' The text to be displayed for items that can vary by cycle
    Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"

    'This text is used to concatenate all dynamic information into one text by dynamic info property
    Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "

#End Region

#Region "Mergedinject command"

    ''' <summary>
    ''' The command names MIXINJ and DOUBLEMIX are upper case, while the parameter names
    ''' InjVolume, InjRate and MixProportion are mixed case. Each keeps the case written here.
    ''' </summary>
    Private Const _COMMAND_MERGEDINJECT As String = "MIXINJ"

    'command
    Private Const _COMMAND_DOUBLE_MIX As String = "DOUBLEMIX"

    Private Const _COMMAND_MERGEDINJECT_INJVOLUME As String = "InjVolume"
    Private Const _COMMAND_MERGEDINJECT_INJRATE As String = "InjRate"
    ''' <summary>
    ''' The constant is named for the fraction, but its value is MixProportion. The value, not
    ''' the constant name, is the parameter text.
    ''' </summary>
    Private Const _COMMAND_MERGEDINJECT_FRACTION As String = "MixProportion"


#End Region

#Region "Special commands (CleanInject CleanScreen)"

    ' Clean screen 
    Private Const _COMMAND_CLEAN_SCREEN As String = "AdaptInject"

    ' Binding screen 
    Private Const _COMMAND_BINDING_SCREEN As String = "BindScreInject"

    ' Buffer injection
    Private Const _COMMAND_BUFFER_INJECTION As String = "TempBuffInject"
#End Region

    'Specifiies how much of the injected mixing sample is left in the vial because of the dead volumes
    Private Const _GUESSED_DEADVOLUME_IN_MIX_VIAL As Integer = 20

End Class
