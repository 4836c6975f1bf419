' Keeps this command's predefined columns in step with the evaluation purpose, and checks its
' method variables before a method is verified or run. UpdatePredefinedValues queues the
' configured column keys for every predefined user-defined column and removes them. It then has
' SelectPredefinedColumnsForCurrentEvaluationPurpose recreate the position data and add the column
' set listed for the purpose. VerifyMethodVariables sends each relevant field through
' VerifyFieldData and the derived-value checks, each adding 0 or 1 to an error count and appending
' localized text to one shared StringBuilder. VerifyFieldData picks one of the two VerifyValue
' overloads depending on whether the field is variable.
Option Explicit On
Imports System.reflection
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class Sample
    Inherits BaseCommand

#Region " Common Functions "
  ''' <summary>
  ''' Works in two passes: keys are gathered while UserDefinedColumns is walked by index, and
  ''' removal only starts after that walk ends. Columns can therefore be dropped without changing
  ''' the list the loop is indexing.
  ''' </summary>
  Private Sub UpdatePredefinedValues(ByVal evaluationPurpose As String)
    Dim deleteValues As New ArrayList
    ' The position data is removed on every call, whatever the purpose.
    ' SelectPredefinedColumnsForCurrentEvaluationPurpose creates it again, but only when
    ' single-cycle kinetics is off.
    RemoveDataClassifierObject(_DYN_DATA_POS)
    For j As Integer = 0 To UserDefinedColumns.Count - 1
      Dim userDefinedValue As UserDefinedValues  = CType(UserDefinedColumns(j).Value, UserDefinedValues )
      ' Only columns flagged as predefined are touched; other user-defined columns are kept as
      ' they are.
      If userDefinedValue.PredefinedColumn Then
        ' Each known variable name maps to a PreDefinedColumnType, whose name is looked up in
        ' SampleConfiguration's PredefinedColumns to get the key later passed to
        ' RemoveUserDefinedColumn. A predefined column whose name matches no case queues nothing.
        Select Case userDefinedValue.VariableName
          Case _DYN_DATA_CONC
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentration.ToString)))
          Case _DYN_DATA_MW
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.molecularWeight.ToString)))
          Case _DYN_DATA_DILUTIONFACTOR
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.dilutionFactor.ToString)))
          Case _DYN_DATA_CONC_B
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concBCalibration.ToString)))
          Case _DYN_DATA_CONC_A
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concAVariable.ToString)))
          Case _DYN_DATA_CONC_B_FIX
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concBFix.ToString)))
          Case _DYN_DATA_CONC_1
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.conc1.ToString)))
          Case _DYN_DATA_CONC_2
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.conc2.ToString)))
          Case _DYN_DATA_MW_1
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.mw1.ToString)))
          Case _DYN_DATA_MW_2
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.mw2.ToString)))
          ' The numbered concentration cases cover numbers 1 to 9, and "sample_conc_#" & 1
          ' evaluates to "sample_conc_#1". Each of these cases also removes the position data with
          ' the same number. For example, "sample_conc_#3" queues the concentrationKinj3 key and
          ' removes "sample_pos_#3".
          Case "sample_conc_#" & 1
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj1.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 1)
          Case "sample_conc_#" & 2
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj2.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 2)
          Case "sample_conc_#" & 3
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj3.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 3)
          Case "sample_conc_#" & 4
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj4.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 4)
          Case "sample_conc_#" & 5
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj5.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 5)
          Case "sample_conc_#" & 6
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj6.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 6)
          Case "sample_conc_#" & 7
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj7.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 7)
          Case "sample_conc_#" & 8
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj8.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 8)
          Case "sample_conc_#" & 9
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj9.ToString)))
            RemoveDataClassifierObject("sample_pos_#" & 9)
          ' A numbered position column queues the same concentrationKinj key as its concentration
          ' partner. When both sample_conc_#n and sample_pos_#n are present, that key is queued
          ' twice and removed twice.
          Case "sample_pos_#" & 1
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj1.ToString)))
          Case "sample_pos_#" & 2
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj2.ToString)))
          Case "sample_pos_#" & 3
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj3.ToString)))
          Case "sample_pos_#" & 4
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj4.ToString)))
          Case "sample_pos_#" & 5
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj5.ToString)))
          Case "sample_pos_#" & 6
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj6.ToString)))
          Case "sample_pos_#" & 7
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj7.ToString)))
          Case "sample_pos_#" & 8
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj8.ToString)))
          Case "sample_pos_#" & 9
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.concentrationKinj9.ToString)))
          Case _DYN_DATA_DIFF_COEFICIENT
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.diffCoeficient.ToString)))
          Case _DYN_DATA_BLANK
            deleteValues.Add(CStr(SampleConfiguration.Instance.PredefinedColumns.ItemValue(Sample.PreDefinedColumnType.blank.ToString)))
        End Select
      End If
    Next

    For j As Integer = 0 To deleteValues.Count - 1
      RemoveUserDefinedColumn(CStr(deleteValues.Item(j)))
    Next
    ' Must come after the removals: the purpose's columns are added fresh, and running the removal
    ' loop afterwards would take them out again.
    SelectPredefinedColumnsForCurrentEvaluationPurpose(evaluationPurpose)
  End Sub

  Private Sub SelectPredefinedColumnsForCurrentEvaluationPurpose(ByVal evalutionPurposeItem As String)
    If Not UseSingleCycleKinetics Then
      ' The descriptor ties the position data to this command's Id and passes the sample-name
      ' data's Id as its last argument. The sample-name data must therefore still exist when this
      ' runs.
      Dim ddd = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_POS, DynamicDataVaries.CanVary, DynamicDataScope.internal, DynamicDataType.Position, True, Nothing, 1, "", True, GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id)
      Dim valueBase As ValueBase = New PositionValue()
      CreateSystemData(ddd, valueBase, True)
    End If
    ' The general purpose adds no predefined columns. Any other purpose must have an ArrayList of
    ' column names in EvalutionPurposesPredefinedList, and each name is added in list order.
    If Not evalutionPurposeItem.Equals(_EVALUATION_PURPOSE_GENERAL) Then
      Dim predefinedColumnsArray As ArrayList = CType(SampleConfiguration.Instance.EvalutionPurposesPredefinedList.ItemValue(evalutionPurposeItem), ArrayList)
      For j As Integer = 0 To predefinedColumnsArray.Count - 1
        AddPredefinedColumns(CStr(predefinedColumnsArray.Item(j)))
      Next
    End If
  End Sub

  ''' <summary>
  ''' With no variable list, every field counts as not user-defined and is therefore checked.
  ''' Membership is tested against the data classifier object's Id, not against the dynamic-data
  ''' name passed in.
  ''' </summary>
  Private Function IsFieldUserDefined(ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByVal dynamicData As String) As Boolean
    If userDefinedVariables Is Nothing Then
      Return False
    End If
    Return userDefinedVariables.Contains(GetDataClassifierObject(dynamicData).Id)
  End Function

  ''' <summary>
  ''' Each check returns 0 or 1. A snapshot of the running count taken just before a check shows
  ''' whether that one check failed. For example, if the count is 1 before the contact-time check
  ''' and 2 after it, flowTimeHasInvalidValues becomes True. The flags later decide which derived
  ''' checks are run.
  ''' </summary>
  Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Boolean
    Dim numberOfDataErrors As Integer = 0
    numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_SAMPLE_NAME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
    ' n is taken after the sample-name check, so the flag below reflects only the contact-time
    ' result.
    Dim n As Integer = numberOfDataErrors
    numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_CONTACT_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)
    Dim flowTimeHasInvalidValues As Boolean
    If Not n = numberOfDataErrors Then
      flowTimeHasInvalidValues = True
    End If
    Dim m As Integer = numberOfDataErrors
    numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_FLOW, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, fieldList, methodValues, userDefinedVariables, message)
    Dim flowRateHasInvalidValues As Boolean
    If Not m = numberOfDataErrors Then
      flowRateHasInvalidValues = True
    End If
    Dim mixSolutionVolumeHasInvalidValues As Boolean
    If UseMix Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_MIX_WITH_SOLUTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_WITH_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
      ' l is taken after the mix-solution check, so only a failing mix fraction sets
      ' mixSolutionVolumeHasInvalidValues.
      Dim l As Integer = numberOfDataErrors
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_MIX_WITH_FRACTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_WITH_FRACTION, fieldList, methodValues, userDefinedVariables, message)
      If Not l = numberOfDataErrors Then
        mixSolutionVolumeHasInvalidValues = True
      End If
      If UseMixStabilizationPeriod Then
        numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_MIX_STABILIZATION_PERIOD, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_STABILIZATION_PERIOD, fieldList, methodValues, userDefinedVariables, message)
      End If
    End If
    ' The flow path is verified for every purpose and option setting.
    numberOfDataErrors += VerifyFlowPath(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, fieldList, methodValues, userDefinedVariables, message)
    If UseDissociationTime Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_DISSOCIATION_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_DISSOCIATION_TIME, fieldList, methodValues, userDefinedVariables, message)
    End If
    ' The volume checks compute their values from contact time and flow rate, so they are skipped
    ' when either input has already failed. This avoids a second error computed from bad values.
    ' Without mixing, the sample volume is checked. With mixing, the mix volumes are checked only
    ' if the fraction also passed.
    If Not (flowTimeHasInvalidValues) And Not (flowRateHasInvalidValues) Then
      If Not UseMix Then
        numberOfDataErrors += VerifySampleVolume(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_VOLUME, fieldList, methodValues, userDefinedVariables, message)
      ElseIf Not (mixSolutionVolumeHasInvalidValues) Then
        numberOfDataErrors += VerifyMixVolumes(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION_VOLUME, _VERIFY_MESSAGE_MIX_VOLUME, fieldList, methodValues, userDefinedVariables, message)
      End If

    End If
    ' flowTimeHasInvalidValues is reused here, so it stays True if the main contact time failed.
    ' The combined ABA volume and time checks then run only when the main, first and second
    ' contact times all passed. A failing main flow rate does not block them.
    If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_SAMPLE_A_NAME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION_A, fieldList, methodValues, userDefinedVariables, message)
      Dim o As Integer = numberOfDataErrors
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_PRE_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)
      If Not o = numberOfDataErrors Then
        flowTimeHasInvalidValues = True
      End If
      Dim p As Integer = numberOfDataErrors
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_POST_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)
      Dim t2HasInvalidValues As Boolean
      If Not p = numberOfDataErrors Then
        t2HasInvalidValues = True
      End If
      If Not flowTimeHasInvalidValues And Not t2HasInvalidValues Then
        numberOfDataErrors += VerifySampleAFirstVolume(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION_A_FIRST_VOLUME, fieldList, methodValues, userDefinedVariables, message)
        numberOfDataErrors += VerifyTotalMaxVolumeABA(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_TOTAL_ABA_VOLUME, fieldList, methodValues, userDefinedVariables, message)
        numberOfDataErrors += VerifyTotalMaxTimeABA(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MAX_TOTAL_CONTACT_TIME, fieldList, methodValues, userDefinedVariables, message)
      End If
    End If
    If UseStabilizationPeriod Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_STABILIZATION_PERIOD, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILIZATION_PERIOD, fieldList, methodValues, userDefinedVariables, message)
    End If
    If UseExtraWash Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_EXTRA_WASH_W_SOLUTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
    End If
    If UseAdaptiveWash Then
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_ADAPTIVE_WASH_SOLUTION, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_ADAPTIVE_WASH_SOLUTION, fieldList, methodValues, userDefinedVariables, message)
      numberOfDataErrors += VerifyFieldData(runMode, _DYN_DATA_ADAPTIVE_WASH_VALUE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_ADAPTIVE_WASH_VALUE, fieldList, methodValues, userDefinedVariables, message)
    End If

    ' Every user-defined column is checked, and its key is passed as the optional message
    ' argument. VerifyValue places that argument third in the message arguments.
    For j As Integer = 0 To UserDefinedColumns.Count - 1

      numberOfDataErrors += VerifyFieldData(runMode, CType(UserDefinedColumns(j).Value, UserDefinedValues ).VariableName, CStr(UserDefinedColumns(j).Key), _VERIFY_MESSAGE_SECTION, _
                                            _VERIFY_MESSAGE_USER_DEFINED_COLUMN, fieldList, methodValues, userDefinedVariables, message)
    Next

    ' One failing check is enough to return False; the caller reads the reasons from message.
    If numberOfDataErrors > 0 Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Succeeds as soon as Purpose matches a key of GetPurposes(). On no match it appends a fixed
  ''' English sentence, not a localized one, with no trailing newline.
  ''' </summary>
  Private Function VerifyPurpose(ByRef message As Text.StringBuilder) As Boolean
    Dim myPurpose As String = Purpose
    For Each item As DictionaryEntry In GetPurposes()
      If CType(item.Key, String) = myPurpose Then
        Return True
      End If
    Next
    message.Append("Command " & Id & " has an unknown type.")
    Return False
  End Function

  ''' <summary>
  ''' The check runs when the field is not in userDefinedVariables, or whenever
  ''' unconditionalVerification (runMode from the caller) is True. In run mode every field is
  ''' checked. Otherwise, fields left for the user to fill in at run time are skipped and counted as
  ''' passing.
  ''' </summary>
  Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, ByVal dynamicData As String, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Integer
    Dim verified As Boolean = True
    ' it is only tested if at verification of Run Method the column it is shown
    If Not IsFieldUserDefined(userDefinedVariables, dynamicData) Or unconditionalVerification Then
      Dim field As FieldData = CType(GetDataClassifierObject(dynamicData), FieldData)
      ' For a variable field, the value to test comes from fieldList under the field's Id, and
      ' Nothing is tested when fieldList itself is Nothing. A non-variable field is tested on its
      ' own stored value through the other overload.
      If field.IsVariable Then
        'Is variable
        If Not fieldList Is Nothing Then
          If Not VerifyValue(field, optionalMessageArgument, CType(fieldList.ItemValue(field.Id), String), messageSection, messageKey, message) Then
            verified = False
          End If
        Else
          If Not VerifyValue(field, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then
            verified = False
          End If
        End If
      Else
        If Not VerifyValue(field, optionalMessageArgument, messageSection, messageKey, message) Then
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

  ''' <summary>
  ''' Checks a value supplied by the caller against the field's validator. Message arguments are
  ''' GuiName, the value and the optional argument. On failure it appends the localized text, a
  ''' space, the validator's detail, an optional cycle note and a newline. message is a reference,
  ''' so the appends reach the caller's builder even though it is passed ByVal.
  ''' </summary>
  Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal value As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As Text.StringBuilder) As Boolean
    Dim errorMessage As New Text.StringBuilder
    Dim messageArguments As String() = {GuiName, value, optionalMessageArgument}
    If Not field.Value.Verify(value, errorMessage) Then
      Dim errorText As String
      errorText = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, messageArguments)
      message.Append(errorText)
      message.Append(" " & errorMessage.ToString())
      ' For fields that are not variable, a second localized text built from GuiName and
      ' CycleReference.name is added after the validator detail.
      If Not field.IsVariable And TypeOf field Is FieldData Then
        messageArguments = {GuiName, CycleReference.name}
        errorText = " " & Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArguments)
        message.Append(errorText)
      End If
      message.Append(Environment.NewLine)
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Checks the field's own current value. That value's ToString() fills the second message
  ''' argument, so the text shows the stored setting.
  ''' </summary>
  Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As Text.StringBuilder) As Boolean
    Dim errorMessage As New Text.StringBuilder
    Dim messageArguments As String() = {GuiName, field.Value.ToString(), optionalMessageArgument}
    If Not field.Value.Verify(errorMessage) Then
      Dim errorText As String
      errorText = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, messageArguments)
      message.Append(errorText)
      message.Append(" " & errorMessage.ToString())
      If Not field.IsVariable And TypeOf field Is FieldData Then
        messageArguments = {GuiName, CycleReference.name}
        errorText = " " & Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArguments)
        message.Append(errorText)
      End If
      message.Append(Environment.NewLine)
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Checks the sample volume derived from contact time and flow rate against the limits of the
  ''' _DYN_DATA_VOL system data. On failure it appends one line: the localized volume text, the
  ''' validator detail and the cycle note. It returns 0 or 1, like VerifyFieldData.
  ''' </summary>
  Private Function VerifySampleVolume(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As Collections.Specialized.StringCollection, ByRef message As Text.StringBuilder) As Integer
    Dim errorMessage As New Text.StringBuilder
    Dim volumeOk As Boolean = True
    ' it is only an issue if contact time or flowrate are defined as variables
    errorMessage.Length = 0
    ' And binds tighter than Or, so this reads as (neither contact time nor flow is user-defined)
    ' Or unconditionalVerification. Outside run mode, a user-defined value for either one skips
    ' the check.
    If Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME) And Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW) Or unconditionalVerification Then
      ' calculate the contact volume from flowrate and contact time
      Dim flowValue As Integer = GetFlowRateValue(fieldList)
      ' The division gives a Double, and CInt then rounds to the nearest whole number, with halves
      ' going to the even number. For example, contact time 120 and flow 30 give 120*30/60 = 60,
      ' while 45 and 25 give 18.75, which becomes 19.
      Dim volume As Integer = CInt(GetContactTimeValue(fieldList) * flowValue / 60)
      Dim itsValidValue As Boolean = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value.Verify(volume, errorMessage)
      If Not itsValidValue Then
        volumeOk = False
        Dim errorText As String
        Dim messageArguments As String() = {GuiName, CStr(volume)}
        errorText = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, messageKey, messageArguments)
        messageArguments = {GuiName, CycleReference.name}
        Dim text As String = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, messageArguments)
        message.Append(errorText & " " & errorMessage.ToString() & " " & text & Environment.NewLine)
      End If
    End If
    If volumeOk Then
      Return 0
    Else
      Return 1
    End If
  End Function

#End Region

End Class
