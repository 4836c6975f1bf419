' Validates mix, wash and stabilization inputs for a sample command and supplies the lists and
' defaults that fill its GUI controls. Each Verify function follows the same path: it checks a
' value against one data classifier object into a private buffer. On failure it builds a
' two-element parameter array (GuiName, offending value), looks up localized text in
' MessageManager, appends that text plus the classifier's detail to the caller's StringBuilder,
' and returns False. The list functions read the SampleConfiguration singleton and shape its data
' by the instance's Purpose, EvaluationPurpose, UseSingleCycleKinetics and _numberOfKinjects
' state.
Imports System.Text


Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Designer.ModelAttributes
Imports Solrato.S200.MethodRun.CommandCapture


Partial Public Class Sample
    Inherits BaseCommand

#Region "=== Declarations (Purposes) ==="

#End Region

#Region "Method commands combined with GUI meta data (verify methods | lovs/default values)"

#Region "Verify"
    ''' <summary>
    ''' Method used to verify the mix volume value
    ''' </summary>
    Public Function VerifyVolumesForMix(ByVal flowRate As Integer, ByVal contactTime As Integer, ByVal fraction As Integer, _
    ByVal message As StringBuilder) As Boolean
        ' The classifier's detail text is collected here first, so that the caller's message
        ' receives it only on failure and always after the localized message.
        Dim message_contents As New StringBuilder
        Dim VolumeTotalMixVial As Integer
        Dim secondStepOverfill As Integer
        Dim firstStepOverfill As Integer
        Dim errorMessage As String
        Dim volume As Integer

        ' Volume is contact time times flow rate divided by 60, because the division converts the
        ' flow rate into a per-second amount; e.g. flowRate 30 and contactTime 120 give 3600 / 60
        ' = 60. The division is floating point and CInt rounds halves to even, so 7.5 becomes 8
        ' and 6.5 becomes 6.
        volume = CInt(contactTime * flowRate / 60)
        ' The derived volume, not any raw argument, is what the mix-volume classifier checks; if
        ' it fails, the total-volume check below is never reached.
        If GetDataClassifierObject(_DYN_DATA_MIX_VOL).Value.Verify(volume, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            msg_params(1) = CStr(volume)
            errorMessage = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_VOLUME, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        Else

            ' Overfill per injection step depends on the purpose: quality and SCK read the
            ' "Kinject" values, speed reads the "Inject" values. For any other purpose both
            ' overfills keep their Integer default of 0.
            Select Case Purpose

                Case _PURPOSE_QUALITY, _PURPOSE_SCK
                    secondStepOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 2)
                    firstStepOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                Case _PURPOSE_SPEED
                    secondStepOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2)
                    firstStepOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
            End Select
            ' The vial must hold the mix volume plus both steps' overfill plus a fixed dead
            ' volume. For example, volume 60 with overfills 10 and 5 gives 75 +
            ' _GUESSED_DEADVOLUME_IN_MIX_VIAL.
            VolumeTotalMixVial = volume + secondStepOverfill + firstStepOverfill + _GUESSED_DEADVOLUME_IN_MIX_VIAL
            ' The second check is made against the total-volume classifier and reuses the same
            ' detail buffer as the first check.
            If GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL).Value.Verify(VolumeTotalMixVial, message_contents) = False Then

                Dim msg_params(1) As String
                msg_params(0) = GuiName
                msg_params(1) = CStr(VolumeTotalMixVial)
                ' The message id is the same one used for the mix-volume failure, but the
                ' parameter is now the total vial volume, so the user sees the mix-volume message
                ' with the larger figure.
                errorMessage = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_VOLUME, msg_params)
                message.Append(errorMessage + " ")
                message.Append(message_contents.ToString())
                Return False
            End If

            ' True is returned only when both the mix volume and the total vial volume pass their
            ' classifiers.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Method used to verify the mix with name
    ''' </summary>
    Public Function VerifyMixWithName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim message_contents As New StringBuilder
        ' The classifier object is cast to FieldData before its Value is used. CType throws
        ' InvalidCastException if the object registered under this key is not a FieldData.
        If CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Value.Verify(value, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            ' The raw string goes into the message unchanged, so the user sees exactly what was
            ' entered.
            msg_params(1) = value
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_WITH_SOLUTION, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Method used to verify the mix fraction
    ''' </summary>
    Public Function VerifyMixFraction(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim message_contents As New StringBuilder
        ' This follows the same pattern as the mix-with-name check, but uses the fraction
        ' classifier and its own message id.
        If CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Value.Verify(value, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            msg_params(1) = value
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_MIX_WITH_FRACTION, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Method used to verify the Stabilization Period
    ''' </summary>
    Public Function VerifyStabilizationPeriod(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim message_contents As New StringBuilder
        ' The stabilization period arrives as a string and is checked as-is; any parsing is left
        ' to the classifier's Verify.
        If CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            msg_params(1) = value
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILIZATION_PERIOD, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Method used to verify the adaptable wash solution.
    ''' </summary>
    Public Function VerifyAdaptableWashSolution(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim message_contents As New StringBuilder
        ' The adaptive wash solution name is checked against its own classifier, and the message
        ' id matches that classifier.
        If CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData).Value.Verify(value, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            msg_params(1) = value
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_ADAPTIVE_WASH_SOLUTION, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Method used to verify the adaptable wash value
    ''' </summary>
    Public Function VerifyAdaptableWashValue(ByVal value As Integer, ByVal message As StringBuilder) As Boolean
        Dim message_contents As New StringBuilder
        If CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData).Value.Verify(value, message_contents) = False Then

            Dim msg_params(1) As String
            msg_params(0) = GuiName
            ' Unlike the string checks, this value is an Integer, so it is formatted with the
            ' current culture before it goes into the message parameters.
            msg_params(1) = value.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_ADAPTIVE_WASH_VALUE, msg_params)
            message.Append(errorMessage + " ")
            message.Append(message_contents.ToString())
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Used to Populate Combo, Other List and Table Data in the GUI"

    ''' <summary>
    ''' Returns the possible kinjects settings
    ''' </summary>
    Public Function NumberOfKinjectSettings() As KeyValueList
        ' These three list functions pass configuration values straight through, so the GUI
        ' reflects whatever SampleConfiguration currently holds.
        Return SampleConfiguration.Instance.NumberOfKinjectSettings
    End Function

    ''' <summary>
    ''' Returns the default number of kinjects
    ''' </summary>
    Public Function GetDefaultNumberOfKinjects() As Integer
        Return SampleConfiguration.Instance.DefaultNumberOfKinjects
    End Function

    ''' <summary>
    ''' Returns max no. of concentrations per cycle
    ''' </summary>
    Public Function GetMaxNoOfConcPerCycle() As Integer
        Return SampleConfiguration.Instance.MaxNoOfConcPerCycle
    End Function

    ''' <summary>
    ''' Method for obtaining the different purposes according to the installed
    ''' options.
    ''' </summary>
    ''' <returns>A KeyValueList containing the purposes, in which the key is the
    ''' purpose and value is a pair (condensed name, tooltip)</returns>
    Public Function GetPurposes() As KeyValueList
        ' A SortedList keyed by each purpose's configured position puts the purposes in ascending
        ' position order. Two purposes with equal positions make Add throw ArgumentException.
        Dim purposes As New KeyValueList()
        Dim keyValueUnsortedList As New SortedList()

        ' All six purposes are inserted unconditionally; inclusion depends only on this list, not
        ' on any per-purpose flag read here.
        keyValueUnsortedList.Add(SampleConfiguration.Instance.QualityPurposePosition, _PURPOSE_QUALITY)
        keyValueUnsortedList.Add(SampleConfiguration.Instance.SpeedPurposePosition, _PURPOSE_SPEED)
        keyValueUnsortedList.Add(SampleConfiguration.Instance.KineticsPurposePosition, _PURPOSE_SCK)
        keyValueUnsortedList.Add(SampleConfiguration.Instance.ScreeningPurposePosition, _PURPOSE_SCREENING)
        keyValueUnsortedList.Add(SampleConfiguration.Instance.BindingLevelScreenPurposePosition, _PURPOSE_BINDING_LEVEL_SCREEN)
        keyValueUnsortedList.Add(SampleConfiguration.Instance.BufferInjectionPurposePosition, _PURPOSE_BUFFER_INJECTION)

        ' Takes in consideration the hidden values as well
        Dim position As String = ""
        ' For example, if Speed has position 1 and Quality has position 2, the KeyValueList
        ' receives Speed first and then Quality, each paired with its configured display name.
        For i As Integer = 0 To keyValueUnsortedList.Count - 1
            ' GetByIndex returns the stored value, which is the purpose identifier, not the
            ' position key, even though it is held in a variable called position.
            position = CStr(keyValueUnsortedList.GetByIndex(i))

            ' Each purpose identifier is mapped to its configured display name; a value matching
            ' no case would be skipped, but every value inserted above has a case.
            Select Case position
                Case _PURPOSE_QUALITY
                    purposes.Add(_PURPOSE_QUALITY, SampleConfiguration.Instance.QualityPurposeName)
                Case _PURPOSE_SPEED
                    purposes.Add(_PURPOSE_SPEED, SampleConfiguration.Instance.SpeedPurposeName)
                Case _PURPOSE_SCK
                    purposes.Add(_PURPOSE_SCK, SampleConfiguration.Instance.KineticsPurposeName)
                Case _PURPOSE_SCREENING
                    purposes.Add(_PURPOSE_SCREENING, SampleConfiguration.Instance.ScreeningPurposeName)
                Case _PURPOSE_BINDING_LEVEL_SCREEN
                    purposes.Add(_PURPOSE_BINDING_LEVEL_SCREEN, SampleConfiguration.Instance.BindingLevelScreenPurposeName)
                Case _PURPOSE_BUFFER_INJECTION
                    purposes.Add(_PURPOSE_BUFFER_INJECTION, SampleConfiguration.Instance.BufferInjectionPurposeName)
            End Select

        Next

        Return purposes
    End Function

    ''' <summary>
    ''' Return the default purpose value
    ''' </summary>
    Public Function GetDefaultPurpose() As String
        ' Only SCK, quality and speed are recognized as defaults. Any other configured default,
        ' such as screening, leaves the result as an empty string.
        Dim defaultPurpose As String = ""

        Select Case SampleConfiguration.Instance.DefaultPurpose
            Case _PURPOSE_SCK
                defaultPurpose = _PURPOSE_SCK
            Case _PURPOSE_QUALITY
                defaultPurpose = _PURPOSE_QUALITY
            Case _PURPOSE_SPEED
                defaultPurpose = _PURPOSE_SPEED
        End Select

        Return defaultPurpose
    End Function

    ''' <summary>
    ''' Returns the Quality purpose string, used in the command model.
    ''' This make possible to change the name of purpose in the command model,
    ''' without impact the whole implementation.
    ''' </summary>
    ''' <returns>The quality string, used for identify this purpose in the code</returns>
    Public Shared Function GetQualityPurpose() As String
        ' The purpose accessors are Shared, so callers can compare against purpose identifiers
        ' without a Sample instance, and only the constants need to change if an identifier is
        ' renamed.
        Return _PURPOSE_QUALITY
    End Function

    ''' <summary>
    ''' Returns the Speed purpose string, used in the command model.
    ''' This make possible to change the name of purpose in the command model,
    ''' without impact the whole implementation.
    ''' </summary>
    ''' <returns>The speed string, used for identify this purpose in the code</returns>
    Public Shared Function GetSpeedPurpose() As String
        Return _PURPOSE_SPEED
    End Function

    ''' <summary>
    ''' Returns the Kinetics purpose string, used in the command model.
    ''' This make possible to change the name of purpose in the command model,
    ''' without impact the whole implementation.
    ''' </summary>
    ''' <returns>The kinetics string, used for identify this purpose in the code</returns>
    Public Shared Function GetKineticsPurpose() As String
        Return _PURPOSE_SCK
    End Function

    ''' <summary>
    ''' The screening, binding level screen and buffer injection accessors follow the same pattern
    ''' as the three documented ones above.
    ''' </summary>
    Public Shared Function GetScreeningPurpose() As String
        Return _PURPOSE_SCREENING
    End Function

    Public Shared Function GetBindingLevelScreenPurpose() As String
        Return _PURPOSE_BINDING_LEVEL_SCREEN
    End Function

    Public Shared Function GetBufferInjectionPurpose() As String
        Return _PURPOSE_BUFFER_INJECTION
    End Function


    ''' <summary>
    ''' Return the list of columns to be displayed for each cycle
    ''' </summary>
    ''' <returns>listOfPredefinedColumns - list of columns to be displayed for each cycle</returns>
    Public Function GetPredefinedColumns() As KeyValueList

        Dim preColumnsArray As ArrayList
        Dim listOfPredefinedColumns As New KeyValueList
        ' The configured column names for the current EvaluationPurpose come back as an ArrayList
        ' in display order. A purpose with no entry yields Nothing, and the Count access below
        ' then throws NullReferenceException.
        preColumnsArray = CType(SampleConfiguration.Instance.EvalutionPurposesPredefinedList.ItemValue(EvaluationPurpose), ArrayList)
        Dim tempColName As String
        For cntPreCol As Integer = 0 To preColumnsArray.Count - 1
            tempColName = CStr(preColumnsArray(cntPreCol))
            ' Concentration columns are filtered by kinetics mode. The single concentration column
            ' appears only when single-cycle kinetics is off, and each per-injection column n
            ' appears only when it is on and at least n injections are set.
            Select Case tempColName
                Case PreDefinedColumnType.concentration.ToString()
                    If Not UseSingleCycleKinetics Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj1.ToString()
                    ' For example, with _numberOfKinjects = 3, Kinj1 through Kinj3 are kept and
                    ' Kinj4 through Kinj9 are dropped. With 0 injections, no per-injection column
                    ' appears.
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 1 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj2.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 2 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj3.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 3 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj4.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 4 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj5.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 5 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj6.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 6 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj7.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 7 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj8.ToString()
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 8 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                Case PreDefinedColumnType.concentrationKinj9.ToString()
                    ' This column is kept only when the count is exactly 9, rather than at least 9
                    ' as in the cases above.
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects = 9 Then
                        listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
                    End If
                ' Every other column named for the purpose is passed through unconditionally, with
                ' its display value looked up in PredefinedColumns.
                Case Else
                    listOfPredefinedColumns.Add(tempColName, SampleConfiguration.Instance.PredefinedColumns.ItemValue(CStr(preColumnsArray(cntPreCol))))
            End Select
        Next
        Return listOfPredefinedColumns
    End Function

    ''' <summary>
    ''' Return the list of columns and their valuetype to be displayed for each cycle
    ''' </summary>
    ''' <returns>listOfValueTypeColumns - list of valuetype for columns</returns>
    Public Function GetPredefinedColumnsValueType() As KeyValueList
        Dim tempCol As String
        Dim listOfValueTypeColumns As New KeyValueList

        ' The loop walks every predefined column rather than the filtered list from
        ' GetPredefinedColumns, so type information exists for every column whatever the purpose
        ' or kinetics mode.
        For cntPreCol As Integer = 0 To SampleConfiguration.Instance.PredefinedColumns.Count - 1
            ' Columns are read by index as DictionaryEntry, and the key is the column name that
            ' GetPredefinedColumns also uses.
            Dim columnElement As DictionaryEntry = SampleConfiguration.Instance.PredefinedColumns.Item(cntPreCol)
            tempCol = columnElement.Key.ToString()
            Select Case tempCol
                Case PreDefinedColumnType.concentration.ToString, _
                    PreDefinedColumnType.molecularWeight.ToString(), _
                    PreDefinedColumnType.dilutionFactor.ToString(), _
                    PreDefinedColumnType.concBCalibration.ToString(), _
                    PreDefinedColumnType.concAVariable.ToString(), _
                    PreDefinedColumnType.concBFix.ToString(), _
                    PreDefinedColumnType.conc1.ToString(), _
                    PreDefinedColumnType.conc2.ToString(), _
                    PreDefinedColumnType.mw1.ToString(), _
                    PreDefinedColumnType.mw2.ToString(), _
                    PreDefinedColumnType.diffCoeficient.ToString(), _
                    PreDefinedColumnType.concentrationKinj1.ToString(), _
                    PreDefinedColumnType.concentrationKinj2.ToString(), _
                    PreDefinedColumnType.concentrationKinj3.ToString(), _
                    PreDefinedColumnType.concentrationKinj4.ToString(), _
                    PreDefinedColumnType.concentrationKinj5.ToString(), _
                    PreDefinedColumnType.concentrationKinj6.ToString(), _
                    PreDefinedColumnType.concentrationKinj7.ToString(), _
                    PreDefinedColumnType.concentrationKinj8.ToString(), _
                    PreDefinedColumnType.concentrationKinj9.ToString()
                    ' Concentration, molecular weight, dilution factor, diffusion coefficient and
                    ' every per-injection concentration column are typed "Numeric".
                    listOfValueTypeColumns.Add(tempCol, "Numeric")
                Case Else
                    ' Any column not listed above, including ones added to configuration later,
                    ' defaults to "Text".
                    listOfValueTypeColumns.Add(tempCol, "Text")
            End Select
        Next
        Return listOfValueTypeColumns
    End Function

#End Region


#End Region

End Class
