' Part of the Sample command class: it declares enumerations that number column and field kinds,
' parameterless delegate types for change events, and helpers that classify column names and
' resolve per-row values. IsIncludedInPredefinedColumns and IsIncludedInOriginalVariables both
' match names case-insensitively, and the second depends on _originalVariableNames having been
' filled by CreateOriginalVariablesList. The Get…Value helpers look up a FieldData by its
' dynamic-data key and read the supplied KeyValueList only when that field is marked variable;
' otherwise they return the command's fixed property. Base-class change notifications are
' re-raised as VariableStatusChanged, and detection changes trigger EnsureValidFlowPath.
#Region "Imports"

Imports Solrato.MethodRun.Util

Imports Solrato.DetectionInfrastructure.DynamicData
Imports Solrato.DetectionInfrastructure.DetectionManagement

Imports Solrato.MethodRun.Model

#End Region

Partial Public Class Sample
  Inherits BaseCommand


#Region "Declarations"

  ' Setting Types
  Enum PreDefinedColumnType
    ''' <summary>
    ''' Members take implicit values in declaration order, so concentration is 0, concentrationKinj1
    ''' is 10, concentrationKinj9 is 18 and blank is 20.
    ''' </summary>
    concentration
    molecularWeight
    dilutionFactor
    concBCalibration
    concAVariable
    concBFix
    conc1
    conc2
    mw1
    mw2
    concentrationKinj1
    concentrationKinj2
    concentrationKinj3
    concentrationKinj4
    concentrationKinj5
    concentrationKinj6
    concentrationKinj7
    concentrationKinj8
    concentrationKinj9
    diffCoeficient
    blank
  End Enum

  ''' <summary>
  ''' Values run implicitly from 0, so Solution is 0, FlowRate is 1, DiffCoeficient is 9 and
  ''' ConcentrationKinj1 to ConcentrationKinj9 are 10 to 18.
  ''' </summary>
  Enum FieldDataType

    Solution
    FlowRate
    ContactTime
    DissociationTime
    ExtraWashWith
    StabilizationPeriod
    Concentration
    DilutionFactor
    MolecularWeight
    DiffCoeficient
    ConcentrationKinj1
    ConcentrationKinj2
    ConcentrationKinj3
    ConcentrationKinj4
    ConcentrationKinj5
    ConcentrationKinj6
    ConcentrationKinj7
    ConcentrationKinj8
    ConcentrationKinj9
    ''' <summary>
    ''' The explicit 25 leaves 19 to 24 unassigned, and the following members count on from it, so
    ''' AcidSolutionName is 26 and MixWithSolution is 29.
    ''' </summary>
    Blank = 25
    AcidSolutionName
    NeutralizationSolutionName
    WaitAfterAcidificationTime
    MixWithSolution
    ''' <summary>
    ''' 30 equals what implicit numbering already gives here, but being explicit it stays 30 even if
    ''' members are inserted above it.
    ''' </summary>
    AdaptiveWashSolution = 30
    AdaptiveWashValue
    ''' <summary>
    ''' 32 also follows AdaptiveWashValue's 31, and the two contact-time members become 33 and 34.
    ''' </summary>
    SolutionA = 32
    SolutionAFirstContactTime
    SolutionASecondContactTime

  End Enum

#End Region '// Region Declarations

#Region " Events "

  ''' <summary>
  ''' Every delegate here takes no arguments, so a handler learns only that something changed and
  ''' must read the current values from the Sample instance itself.
  ''' </summary>
  Public Delegate Sub SolutionNameEventHandler()
  Public Delegate Sub FlowPathChangedEventHandler()
  Public Delegate Sub FlowRateChangedEventHandler()
  Public Delegate Sub ContactTimeChangedEventHandler()
  Public Delegate Sub SolutionAContactTimeChangedEventHandler()
  Public Delegate Sub DissociationTimeChangedEventHandler()
  Public Delegate Sub UseDissociationTimeChangedEventHandler()
  Public Delegate Sub StabilizationPeriodChangedEventHandler()
  Public Delegate Sub MixStabiliationPeriodChangedEventHandler()
  Public Delegate Sub UseExtraWashChangedEventHandler()
  Public Delegate Sub ExtraWashWithChangedEventHandler()
  Public Delegate Sub PredipChangedEventHandler()
  Public Delegate Sub NumberOfKinjectsChangedEventHandler()
  Public Delegate Sub MixWithSolutionChangedEventHandler()
  Public Delegate Sub MixWithFractionChangedEventHandler()
  Public Delegate Sub EvaluationPurposeChangedEventHandler()
  Public Delegate Sub PurposeChangedEventHandler()
  Public Delegate Sub AcidSolutionNameChangedEventHandler()
  Public Delegate Sub NeutralizationSolutionNameChangedEventHandler()
  Public Delegate Sub UseMixChangedEventHandler()
  Public Delegate Sub UseMixStabilizationPeriodChangedEventHandler()
  Public Delegate Sub UseStabilizationPeriodChangedEventHandler()
  Public Delegate Sub UseAdaptiveWashChangedEventHandler()
  Public Delegate Sub VariableStatusChangedEventHandler()

#End Region '// Region events

#Region "Methods"

  ''' <summary>
  ''' Walks the configured predefined columns and compares each entry's Value text ordinally,
  ''' ignoring case, returning at the first match; for example "Concentration" matches an entry
  ''' "concentration".
  ''' </summary>
  Private Function IsIncludedInPredefinedColumns(ByVal columnName As String) As Boolean
    For i As Integer = 0 To SampleConfiguration.Instance.PredefinedColumns.Count - 1
      If (String.Compare(SampleConfiguration.Instance.PredefinedColumns(i).Value.ToString, columnName, StringComparison.OrdinalIgnoreCase) = 0) Then
        Return True
      End If
    Next

    ' "SAMPLE" counts as predefined in any casing, even when the configured list is empty; this
    ' check uses invariant-culture, case-insensitive comparison rather than the ordinal mode
    ' above.
    If (String.Compare(columnName, "SAMPLE", True, Globalization.CultureInfo.InvariantCulture) = 0) Then
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Linear, case-insensitive ordinal search of _originalVariableNames, which
  ''' CreateOriginalVariablesList fills; returns False when no entry matches.
  ''' </summary>
  Private Function IsIncludedInOriginalVariables(ByVal columnName As String) As Boolean
    For i As Integer = 0 To _originalVariableNames.Count - 1
      If (String.Compare(_originalVariableNames(i).ToString, columnName, StringComparison.OrdinalIgnoreCase) = 0) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Replaces any previous list with a fresh ArrayList on each call, so repeated calls do not
  ''' accumulate duplicates; entries are added in a fixed order of name, position, numbered
  ''' positions, concentrations and then the remaining dynamic-data keys.
  ''' </summary>
  Private Sub CreateOriginalVariablesList()
    _originalVariableNames = New ArrayList
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_NAME)
    _originalVariableNames.Add(_DYN_DATA_POS)
    ' CStr(1) yields "1", so these nine entries are sample_pos_#1 through sample_pos_#9.
    _originalVariableNames.Add("sample_pos_#" & CStr(1))
    _originalVariableNames.Add("sample_pos_#" & CStr(2))
    _originalVariableNames.Add("sample_pos_#" & CStr(3))
    _originalVariableNames.Add("sample_pos_#" & CStr(4))
    _originalVariableNames.Add("sample_pos_#" & CStr(5))
    _originalVariableNames.Add("sample_pos_#" & CStr(6))
    _originalVariableNames.Add("sample_pos_#" & CStr(7))
    _originalVariableNames.Add("sample_pos_#" & CStr(8))
    _originalVariableNames.Add("sample_pos_#" & CStr(9))
    _originalVariableNames.Add(_DYN_DATA_CONC)
    ' Same numbering pattern, giving sample_conc_#1 through sample_conc_#9.
    _originalVariableNames.Add("sample_conc_#" & CStr(1))
    _originalVariableNames.Add("sample_conc_#" & CStr(2))
    _originalVariableNames.Add("sample_conc_#" & CStr(3))
    _originalVariableNames.Add("sample_conc_#" & CStr(4))
    _originalVariableNames.Add("sample_conc_#" & CStr(5))
    _originalVariableNames.Add("sample_conc_#" & CStr(6))
    _originalVariableNames.Add("sample_conc_#" & CStr(7))
    _originalVariableNames.Add("sample_conc_#" & CStr(8))
    _originalVariableNames.Add("sample_conc_#" & CStr(9))
    _originalVariableNames.Add(_DYN_DATA_VOL)
    _originalVariableNames.Add(_DYN_DATA_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_MIX_VOL)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_MIX_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_FLOW)
    _originalVariableNames.Add(_DYN_DATA_FLOW_PATH)
    _originalVariableNames.Add(_DYN_DATA_PURPOSE)
    _originalVariableNames.Add(_DYN_DATA_CONTACT_TIME)
    _originalVariableNames.Add(_DYN_DATA_DISSOCIATION_TIME)
    _originalVariableNames.Add(_DYN_DATA_STABILIZATION_PERIOD)
    _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_POS)
    _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_VOLUME)
    _originalVariableNames.Add(_DYN_DATA_RPT_DISSOCIATION_END_TIME)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_POSITION)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_VOLUME)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_FRACTION)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_POSITION)
    ' Only five numbered predip mix-with positions are listed, sample_predip_mw_pos_#1 to
    ' sample_predip_mw_pos_#5.
    _originalVariableNames.Add("sample_predip_mw_pos_#" & CStr(1))
    _originalVariableNames.Add("sample_predip_mw_pos_#" & CStr(2))
    _originalVariableNames.Add("sample_predip_mw_pos_#" & CStr(3))
    _originalVariableNames.Add("sample_predip_mw_pos_#" & CStr(4))
    _originalVariableNames.Add("sample_predip_mw_pos_#" & CStr(5))
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_VOLUME)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_POS)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_VOL)
    _originalVariableNames.Add(_DYN_DATA_MIX_WITH_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_MIX_POS)
    _originalVariableNames.Add(_DYN_DATA_MIX_VOL)
    _originalVariableNames.Add(_DYN_DATA_MIX_STABILIZATION_PERIOD)
    _originalVariableNames.Add(_DYN_DATA_MIX_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_MIX_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_TOTAL_MIX_VOL)
    _originalVariableNames.Add(_DYN_DATA_MIX_VIAL_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_ACID_NAME)
    _originalVariableNames.Add(_DYN_DATA_ACIDIFICATION_TIME)
    _originalVariableNames.Add(_DYN_DATA_ACID_POS)
    _originalVariableNames.Add(_DYN_DATA_ACID_VOL)
    _originalVariableNames.Add(_DYN_DATA_ACID_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_NEUTRALIZATION_NAME)
    _originalVariableNames.Add(_DYN_DATA_NEUTRALIZATION_POS)
    _originalVariableNames.Add(_DYN_DATA_NEUTRALIZATION_VOL)
    _originalVariableNames.Add(_DYN_DATA_NEUTRALIZATION_OVERFILL)
    _originalVariableNames.Add(_DYN_DATA_MERGED_INJECTION_TOT_VOL)
    _originalVariableNames.Add(_DYN_DATA_DOUBLE_MIX_TOT_VOL)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_ACID_NAME)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_ACID_POS)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_ACID_VOL)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_NEUTR_NAME)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_NEUTR_POS)
    _originalVariableNames.Add(_DYN_DATA_PREDIP_NEUTR_VOL)
    _originalVariableNames.Add(_DYN_DATA_ADAPTIVE_WASH_POSITION)
    _originalVariableNames.Add(_DYN_DATA_ADAPTIVE_WASH_SOLUTION)
    _originalVariableNames.Add(_DYN_DATA_ADAPTIVE_WASH_VALUE)
    _originalVariableNames.Add(_DYN_DATA_ADAPTIVE_WASH_VOLUME)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_A_NAME)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME)
    _originalVariableNames.Add(_DYN_DATA_SAMPLE_A_OVERFILL)
  End Sub

  ''' <summary>
  ''' Only the start of the trimmed text is checked, yet the untrimmed value is returned; abc
  ''' becomes "abc", while a value beginning with a quote is returned unchanged even without a
  ''' closing quote. value must not be Nothing, because Trim is called on it.
  ''' </summary>
  Private Function QuoteIfNeeded(ByVal value As String) As String
    If value.Trim.StartsWith("""", StringComparison.InvariantCulture) Then
      Return value
    Else
      Return """" & value & """"
    End If
  End Function

  ''' <summary>
  ''' When the flow field is marked variable, the row's entry keyed by that field's Id is converted
  ''' to String and then to Integer; CInt rounds half to even, so "2.5" gives 2, and non-numeric
  ''' text throws. Otherwise the fixed FlowRate property is returned and fieldList is ignored.
  ''' </summary>
  Private Function GetFlowRateValue(ByVal fieldList As KeyValueList) As Integer
    Dim flowRateObject As FieldData
    ' DirectCast requires the registered object to actually be a FieldData; any other type throws
    ' InvalidCastException instead of returning Nothing.
    flowRateObject = DirectCast(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)

    If flowRateObject.IsVariable = True Then
      Return CInt(CStr(fieldList.ItemValue(flowRateObject.Id)))
    End If

    Return FlowRate
  End Function

  ''' <summary>
  ''' Same variable-or-fixed pattern as GetFlowRateValue, falling back to the ContactTime property.
  ''' </summary>
  Private Function GetContactTimeValue(ByVal fieldList As KeyValueList) As Integer
    Dim contactTimeObject As FieldData
    contactTimeObject = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)

    If contactTimeObject.IsVariable = True Then
      Return CInt(CStr(fieldList.ItemValue(contactTimeObject.Id)))
    End If

    Return ContactTime
  End Function

  ''' <summary>
  ''' Same pattern for the first contact time of solution A, falling back to
  ''' SolutionAFirstContactTime.
  ''' </summary>
  Private Function GetSolutionAFirstContactTimeValue(ByVal fieldList As KeyValueList) As Integer
    Dim obj As FieldData
    obj = DirectCast(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData)

    If obj.IsVariable = True Then
      Return CInt(CStr(fieldList.ItemValue(obj.Id)))
    End If

    Return SolutionAFirstContactTime
  End Function

  ''' <summary>
  ''' Same pattern for the second contact time of solution A, falling back to
  ''' SolutionASecondContactTime.
  ''' </summary>
  Private Function GetSolutionASecondContactTimeValue(ByVal fieldList As KeyValueList) As Integer
    Dim obj As FieldData
    obj = DirectCast(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData)

    If obj.IsVariable = True Then
      Return CInt(CStr(fieldList.ItemValue(obj.Id)))
    End If

    Return SolutionASecondContactTime
  End Function

#End Region '// Region Methods

#Region "Event handlers"

  Protected Sub DataClassifierObjectAdded(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectAddedEvent

  End Sub

  Protected Sub DataClassifierObjectRemoved(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectRemovedEvent

  End Sub

  ''' <summary>
  ''' Any change to a data classifier object is re-raised as VariableStatusChanged without passing
  ''' data along, so listeners cannot tell which object changed.
  ''' </summary>
  Protected Sub DataClassifierObjectChanged(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles MyBase.DataClassifierObjectChangedEvent
    RaiseEvent VariableStatusChanged()
  End Sub

  ''' <summary>
  ''' Every detection change from the adapter re-runs EnsureValidFlowPath, so the flow path is
  ''' checked against the new detection setup.
  ''' </summary>
  Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
    Me.EnsureValidFlowPath()
  End Sub

#End Region '// Events handlers

End Class ' Sample.vb
