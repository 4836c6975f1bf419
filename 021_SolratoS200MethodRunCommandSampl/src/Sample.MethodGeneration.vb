' Builds the instrument method text for a sample command and keeps the data objects that this text
' reads in step with the command's options. The two generator functions differ in one way:
' GenerateMethodWithMix adds a mixing step before the injection and GenerateMethodWithoutMix does
' not. Both start every command line with a line break, so the result begins with a newline. Each
' value is taken from a data classifier object looked up by key: a variable one gives its
' parameter identifier, and a fixed one gives the matching property value. The two Update subs add
' or remove the stabilization period and extra wash data objects, which must exist before
' generation runs with UseStabilizationPeriod or UseExtraWash set, since every lookup is cast and
' dereferenced without a Nothing check.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Util

Imports System.Text

Partial Public Class Sample
 Inherits BaseCommand

#Region "Fields"

 'The structure of the following constants follows this pattern:
 '[<area>_]<name>
 '<name> is formed of the value contained in the constant itself
 'Names can repeat themselves in the list, and the only way to distinguish between two same names is
 'determined by the suffix in the constant <area>. That suffix must be defined in the same way an
 'enumerant is defined
 'In that way, reading the method will be easier to understand

 'dynamic data constants

 'purpose constants

 'constraint constants

 'setting constants
 'text constants

