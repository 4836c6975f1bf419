' Holds the per-instance state and the fixed key strings for a command type derived from
' BaseCommand, whose command-name constant is "other". Boolean fields record which optional stages
' are switched on. String constants supply the attribute names, dynamic-data keys, settings keys,
' constraint keys, verification message keys, summary labels and instrument command words that the
' class uses to persist, check and describe the command. A DetectionAdapter is held WithEvents so
' its events can be handled here, and a set of public events lets listeners react when
' user-editable values change. Each constant is matched by its exact text, so editing a value
' changes which key is written or looked up.
Imports Solrato.MethodEditor.UI
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Model.Interfaces
Imports Solrato.MethodRun.Util
Imports System.Resources

Imports Solrato.MethodEditor

Partial Public Class Other
	Inherits BaseCommand

       ''' <summary>
       ''' The _PURPOSE_ constants further down give the three purpose strings this class names:
       ''' Speed, Quality and CoInject.
       ''' </summary>
       Private _purpose As String
       ''' <summary>
       ''' One on/off flag per optional stage; most of these flags have a matching persisted
       ''' attribute name among the constants below.
       ''' </summary>
       Private _useStabilizationPeriod As Boolean
	Private _useExtraWash As Boolean
	Private _useMix As Boolean
	Private _useDissociationTime As Boolean
       ''' <summary>
       ''' _usePredip and _usePredip2 pair with the two sets of predip dynamic-data keys, the second
       ''' set carrying the "_2" suffix, and with the separate defaultUsePredip and
       ''' defaultUsePredip2 settings.
       ''' </summary>
       Private _usePredip As Boolean
       Private _usePredip2 As Boolean
       ''' <summary>
       ''' Pairs with the useMixStabilizationPeriod attribute and with the mix stabilization
       ''' constraint and setting keys, separate from the plain stabilization period.
       ''' </summary>
       Private _useMixWithStabilizationPeriod As Boolean

       ''' <summary>
       ''' An untyped ArrayList, so every element comes back as Object and must be cast when read.
       ''' </summary>
       Private _originalVariableNames As ArrayList

       'NOTE: 
       'This flag serves the the updated summary flow.  In particular, if the command is being added
       'or loaded from a file the method validation isn't yet in effect (i.e. volumes may have been
       'modified but haven't been validated yet.)  There are situations in which you then could get
       'shortVolume situations that would generally be ok if all of the information was present to 
       'make that decision.  We'll prevent the summary from being done at these soon-to-be valid 
       'operations.

       Private _duringLoad As Boolean

       ''' <summary>
       ''' Declared WithEvents so Handles clauses in this class can subscribe to the adapter's
       ''' events; assigning another adapter moves the subscription to it, and assigning Nothing
       ''' drops it.
       ''' </summary>
       Private WithEvents _detectionAdapter As DetectionAdapter

#Region " Constants "


       'Other constants
       Private Const _COMMAND_PURPOSE_ATTRIBUTE_NAME As String = "purpose"
       ''' <summary>
       ''' Attribute names for the persisted flags: useMix, useMixStabilizationPeriod,
       ''' useStablizationPeriod, useExtraWash, usePredip and usePredip2 map to the matching Boolean
       ''' fields above.
       ''' </summary>
       Private Const _COMMAND_USE_MIX_ATTRBUTE_NAME As String = "useMix"
       Private Const _COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME = "useMixStabilizationPeriod"
       ''' <summary>
       ''' The stored text differs from the constant's own name in spelling; the attribute is read
       ''' and written under exactly this string, so any edit changes the stored name.
       ''' </summary>
       Private Const _COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME As String = "useStablizationPeriod"
       Private Const _COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME As String = "useExtraWash"
       Private Const _COMMAND_USE_PREDIP_ATTRIBUTE_NAME As String = "usePredip"
       Private Const _COMMAND_USE_PREDIP2_ATTRIBUTE_NAME As String = "usePredip2"
       ''' <summary>
       ''' Command name used to identify this command type.
       ''' </summary>
       Private Const _COMMAND_NAME As String = "other"

       'Dynamic data string constants
       Private Const _DYN_DATA_SOLUTION_NAME As String = "other_name" 'Note: dynamic vial names in method using "other_name__name" where the "name" can be any alpha string
       ''' <summary>
       ''' Position, volume and overfill keys for the first solution; these are per-variable keys,
       ''' unlike the vial-name prefix described above.
       ''' </summary>
       Private Const _DYN_DATA_POS As String = "other_pos" 'Used for individual method variables
       Private Const _DYN_DATA_VOL As String = "other_volume" 'Used for individual method variables
       Private Const _DYN_DATA_OVERFILL As String = "other_overfill" 'Used for individual method variables

       ''' <summary>
       ''' Second solution set, mirroring the first with a "2" suffix on each key, so both solutions
       ''' are tracked independently.
       ''' </summary>
       Private Const _DYN_DATA_SOLUTION_NAME2 As String = "other_name2" 'Note: dynamic vial names in method using "other_name__name" where the "name" can be any alpha string
       Private Const _DYN_DATA_POS2 As String = "other_pos2" 'Used for individual method variables
       Private Const _DYN_DATA_VOL2 As String = "other_volume2" 'Used for individual method variables
       Private Const _DYN_DATA_OVERFILL2 As String = "other_overfill2" 'Used for individual method variables

       ''' <summary>
       ''' The flow-path key is written "otherflow_path" with no underscore after "other", unlike
       ''' most neighbouring keys, so it must be used exactly as spelled.
       ''' </summary>
       Private Const _DYN_DATA_FLOW As String = "other_flow"
       Private Const _DYN_DATA_FLOW_PATH As String = "otherflow_path"
       Private Const _DYN_DATA_PURPOSE As String = "other_purpose"
       ''' <summary>
       ''' Two contact-time keys, each with its own min/max constraint pair and default setting
       ''' further down.
       ''' </summary>
       Private Const _DYN_DATA_CONTACT_TIME As String = "other_cont_time"
       Private Const _DYN_DATA_CONTACT_TIME2 As String = "other_cont_time2"
       Private Const _DYN_DATA_DISSOCIATION_TIME As String = "other_diss"
       ''' <summary>
       ''' Stabilization period key, distinct from the mix stabilization period key
       ''' "othermix_stab_time".
       ''' </summary>
       Private Const _DYN_DATA_STABILIZATION_PERIOD As String = "other_stab"
       ''' <summary>
       ''' Extra wash keys: solution, position, volume and overfill, the same four-part shape as the
       ''' main solution keys.
       ''' </summary>
       Private Const _DYN_DATA_EXTRA_WASH_W_SOLUTION As String = "other_wash_sol"
       Private Const _DYN_DATA_EXTRA_WASH_POS As String = "other_wash_pos"
       Private Const _DYN_DATA_EXTRA_WASH_VOLUME As String = "other_extra_wash_vol"
       Private Const _DYN_DATA_EXTRA_WASH_OVERFILL As String = "other_extra_Wash_Ove"
       ''' <summary>
       ''' End-time keys for dissociation and co-injection.
       ''' </summary>
       Private Const _DYN_DATA_RPT_DISSOCIATION_END_TIME As String = "other_end_diss"
       Private Const _DYN_DATA_RPT_COINJECT_END_TIME As String = "other_coinject_end"
       ''' <summary>
       ''' First predip set: solution, position and volume, with no overfill key, unlike the main
       ''' solution sets.
       ''' </summary>
       Private Const _DYN_DATA_PREDIP_SOLUTION As String = "other_predip_soln" 'Used for individual method variables
       Private Const _DYN_DATA_PREDIP_POSITION As String = "other_predip_pos" 'Used for individual method variables
       Private Const _DYN_DATA_PREDIP_VOLUME As String = "other_predip_vol" 'Used for individual method variables

       ''' <summary>
       ''' Second predip set, same three parts with a "2" suffix.
       ''' </summary>
       Private Const _DYN_DATA_PREDIP_SOLUTION_2 As String = "other_predip_soln2" 'Used for individual method variables
       Private Const _DYN_DATA_PREDIP_POSITION_2 As String = "other_predip_pos2" 'Used for individual method variables
       Private Const _DYN_DATA_PREDIP_VOLUME_2 As String = "other_predip_vol2" 'Used for individual method variables

       ''' <summary>
       ''' Mix-with keys cover a solution and fraction, a predip of the mix solution (solution,
       ''' position, volume), and the mix solution's own position, volume and overfill.
       ''' </summary>
       Private Const _DYN_DATA_MIX_WITH_SOLUTION As String = "other_mixWi_solution"
       Private Const _DYN_DATA_MIX_WITH_FRACTION As String = "other_mixWi_fraction"
       Private Const _DYN_DATA_MIX_WITH_PREDIP_SOLUTION As String = "other_predip_mw_sol"
       Private Const _DYN_DATA_MIX_WITH_PREDIP_POSITION As String = "other_predip_mw_pos"
       Private Const _DYN_DATA_MIX_WITH_PREDIP_VOLUME As String = "other_predip_mw_vol"
       Private Const _DYN_DATA_MIX_WITH_POS As String = "other_mixWi_pos"
       Private Const _DYN_DATA_MIX_WITH_VOL As String = "other_mixWi_volume"
       Private Const _DYN_DATA_MIX_WITH_OVERFILL As String = "other_mixWi_overfill"
       ''' <summary>
       ''' Keys for the mix itself: position, volume, stabilization time, overfill and solution,
       ''' plus total mix volume and mix vial overfill.
       ''' </summary>
       Private Const _DYN_DATA_MIX_POS As String = "other_mix_pos"
       Private Const _DYN_DATA_MIX_VOL As String = "other_mix_volume"
       Private Const _DYN_DATA_MIX_STABILIZATION_PERIOD As String = "othermix_stab_time"
       Private Const _DYN_DATA_MIX_OVERFILL As String = "other_mix_overfill"
       Private Const _DYN_DATA_MIX_SOLUTION As String = "othermix_solution"
       Private Const _DYN_DATA_TOTAL_MIX_VOL As String = "other_totMix_vol"
       Private Const _DYN_DATA_MIX_VIAL_OVERFILL As String = "other_totMix_over"

       ''' <summary>
       ''' Three keys parallel to the three predefined column names below: molecular weight,
       ''' concentration and dilution factor.
       ''' </summary>
       Private Const _DYN_DATA_MW As String = "other_mw"
       Private Const _DYN_DATA_CONC As String = "other_conc"
       Private Const _DYN_DATA_DILUTIONFACTOR As String = "otherdil_fact"

       'Purposes
       Private Const _PURPOSE_SPEED As String = "Speed"
       ''' <summary>
       ''' Purpose strings; a purpose value is compared against these exact texts.
       ''' </summary>
       Private Const _PURPOSE_QUALITY As String = "Quality"
       Private Const _PURPOSE_COINJECT As String = "CoInject"

       'Commands
       Private Const _COMMAND_WAIT As String = "WAIT"
       ''' <summary>
       ''' Instrument command words, written as shown; TTMIX comes with the two mode words Ratio and
       ''' Volume.
       ''' </summary>
       Private Const _COMMAND_WASHPOS As String = "WASHPOS"
       Private Const _COMMAND_COWASHPOS As String = "COWASHPOS"
       Private Const _COMMAND_QUALITY As String = "KINJECT"
       Private Const _COMMAND_SPEED As String = "INJECT"
       Private Const _COMMAND_MIX As String = "TTMIX"
       Private Const _COMMAND_MIX_RATIO As String = "Ratio"
       Private Const _COMMAND_MIX_VOLUME As String = "Volume"
       Private Const _COMMAND_COINJECT As String = "COINJECT"

       'Constraint constants
       Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
       Private Const _CONSTRAINT_MAX_FLOW As String = "maxFlow"
       Private Const _CONSTRAINT_MIN_CONTACT_TIME As String = "minContactTime"
       Private Const _CONSTRAINT_MAX_CONTACT_TIME As String = "maxContactTime"
       Private Const _CONSTRAINT_MIN_CONTACT_TIME2 As String = "minContactTime2"
       Private Const _CONSTRAINT_MAX_CONTACT_TIME2 As String = "maxContactTime2"
       Private Const _CONSTRAINT_MIN_DISSOCIATION_TIME As String = "minDissociationTime"
       Private Const _CONSTRAINT_MAX_DISSOCIATION_TIME As String = "maxDissociationTime"
       Private Const _CONSTRAINT_MIN_STABILIZATION_PERIOD As String = "minStabilizationPeriod"
       Private Const _CONSTRAINT_MAX_STABILIZATION_PERIOD As String = "maxStabilizationPeriod"
       Private Const _CONSTRAINT_MIN_VOLUME As String = "minVolume"
       Private Const _CONSTRAINT_MAX_VOLUME As String = "maxVolume"


       
       ''' <summary>
       ''' Separate bounds for the second volume and for the total mix volume.
       ''' </summary>
       Private Const _CONSTRAINT_MIN_VOLUME2 As String = "minVolume2"
       Private Const _CONSTRAINT_MAX_VOLUME2 As String = "maxVolume2"
       Private Const _CONSTRAINT_MIN_TOTAL_MIX_VOLUME As String = "minTotalMixVolume"
       Private Const _CONSTRAINT_MAX_TOTAL_MIX_VOLUME As String = "maxTotalMixVolume"



       ''' <summary>
       ''' Bounds for the mix fraction and for the mix stabilization period.
       ''' </summary>
       Private Const _CONSTRAINT_MIN_FRACTION As String = "minFraction"
       Private Const _CONSTRAINT_MAX_FRACTION As String = "maxFraction"
       Private Const _CONSTRAINT_MIN_MIX_STABILIZATION_PERIOD As String = "minMixStabilizationPeriod"
       Private Const _CONSTRAINT_MAX_MIX_STABILIZATION_PERIOD As String = "maxMixStabilizationPeriod"

       'SETTINGS CONSTANTS
       Private Const _SETTING_SOLUTION As String = "defaultSolution"
       Private Const _SETTING_SOLUTION2 As String = "defaultSolution2"
       Private Const _SETTINGS_FLOW As String = "defaultFlow"
       Private Const _SETTINGS_CONTACT_TIME As String = "defaultContactTime"
       Private Const _SETTINGS_CONTACT_TIME2 As String = "defaultContactTime2"
       Private Const _SETTINGS_DISSOCIATION_TIME As String = "defaultDissociationTime"
       Private Const _SETTINGS_USE_STABILIZATION_PERIOD As String = "defaultUseStabilizationPeriod"
       Private Const _SETTINGS_STABILIZATION_PERIOD As String = "defaultStabilizationPeriod"
       Private Const _SETTINGS_USE_EXTRA_WASH As String = "defaultUseExtraWash"
       Private Const _SETTINGS_EXTRA_WASH_SOLUTION As String = "defaultExtraWashSolution"
       Private Const _SETTINGS_VOLUME As String = "defaultVolume"
       Private Const _SETTINGS_PREDIP As String = "defaultUsePredip"
       Private Const _SETTINGS_PREDIP2 As String = "defaultUsePredip2"
       Private Const _SETTINGS_USE_MIX_WITH As String = "defaultUseMixWith"
       Private Const _SETTINGS_MIX_WITH_SOLUTION As String = "defaultMixWithSolution"
       Private Const _SETTINGS_MIX_WITH_FRACTION As String = "defaultMixWithFraction"
       Private Const _SETTINGS_USE_MIX_STABILIZATION_PERIOD As String = "defaultUseMixStabilizationPeriod"
       Private Const _SETTINGS_MIX_STABILIZATION_PERIOD As String = "defaultMixStabilizationPeriod"

       'Descriptions 
       Private Const _TEXT_SOLUTION As String = "Solution"
       ''' <summary>
       ''' Label text carries its unit in parentheses; here contact time is in seconds.
       ''' </summary>
       Private Const _TEXT_CONTACT_TIME As String = "Contact time (s)"


       'Summary Text
       Private Const _TEXT_SOLUTION_2 As String = "Solution 2"
       Private Const _TEXT_CONTACT_TIME_2 As String = "Contact time 2 (s)"
       Private Const _TEXT_DISSOCIATION_TIME As String = "Dissociation time (s)"
       Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
       Private Const _TEXT_FLOW_PATH As String = "Flow path"
       Private Const _TEXT_EXTRA_WASH_SOLUTION As String = "Extra wash solution"
       Private Const _TEXT_STABILIZATION_PERIOD As String = "Stabilization period (s)"
       Private Const _TEXT_PREDIP As String = "Predip"
       Private Const _TEXT_MIX_WITH_SOLUTION As String = "Mix solution"
       Private Const _TEXT_MIX_WITH_FRACTION As String = "Mix fraction (%)"
       Private Const _TEXT_MIX_STABILIZATION_PERIOD As String = "Mix stabilization period (s)"
       Private Const _TEXT_MIX_INJECT_FRACTION As String = "Fraction (%)"

       'Predefined Columns
       Private Const _PREDEFINED_COLUMN_CONCENTRATION As String = "concentration"
       Private Const _PREDEFINED_COLUMN_MOLECULAR_WEIGHT As String = "molecularWeight"
       Private Const _PREDEFINED_COLUMN_DILUTION_FACTOR As String = "dilutionFactor"

       'named identifiers used in data entry grid
	Private Const _USED_YES As String = "Yes"
	Private Const _USED_NO As String = "No"

	'configuration section name
       Private Const OTHER_CONFIGURATION_SECTION_NAME As String = "commandOther/otherConfiguration"

#Region "Verify Message Constants"

       'configuration section name
       Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
       ''' <summary>
       ''' Unlike the other message keys, this one starts "ValueDefinedInCommand" rather than
       ''' "Invalid".
       ''' </summary>
       Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
       ''' <summary>
       ''' One message key for each checked value, including both solutions, both contact times and
       ''' both volumes.
       ''' </summary>
       Private Const _VERIFY_MESSAGE_SOLUTION As String = "InvalidSolution"
       Private Const _VERIFY_MESSAGE_SOLUTION2 As String = "InvalidSolution2"
       Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
       Private Const _VERIFY_MESSAGE_CONTACT_TIME As String = "InvalidContactTime"
       Private Const _VERIFY_MESSAGE_CONTACT_TIME2 As String = "InvalidContactTime2"
       Private Const _VERIFY_MESSAGE_VOLUME As String = "InvalidVolume"
       Private Const _VERIFY_MESSAGE_VOLUME2 As String = "InvalidVolume2"
       Private Const _VERIFY_MESSAGE_DISSOCIATION_TIME As String = "InvalidDissociationTime"
       Private Const _VERIFY_MESSAGE_EXTRAWASH_SOLUTION As String = "InvalidExtraWashSolution"
       Private Const _VERIFY_MESSAGE_STABILZATION_PERIOD As String = "InvalidStabilizationPeriod"
       Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"
       Private Const _VERIFY_MESSAGE_MIX_WITH_SOLUTION As String = "InvalidMixWithSolution"
       Private Const _VERIFY_MESSAGE_MIX_WITH_FRACTION As String = "InvalidMixWithFraction"
       Private Const _VERIFY_MESSAGE_MIX_VOLUME As String = "InvalidMixVolume"

       ''' <summary>
       ''' Mix-with volume and solution volume each have their own message key, apart from the
       ''' general mix volume one.
       ''' </summary>
       Private Const _VERIFY_MESSAGE_MIX_WITH_VOLUME As String = "InvalidMixWithVolume"
       Private Const _VERIFY_MESSAGE_SOLUTION_VOLUME As String = "InvalidSolutionVolume"

       Private Const _VERIFY_MESSAGE_MIX_STABILIZATION_PERIOD As String = "InvalidMixStabilizationPeriod"

#End Region

#Region "Detection constants"

       ''' <summary>
       ''' Detection modes: single, dual and multi.
       ''' </summary>
       Private Const _DETECTION_SINGLE As String = "SINGLE"
       Private Const _DETECTION_DUAL As String = "DUAL"
       Private Const _DETECTION_MULTI As String = "MULTI"

       ''' <summary>
       ''' Flow-path choices named for the dual case: first, second or both.
       ''' </summary>
       Private Const _FLOWPATH_DUAL_FIRST As String = "FIRST"
       Private Const _FLOWPATH_DUAL_SECOND As String = "SECOND"
       Private Const _FLOWPATH_DUAL_BOTH As String = "BOTH"

#End Region ' "Detection constants"

       ''' <summary>
       ''' Summary text shown in place of a value, and the separator placed between summary items.
       ''' </summary>
       Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"
       Private Const _TEXT_SUMMARY_SEPARATOR As String = ", "

       ' Variables user can change
       Public Event PurposeChanged As PurposeChangedEventHandler
       Public Event FlowRateChanged As FlowRateChangedEventHandler
       Public Event ContactTimeChanged As ContactTimeChangedEventHandler
       Public Event DissociationTimeChanged As DissociationTimeChangedEventHandler
       Public Event UseStabilizationPeriodChanged As UseStabilizationPeriodChangedEventHandler
       Public Event StabilizationPeriodChanged As StabilizationPeriodChangedEventHandler
       Public Event UseExtraWashChanged As UseExtraWashChangedEventHandler
       Public Event ExtraWashWithChanged As ExtraWashWithChangedEventHandler
       ''' <summary>
       ''' VariableStatusChanged is not tied to a single value, unlike its neighbours.
       ''' </summary>
       Public Event VariableStatusChanged As VariableStatusChangedEventHandler
       Public Event PredipChanged As PredipChangedEventHandler
       ''' <summary>
       ''' The lowercase "u" in useMixChanged has no effect on lookup, because Visual Basic names
       ''' are not case-sensitive.
       ''' </summary>
       Public Event useMixChanged As useMixChangedEventHandler

#End Region ' Constants


End Class