#End Region

 ''' <summary>
 ''' Writes Flow and Flowpath, then either a single-cycle kinetics sequence or a single injection
 ''' chosen by Purpose, then optional wash and wait lines. For example, a fixed flow of 30 produces
 ''' the line "Flow 30".
 ''' </summary>
 Private Function GenerateMethodWithoutMix() As String
  Dim exSampPos As String
  Dim inject As String
  Dim kinject As String
  Dim builder As New StringBuilder
  Dim reportPoint, reportPointInject, reportPointDot As String
  Dim contactTimeData As FieldData
  Dim flowRateData As FieldData
  Dim positionData As SystemData
  Dim dissTime As FieldData
  Dim stabilizationPeriodData As FieldData
  Dim variableFlowRate As String
  Dim variableDiss As String
  Dim variableStabPeriod As String
  Dim cTime As String = String.Empty
  Dim contactTimeVariable As Boolean
  Dim sampleData As SystemData
  Dim variableSampleVolName As String
  Dim predipPos As String

  ' Contact time variability is read once here and reused wherever cTime is set below.
  contactTimeData = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
  contactTimeVariable = contactTimeData.IsVariable

  flowRateData = DirectCast(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
  If flowRateData.IsVariable Then
   variableFlowRate = flowRateData.ParameterIdentifier
  Else
   variableFlowRate = CStr(FlowRate)
  End If

  variableSampleVolName = DirectCast(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).ParameterIdentifier
  ' When UseDissociationTime is False, variableDiss stays Nothing, and String.Concat treats that
  ' as empty, so injection lines end in a trailing space where the dissociation argument would be.
  If UseDissociationTime Then
   dissTime = DirectCast(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
   If dissTime.IsVariable Then
    variableDiss = dissTime.ParameterIdentifier
   Else
    variableDiss = CStr(DissociationTime)
   End If
  End If
  If contactTimeVariable Then
   cTime = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
  Else
   cTime = CStr(ContactTime)
  End If
  builder.Append(String.Concat(Environment.NewLine, "Flow ", variableFlowRate))
  builder.Append(String.Concat(Environment.NewLine, "Flowpath ", GetFlowPathMDLCode))

  ' Single-cycle kinetics writes one prep line with the injection count, then an INJECTID line, an
  ' injection line and two report points for each injection, then one wash line. If
  ' _numberOfKinjects is zero or less, the loop does not run and only the prep and wash lines are
  ' written.
  If UseSingleCycleKinetics Then
   builder.Append(String.Concat(Environment.NewLine, "SeqKInjectPrep ", CStr(_numberOfKinjects), " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss))
   For counter As Integer = 1 To _numberOfKinjects
    ' Each injection gets a numbered identifier; for example, a sample identifier of "Sample_3"
    ' with counter 2 gives INJECTID "Sample_3_#2".
    inject = String.Concat("INJECTID """, GetSampleIdentifierForMethod, "_#", CStr(counter), """")
    builder.Append(String.Concat(Environment.NewLine, inject))
    ' Position keys are numbered per injection, such as "sample_pos_#2", and every "#" is stripped
    ' from the returned identifier before it is used in the command.
    sampleData = DirectCast(GetDataClassifierObject(String.Concat("sample_pos_#", CStr(counter))), SystemData)
    exSampPos = sampleData.ParameterIdentifier.Replace("#", "")
    If Predip Then
     sampleData = DirectCast(GetDataClassifierObject(String.Concat("sample_predip_pos_#", CStr(counter))), SystemData)
     predipPos = sampleData.ParameterIdentifier.Replace("#", "")
    Else
     predipPos = exSampPos
    End If
    ' Only the last injection passes the dissociation value and the -L flag; earlier ones pass 0
    ' in that place. With three injections, injections 1 and 2 pass 0, and injection 3 passes
    ' variableDiss and -L.
    If counter = _numberOfKinjects Then
     kinject = String.Concat("* SeqKInject ", predipPos, " ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss, " ", CStr(counter), " -L")
    Else
     kinject = String.Concat("* SeqKInject ", predipPos, " ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", CStr(0), " ", CStr(counter))
    End If
    ' Report point parts are looked up by numbered names such as "INJECT2" and "DISSTIME2". The
    ' first point runs up to the contact time, and the second runs from the contact time to the
    ' dissociation end identifier.
    reportPointInject = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("INJECT" & counter)), Nothing, cTime)
    reportPointDot = DirectCast(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
    reportPoint = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("DISSTIME" & counter)), cTime, reportPointDot)
    builder.Append(String.Concat(Environment.NewLine, kinject, Environment.NewLine, reportPointInject, Environment.NewLine, reportPoint))
   Next counter
   builder.Append(String.Concat(Environment.NewLine, "SeqKInjectWash ", variableSampleVolName))
  Else
   ' In the single-injection path, the predip position falls back to the sample position when
   ' Predip is off, so predipPos is always set before the injection line is built.
   positionData = DirectCast(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
   exSampPos = positionData.ParameterIdentifier
   If Predip Then
    predipPos = DirectCast(GetDataClassifierObject(_DYN_DATA_PREDIP_POSITION), SystemData).ParameterIdentifier
   Else
    predipPos = exSampPos
   End If
   inject = String.Concat("INJECTID """, GetSampleIdentifierForMethod, """")
   builder.Append(String.Concat(Environment.NewLine, inject))
   'kinject command
   Select Case Purpose
    Case _PURPOSE_QUALITY, _PURPOSE_SCK
     ' Quality and SCK purposes use the kinetic injection with both predip and sample positions,
     ' while the binding level screen and screening commands take no predip position.
     kinject = String.Concat("* Kinject ", predipPos, " ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss)
    Case _PURPOSE_BINDING_LEVEL_SCREEN
     kinject = String.Concat("* BindScreInject ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss)
    Case _PURPOSE_SCREENING
     'cleaScreInject if adaptive wash is not used
     'adaptInject sample_pos sample_volume sample_flow sample_diss sample_adap_wash_pos sample_adap_wash_val if adaptive wash is used
     Dim washValue As String = String.Empty
     Dim washValueInt As Integer
     If UseAdaptiveWash Then
      stabilizationPeriodData = DirectCast(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData)
      If (stabilizationPeriodData.IsVariable) Then
       washValue = stabilizationPeriodData.ParameterIdentifier
      Else
       washValueInt = AdaptiveWashValue
       washValue = washValueInt.ToString
      End If
      positionData = DirectCast(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION), SystemData)
      ' Generation writes the adaptive wash position back to the AdaptiveWashPosition property as
      ' a side effect, in addition to using it in the command.
      AdaptiveWashPosition = positionData.ParameterIdentifier
      kinject = String.Concat("* AdaptInject ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss, " ", AdaptiveWashPosition, " ", washValue)
      Exit Select
     Else
      kinject = String.Concat("* CleaScreInject ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss)
     End If

    Case _PURPOSE_BUFFER_INJECTION
     positionData = DirectCast(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_POS), SystemData)
     Dim mySampleA As String = positionData.ParameterIdentifier
     'This field data is read only and the value of this variable is equal to some function that need to be applied
     'to derived parameters... ( sample_flow and SampleA_first_contact_time)
     Dim firstVolume As Integer = CInt(SolutionAFirstContactTime * FlowRate / 60)
     Dim firstVolumeValue As String = firstVolume.ToString

     Dim variableSolASecondContactTime As FieldData = DirectCast(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData)
     Dim secondTimeValue As String
     If variableSolASecondContactTime.IsVariable Then
      secondTimeValue = variableSolASecondContactTime.ParameterIdentifier
     Else
      Dim secondTime As Integer = SolutionASecondContactTime
      secondTimeValue = secondTime.ToString
     End If
     ' The argument order is solution A position, first volume, sample position, sample
     ' volume, flow and second contact time.
     kinject = String.Concat("* TempBuffInject ", mySampleA, " ", firstVolumeValue, " ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", secondTimeValue)
    ' Any other purpose falls back to the plain Inject command, which has the same argument order
    ' as Kinject.
    Case Else
     kinject = String.Concat("* Inject ", predipPos, " ", exSampPos, " ", variableSampleVolName, " ", variableFlowRate, " ", variableDiss)
   End Select

   If contactTimeVariable Then
    cTime = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
   Else
    cTime = CStr(ContactTime)
   End If
   ' The report point names here have no number, unlike the per-injection names in the kinetics
   ' loop.
   reportPointInject = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("INJECT")), Nothing, cTime)
   reportPointDot = DirectCast(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
   reportPoint = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("DISSTIME")), cTime, reportPointDot)
   builder.Append(String.Concat(Environment.NewLine, kinject, Environment.NewLine, reportPointInject, Environment.NewLine, reportPoint))
  End If

  ' The extra wash reuses the sample volume identifier as its volume and stores the looked-up
  ' position in ExtraWashPosition. Equals is an ordinal, case-sensitive comparison, unlike the
  ' OrdinalIgnoreCase check in GenerateMethodWithMix.
  If UseExtraWash Then
   positionData = DirectCast(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
   ExtraWashPosition = positionData.ParameterIdentifier
   Dim washVol As String = variableSampleVolName
   builder.Append(Environment.NewLine)
   If Purpose.Equals(_PURPOSE_BINDING_LEVEL_SCREEN) Then
    builder.Append(String.Concat("WashPosScreen ", ExtraWashPosition, " ", washVol))
   Else
    builder.Append(String.Concat("Washpos ", ExtraWashPosition, " ", washVol))
   End If

  End If

  'wait command (included only if stabilization period is to be used)
  If UseStabilizationPeriod Then
   ' The stabilization period object is created by UpdateStabilizationPeriodField(True), so that
   ' call must have been made whenever UseStabilizationPeriod is set.
   stabilizationPeriodData = DirectCast(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
   If stabilizationPeriodData.IsVariable Then
    variableStabPeriod = stabilizationPeriodData.ParameterIdentifier
   Else
    variableStabPeriod = CStr(StabilizationPeriod)
   End If
   builder.Append(Environment.NewLine)
   builder.Append(String.Concat("Wait -b ", variableStabPeriod))
  End If
  Return builder.ToString
 End Function

 ''' <summary>
 ''' Mixes the mix-with solution and the sample into the mix position with TTMix, then injects from
 ''' the mix position using the mix volume. Flow, INJECTID and Flowpath are written in that order,
 ''' so INJECTID comes before Flowpath, unlike the plain path.
 ''' </summary>
 Private Function GenerateMethodWithMix() As String
  Dim inject As String
  Dim kinject As String
  Dim builder As New StringBuilder
  Dim reportPoint, reportPointInject, reportPointDot As String
  Dim contactTimeData As FieldData
  Dim flowRateData As FieldData
  Dim positionData As SystemData
  Dim dissTime As FieldData
  Dim stabilizationPeriodData As FieldData
  Dim mixWithFractionData As FieldData
  Dim variableFlowRate As String
  Dim variableDiss As String
  Dim variableStabPeriod As String
  Dim cTime As String = String.Empty
  Dim contactTimeVariable As Boolean
  Dim variableMixWithFraction As String
  Dim variableMixStabilizationPeriod As String = ""
  Dim exTotalMixVolPos As String

  Dim variableMixPos As SystemData
  Dim exMixPos As String
  Dim exMixPredip As String
  Dim variableSamplePos As SystemData
  Dim exSampPos As String
  Dim exSampPredip As String
  Dim exMixVol As String
  Dim variableMixWithPos As SystemData
  Dim exMixWithPos As String
  Dim variableMixWithPredip As SystemData
  Dim exMixWithPredip As String

  variableSamplePos = DirectCast(GetDataClassifierObject(_DYN_DATA_POS), SystemData)
  exSampPos = variableSamplePos.ParameterIdentifier

  variableMixPos = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_POS), SystemData)
  exMixPos = variableMixPos.ParameterIdentifier

  variableMixWithPos = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_WITH_POS), SystemData)
  exMixWithPos = variableMixWithPos.ParameterIdentifier

  inject = String.Concat("INJECTID """, GetSampleIdentifierForMethod, """")

  contactTimeData = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
  contactTimeVariable = contactTimeData.IsVariable

  flowRateData = DirectCast(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
  If flowRateData.IsVariable Then
   variableFlowRate = flowRateData.ParameterIdentifier
  Else
   variableFlowRate = CStr(FlowRate)
  End If

  mixWithFractionData = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
  If mixWithFractionData.IsVariable Then
   variableMixWithFraction = mixWithFractionData.ParameterIdentifier
  Else
   variableMixWithFraction = CStr(MixWithFraction)
  End If

  If UseMixStabilizationPeriod Then
   ' The mixWithFractionData variable is reused for the stabilization period; the fraction text
   ' has already been captured above, so this reuse does not change it.
   mixWithFractionData = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData)
   If mixWithFractionData.IsVariable Then
    variableMixStabilizationPeriod = mixWithFractionData.ParameterIdentifier
   Else
    variableMixStabilizationPeriod = CStr(MixStabilizationPeriod)
   End If
  End If

  exTotalMixVolPos = DirectCast(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData).ParameterIdentifier

  ' The sample and mix predip positions always equal their own positions; Predip only changes the
  ' mix-with predip position below.
  exSampPredip = exSampPos

  exMixVol = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData).ParameterIdentifier

  exMixPredip = exMixPos

  If Predip Then
   variableMixWithPredip = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_POSITION), SystemData)
   exMixWithPredip = variableMixWithPredip.ParameterIdentifier
  Else
   exMixWithPredip = exMixWithPos
  End If


  ' Unlike the plain path, the dissociation time is read here regardless of UseDissociationTime,
  ' so that data object must exist.
  dissTime = DirectCast(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData)
  If dissTime.IsVariable Then
   variableDiss = dissTime.ParameterIdentifier
  Else
   variableDiss = CStr(DissociationTime)
  End If

  builder.Append(String.Concat(Environment.NewLine, "Flow ", variableFlowRate))
  builder.Append(String.Concat(Environment.NewLine, inject))
  builder.Append(String.Concat(Environment.NewLine, "Flowpath ", GetFlowPathMDLCode))
  builder.Append(Environment.NewLine)
  If Not UseMixStabilizationPeriod Then
   ' TTMix arguments are the mix-with predip and position, the sample predip and position, the mix
   ' position, the total mix volume and the fraction. The period is appended directly after -w
   ' with no space, as in "-w30".
   builder.Append(String.Concat("TTMix ", exMixWithPredip, " ", exMixWithPos, " ", exSampPredip, " ", exSampPos, " ", exMixPos, " ", exTotalMixVolPos, " ", variableMixWithFraction))
  Else
   builder.Append(String.Concat("TTMix ", exMixWithPredip, " ", exMixWithPos, " ", exSampPredip, " ", exSampPos, " ", exMixPos, " ", exTotalMixVolPos, " ", variableMixWithFraction, " -w", variableMixStabilizationPeriod))
  End If

  ' The purpose check ignores case, so "quality" and "QUALITY" both select Kinject.
  If String.Compare(Purpose, _PURPOSE_QUALITY, StringComparison.OrdinalIgnoreCase) = 0 OrElse
   String.Compare(Purpose, _PURPOSE_SCK, StringComparison.OrdinalIgnoreCase) = 0 Then
   kinject = String.Concat("* Kinject ", exMixPredip, " ", exMixPos, " ", exMixVol, " ", variableFlowRate, " ", variableDiss)
  Else
   kinject = String.Concat("* Inject ", exMixPredip, " ", exMixPos, " ", exMixVol, " ", variableFlowRate, " ", variableDiss)
  End If

  If contactTimeVariable Then
   cTime = DirectCast(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).ParameterIdentifier
  Else
   cTime = CStr(ContactTime)
  End If

  reportPointInject = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("INJECT")), Nothing, cTime)
  reportPointDot = DirectCast(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).ParameterIdentifier
  reportPoint = CycleReference.GenerateReportPointMDLCode(Id, CStr(RefereableParts().ItemValue("DISSTIME")), cTime, reportPointDot)
  builder.Append(String.Concat(Environment.NewLine, kinject, Environment.NewLine, reportPointInject, Environment.NewLine, reportPoint))

  If UseExtraWash Then
   positionData = DirectCast(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData)
   ExtraWashPosition = positionData.ParameterIdentifier
   ' The wash uses the mix volume, and the command is always Washpos, even for the binding level
   ' screen purpose.
   Dim washVol As String = exMixVol
   ' In the mixed path, the wash and wait lines start with a line break, as in the plain path.
   builder.Append(String.Concat(Environment.NewLine, "Washpos ", ExtraWashPosition, " ", washVol))
  End If

  'wait command (included only if stabilization period is to be used)
  If UseStabilizationPeriod Then
   stabilizationPeriodData = DirectCast(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData)
   If stabilizationPeriodData.IsVariable Then
    variableStabPeriod = stabilizationPeriodData.ParameterIdentifier
   Else
    variableStabPeriod = CStr(StabilizationPeriod)
   End If
   builder.Append(String.Concat(Environment.NewLine, "Wait -b ", variableStabPeriod))
  End If
  Return builder.ToString
 End Function

 ''' <summary>
 ''' Joins the name and its identifier with an underscore; for example, Name "Sample" and
 ''' NameIdentifier 3 give "Sample_3".
 ''' </summary>
 Private Function GetSampleIdentifierForMethod() As String
  Return Name & "_" & CStr(NameIdentifier)
 End Function

 ''' <summary>
 ''' Removes the stabilization period object when it is excluded. When it is included, the object is
 ''' created only if it is absent, so repeated calls with True never create a duplicate or reset an
 ''' existing value.
 ''' </summary>
 Private Sub UpdateStabilizationPeriodField(ByVal includeStabilizationPeriod As Boolean)
  Dim dynamicDataDescriptor As DynamicDataDescriptor
  Dim currentConstraints As KeyValueList = Nothing
  Dim currentSettings As KeyValueList = Nothing

  currentConstraints = GetCurrentConstraints()
  currentSettings = GetCurrentSettings()

  If Not includeStabilizationPeriod Then
   RemoveDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
  Else
   If Not DataClassifierObjectExists(_DYN_DATA_STABILIZATION_PERIOD) Then
    dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_STABILIZATION_PERIOD, _
      DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Generic, False, Nothing, 4, _
      "", True, Nothing, SolutionType.NotASolution)

    ' The initial value comes from the current settings, and the allowed range comes from the
    ' minimum and maximum constraints.
    Dim rangeValue As ValueBase = New IntegerRangeValue(CInt(currentSettings.ItemValue(_SETTINGS_STABILIZATION_PERIOD)), _
      CInt(currentConstraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)), _
      CInt(currentConstraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)))

    CreateFieldData(dynamicDataDescriptor, rangeValue, Name, False, _TEXT_STABILIZATION_PERIOD, _
      FieldDataVisibility.MethodDefinition)
   End If
  End If
 End Sub

 ''' <summary>
 ''' Manages four linked objects as one group: the wash solution, position, volume and overfill. All
 ''' four are removed together, but only the solution is checked before creation, so the other three
 ''' are assumed to exist exactly when it does.
 ''' </summary>
 Private Sub UpdateExtraWashField(ByVal includeExtraWash As Boolean)
  Dim dynamicDataDescriptor As DynamicDataDescriptor
  Dim currentSettings As KeyValueList = Nothing

  currentSettings = GetCurrentSettings()

  If Not includeExtraWash Then
   RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
   RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS)
   RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME)
   RemoveDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL)

  Else
   If Not DataClassifierObjectExists(_DYN_DATA_EXTRA_WASH_W_SOLUTION) Then
    dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_EXTRA_WASH_W_SOLUTION, _
      DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Solution, False, Nothing, 4, _
      "", True, Nothing, SolutionType.Wash)
    Dim fieldValue As ValueBase = New StringValue()
    ' The wash solution starts as the extra wash solution named in the current settings.
    DirectCast(fieldValue, StringValue).Value = CStr(currentSettings.ItemValue(_SETTINGS_EXTRA_WASH_SOLUTION))

    ' The new solution's Id is passed into the position, volume and overfill descriptors, which
    ' links them to this solution.
    Dim solutionId As String = CreateFieldData(dynamicDataDescriptor, fieldValue, _
      Name, False, _TEXT_EXTRA_WASH_SOLUTION, FieldDataVisibility.MethodDefinition).Id
    dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_EXTRA_WASH_POS, _
      DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Position, False, Nothing, 4, _
      "", True, solutionId, SolutionType.NotASolution)

    fieldValue = New PositionValue

    CreateSystemData(dynamicDataDescriptor, fieldValue, True)


    dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_EXTRA_WASH_VOLUME, _
      DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Volume, False, Nothing, 4, _
      "", True, solutionId, SolutionType.NotASolution)

    fieldValue = New IntegerRangeValue()

    CreateSystemData(dynamicDataDescriptor, fieldValue, True)


    dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_EXTRA_WASH_OVERFILL, _
      DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.OverFill, False, Nothing, 3, _
      "", True, solutionId, SolutionType.NotASolution)


    ' The overfill starts from the value the command interface reader reports for the Washpos
    ' command.
    fieldValue = New IntegerRangeValue(MethodManager.Instance.CmdIfcReader.GetOverfill("Washpos", 1))
    CreateSystemData(dynamicDataDescriptor, fieldValue, True)
   End If
  End If
 End Sub

End Class
