' Holds the checks for the sample command's volume, time and flow-path settings, plus helpers that
' repair the flow path, register report points and render user-defined columns. Each Verify
' function gets its inputs from fieldList through the Get…Value helpers and from the command's
' data classifiers. It adds any failure text to the caller's message builder and returns 0 on pass
' or 1 on failure. The volume and time checks share one formula: volume = time × flow rate / 60.
' AddReportPoints reads XML report-point templates from SampleConfiguration, chosen by Purpose,
' and registers them on the cycle adapter of the current cycle reference.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement

Partial Public Class Sample
    Inherits BaseCommand

#Region "Data members"

    ' Static data

    ' DetectionList static data

#End Region

#Region "Specific verification help methods for object"

    ''' <summary>
    ''' Checks the volume used during solution A's first contact time against the range of the
    ''' first-volume system data. It is skipped when the first contact time or the flow is
    ''' user-defined, unless unconditionalVerification is set.
    ''' </summary>
    Private Function VerifySampleAFirstVolume(ByVal unconditionalVerification As Boolean, _
                                              ByVal messageSection As String, _
                                              ByVal messageKey As String, _
                                              ByVal fieldList As KeyValueList, _
                                              ByVal methodValues As KeyValueList, _
                                              ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
                                              ByRef message As Text.StringBuilder) As Integer
        Dim errorInfo As New System.Text.StringBuilder()
        Dim ok As Boolean = True
        errorInfo.Length = 0

        ' The grouping is (not A And not B) Or unconditional, so the check runs only when neither
        ' field is user-defined, or when it is forced. And does not short-circuit, so both
        ' IsFieldUserDefined calls always run.
        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)) And (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW))) Or unconditionalVerification = True Then
            Dim theFlowRate As Integer = GetFlowRateValue(fieldList)
            ' Worked example: a first contact time of 45 and a flow rate of 25 give 45 × 25 / 60 =
            ' 18.75, which CInt rounds to 19. CInt rounds exact halves to the even integer.
            Dim solutionAPreVolumeValue As Integer = CInt(GetSolutionAFirstContactTimeValue(fieldList) * theFlowRate / 60)
            ' Verify writes the range problem into errorInfo, and the message built below uses
            ' that text.
            If (DirectCast(GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_VOL), SystemData).Value.Verify(solutionAPreVolumeValue, errorInfo) = False) Then
                ok = False

                Dim text As String = MessageManager.Instance.GetMessageText(messageSection, messageKey, GuiName, CStr(solutionAPreVolumeValue))
                Dim text2 As String = MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, GuiName, CycleReference.name)
                ' One line per failure: the value text, then the range detail, then the text
                ' naming this command within the cycle. The line is appended, so messages from
                ' earlier checks stay in the builder.
                message.Append(text + " " + errorInfo.ToString() + " " + text2 + Environment.NewLine)
            End If
        End If
        If ok = True Then
            Return (0)
        Else
            Return (1)
        End If
    End Function

    ''' <summary>
    ''' Checks that the three phases together (A first contact, main contact, A second contact) fit
    ''' in the time that BufferInjectionMaxVolume allows at the current flow rate.
    ''' </summary>
    Private Function VerifyTotalMaxTimeABA(ByVal unconditionalVerification As Boolean, _
                                           ByVal messageSection As String, _
                                           ByVal messageKey As String, _
                                           ByVal fieldList As KeyValueList, _
                                           ByVal methodValues As KeyValueList, _
                                           ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
                                           ByRef message As Text.StringBuilder) As Integer
        Dim errorInfo As New System.Text.StringBuilder()
        Dim originalErrorString As String = String.Empty
        Dim ok As Boolean = True

        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)) And (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW))) Or unconditionalVerification = True Then
            Dim theFlowRate As Integer = GetFlowRateValue(fieldList)
            Dim solutionAFirstContactTime As Integer = GetSolutionAFirstContactTimeValue(fieldList)
            Dim contactTime As Integer = GetContactTimeValue(fieldList)
            Dim solutionASecondContactTime As Integer = GetSolutionASecondContactTimeValue(fieldList)
            Dim maxVolume As Integer = Me.BufferInjectionMaxVolume
            Dim timeToCheck As Integer = solutionAFirstContactTime + contactTime + solutionASecondContactTime
            ' Turns the volume limit into a time limit. Example: a max volume of 350 at flow 30
            ' gives 350 × 60 / 30 = 700, so phases of 100 + 200 + 300 = 600 pass. The division is
            ' floating point, and CInt rounds the result.
            Dim maxTime As Integer = CInt((maxVolume * 60) / theFlowRate)
            ' The limit is inclusive: a total exactly equal to maxTime passes.
            If timeToCheck > maxTime Then
                ' This message is formatted with the two numbers only. errorInfo stays empty here,
                ' so the appended line contains a blank range part.
                originalErrorString = MessageManager.Instance.GetMessageText(messageSection, messageKey, _
                                                      timeToCheck.ToString(), maxTime.ToString())
                Dim text2 As String = MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, GuiName, CycleReference.name)
                message.Append(originalErrorString + " " + errorInfo.ToString() + " " + text2 + Environment.NewLine)
                ok = False
            End If
        End If
        If ok = True Then
            Return (0)
        Else
            Return (1)
        End If
    End Function

    ''' <summary>
    ''' Does the same limit check as VerifyTotalMaxTimeABA, but compares volumes instead of times.
    ''' The total volume is kept as a Double, so fractions are not rounded before the comparison.
    ''' </summary>
    Private Function VerifyTotalMaxVolumeABA(ByVal unconditionalVerification As Boolean, _
                                             ByVal messageSection As String, _
                                             ByVal messageKey As String, _
                                             ByVal fieldList As KeyValueList, _
                                             ByVal methodValues As KeyValueList, _
                                             ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
                                             ByRef message As Text.StringBuilder) As Integer
        Dim errorInfo As New System.Text.StringBuilder()
        Dim originalErrorString As String = String.Empty
        Dim ok As Boolean = True

        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)) And (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW))) Or unconditionalVerification = True Then
            Dim theFlowRate As Integer = GetFlowRateValue(fieldList)
            Dim solutionAFirstContactTime As Integer = GetSolutionAFirstContactTimeValue(fieldList)
            Dim contactTime As Integer = GetContactTimeValue(fieldList)
            Dim solutionASecondContactTime As Integer = GetSolutionASecondContactTimeValue(fieldList)
            Dim maxVolume As Integer = Me.BufferInjectionMaxVolume
            ' Example: phases of 100 + 200 + 300 at flow 30 give 600 × 30 / 60 = 300.0, which is
            ' then compared with BufferInjectionMaxVolume. The sum and the product use Integer
            ' arithmetic before the floating-point division.
            Dim volume As Double = (solutionAFirstContactTime + contactTime + solutionASecondContactTime) * theFlowRate / 60
            ' The check is strict, so a volume equal to the maximum passes.
            If volume > maxVolume Then
                ok = False
                ' volume.ToString() can show a fractional part, for example 18.75, because the
                ' value is not rounded.
                originalErrorString = MessageManager.Instance.GetMessageText(messageSection, messageKey, GuiName, _
                                                      volume.ToString(), maxVolume.ToString())
                Dim text As String = MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, GuiName, CycleReference.name)
                message.Append(originalErrorString + " " + errorInfo.ToString() + " " + text + Environment.NewLine)
            End If
        End If
        If ok = True Then
            Return (0)
        Else
            Return (1)
        End If
    End Function

    ''' <summary>
    ''' Runs two checks in sequence. The first is the mix volume from the contact time. Only if that
    ''' passes does it check the total mix volume, which adds the injection overfills and a
    ''' dead-volume allowance. The gating fields are contact time, flow and mix-with-fraction. Each
    ''' check has its own message key.
    ''' </summary>
    Private Function VerifyMixVolumes(ByVal unconditionalVerification As Boolean, _
                                      ByVal messageSection As String, _
                                      ByVal solutionMessageKey As String, ByVal mixMessageKey As String, _
                                      ByVal fieldList As KeyValueList, _
                                      ByVal methodValues As KeyValueList, _
                                      ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
                                      ByRef message As Text.StringBuilder) As Integer
        Dim errorInfo As New System.Text.StringBuilder()
        Dim ok As Boolean = True
        errorInfo.Length = 0
        Dim text As String

        ' All three fields must not be user-defined for the check to run, unless
        ' unconditionalVerification forces it.
        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME)) And (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW)) And (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_MIX_WITH_FRACTION))) Or unconditionalVerification = True Then
            Dim theFlowRate As Integer = GetFlowRateValue(fieldList)
            ' Example: a contact time of 120 at flow 30 gives 120 × 30 / 60 = 60.
            Dim solutionMixVolume As Integer = CInt(GetContactTimeValue(fieldList) * theFlowRate / 60)
            If (DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData).Value.Verify(solutionMixVolume, errorInfo) = False) Then
                ok = False

                text = MessageManager.Instance.GetMessageText(messageSection, solutionMessageKey, GuiName, CStr(solutionMixVolume))
                message.Append(text + " " + errorInfo.ToString() + Environment.NewLine)
            End If
            ' The total check is skipped after a mix-volume failure, so at most one line is
            ' appended per call.
            If (ok = True) Then
                Dim fractionValue As Integer
                Dim mixWithFractionField As FieldData = DirectCast(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
                ' A variable field takes its value from fieldList under the field's Id, converted
                ' from text with CInt. Otherwise the command's own MixWithFraction property is
                ' used.
                If mixWithFractionField.IsVariable = True Then
                    fractionValue = CInt(CStr(fieldList.ItemValue(mixWithFractionField.Id)))
                Else
                    fractionValue = Me.MixWithFraction
                End If
                Dim overfillKinject2Size As Integer
                Dim overfillKinject1Size As Integer
                ' The quality and SCK purposes read the overfill sizes for "Kinject", and every
                ' other purpose reads them for "Inject". Both the index-2 and index-1 overfills
                ' are fetched.
                If (Purpose.Equals(_PURPOSE_QUALITY) OrElse Purpose.Equals(_PURPOSE_SCK)) Then
                    overfillKinject2Size = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 2)
                    overfillKinject1Size = MethodManager.Instance.CmdIfcReader.GetOverfill("Kinject", 1)
                Else
                    overfillKinject2Size = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 2)
                    overfillKinject1Size = MethodManager.Instance.CmdIfcReader.GetOverfill("Inject", 1)
                End If

                ' The total is the mix volume plus both overfills plus the fixed dead-volume
                ' constant. All terms are Integer.
                Dim totalMixVolumeParameter As Integer = solutionMixVolume + overfillKinject2Size + overfillKinject1Size + _GUESSED_DEADVOLUME_IN_MIX_VIAL

                ' errorInfo is reused from the first check. It reaches this point only when that
                ' check passed, so it holds no earlier failure text.
                If (DirectCast(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData).Value.Verify(totalMixVolumeParameter, errorInfo) = False) Then
                    ok = False

                    text = MessageManager.Instance.GetMessageText(messageSection, mixMessageKey, GuiName, CStr(totalMixVolumeParameter))
                    message.Append(text + " " + errorInfo.ToString() + Environment.NewLine)
                End If
            End If
        End If
        If ok = True Then
            Return (0)
        Else
            Return (1)
        End If
    End Function

    ''' <summary>
    ''' Checks that the flow path stored in the flow-path field is one of the values
    ''' GetCurrentFlowPathValues currently offers.
    ''' </summary>
    Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, _
                                    ByVal messageSection As String, _
                                    ByVal messageKey As String, _
                                    ByVal fieldList As KeyValueList, _
                                    ByVal methodValues As KeyValueList, _
                                    ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
                                    ByRef message As Text.StringBuilder) As Integer
        Dim errorInfo As New System.Text.StringBuilder()
        Dim ok As Boolean = True
        errorInfo.Length = 0
        Dim text As String
        ' The value is read from the field's stored StringValue before the gating test, so the
        ' casts run even when the check is skipped.
        Dim theFlowPath As String = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

        ' Only the flow-path field itself gates this check.
        If (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH)) Or unconditionalVerification = True Then
            ' Contains on the returned collection decides the match, so the comparison rules are
            ' those of that collection.
            If (GetCurrentFlowPathValues().Contains(theFlowPath) = False) Then
                ok = False

                text = MessageManager.Instance.GetMessageText(messageSection, messageKey, GuiName, theFlowPath)
                message.Append(text + " " + errorInfo.ToString() + Environment.NewLine)
            End If
        End If
        If ok = True Then
            Return (0)
        Else
            Return (1)
        End If
    End Function

#End Region

#Region "Private help methods for object"

    ''' <summary>
    ''' Resets Me.FlowPath when it is not among the current allowed values, choosing a replacement
    ''' from the detection mode. A valid flow path is left unchanged.
    ''' </summary>
    Private Sub EnsureValidFlowPath()
        If (GetCurrentFlowPathValues().Contains(Me.FlowPath) = False) Then
            ' Ensure flow path exist and matches the detection: single forces "-", dual forces "Both", multi forces "1,2,3,4"
            Dim dvDetection As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            ' All three detection comparisons ignore case. If the detection value matches none of
            ' them, FlowPath keeps its invalid value.
            If (String.Compare(dvDetection.Value.ToString(), _DETECTION_SINGLE, StringComparison.OrdinalIgnoreCase) = 0) Then
                Me.FlowPath = "-"
            ElseIf (String.Compare(dvDetection.Value.ToString(), _DETECTION_DUAL, StringComparison.OrdinalIgnoreCase) = 0) Then
                Me.FlowPath = "Both"
            ElseIf (String.Compare(dvDetection.Value.ToString(), _DETECTION_MULTI, StringComparison.OrdinalIgnoreCase) = 0) Then
                Me.FlowPath = _FLOWPATH_MERGED_INJECTION
            End If
        End If
    End Sub

    ''' <summary>
    ''' Registers report points on the cycle adapter of this command's cycle reference. The
    ''' templates are XML nodes selected by Purpose. In single-cycle kinetics the templates are
    ''' repeated for each concentration. A name that already exists on the adapter gets a numeric
    ''' suffix.
    ''' </summary>
    Private Sub AddReportPoints()
        Dim reportPoint As Xml.XmlNode
        Dim reportPointList As ArrayList
        Dim reportPointName As System.Text.StringBuilder
        Dim realReportPointName As String = ""
        Dim defaultTime As Integer
        Dim defaultBeforeAfter As CycleAdapter.TypeBeforeAfter
        Dim defaultStartEnd As CycleAdapter.TypeStartEnd
        Dim defaultCommandPart As String
        Dim defaultWindow As Integer
        Dim defaultBaseLine As CycleAdapter.TypeBaseLine
        ' The cycle adapter is fetched once by the cycle reference Id, and every report point
        ' below is added to it.
        Dim theCycleAdapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)
        Dim addReportPoint As Boolean

        ' Report points depend on the purpose
        Select Case Purpose
            Case _PURPOSE_BINDING_LEVEL_SCREEN
                reportPointList = SampleConfiguration.Instance.ReportPointsBindingLevelScreening

            Case _PURPOSE_SCREENING
                reportPointList = SampleConfiguration.Instance.ReportPointsCleanScreen

            Case _PURPOSE_BUFFER_INJECTION
                reportPointList = SampleConfiguration.Instance.ReportPointsBufferInjection

            ' Any purpose not listed, including quality and kinetics purposes, uses the
            ' speed/quality/kinetics template list.
            Case Else
                reportPointList = SampleConfiguration.Instance.ReportPointsSpeedQualityKinetics
        End Select

        ' Add new report points according to "predefined" reportPoints from SampleConfiguration.Instance.ReportPointsXXX
        If (UseSingleCycleKinetics) Then
            Dim index2 As Integer
            ' Concentrations are numbered from 1. If _numberOfKinjects is below 1, the loop body
            ' never runs and no report points are added.
            For index2 = 1 To _numberOfKinjects
                Dim index As Integer
                For index = 0 To reportPointList.Count - 1
                    addReportPoint = True
                    reportPoint = DirectCast(reportPointList(index), Xml.XmlNode)
                    reportPointName = New System.Text.StringBuilder(reportPoint.Attributes("name").Value)

                    ' Only the first concentration will produce a new reportPoint called baseline
                    If (String.Compare(reportPointName.ToString(), "baseline", StringComparison.OrdinalIgnoreCase) = 0) Then
                        ' Example: with the templates "baseline" and "stability" and 3
                        ' concentrations, the names produced are baseline, stability, stability_2
                        ' and stability_3. The baseline comparison ignores case.
                        If (index2 > 1) Then
                            addReportPoint = False
                        End If
                    Else
                        If (index2 > 1) Then
                            reportPointName.Append("_" & index2)
                        End If
                    End If
                    If (addReportPoint) Then
                        defaultTime = CInt(reportPoint.Attributes("time").Value)
                        ' BEFORE or AFTER command
                        If (String.Compare(reportPoint.Attributes("beforeAfter").Value, "BEFORE", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultBeforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
                        ElseIf (String.Compare(reportPoint.Attributes("beforeAfter").Value, "AFTER", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultBeforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
                        Else
                            ' A value other than BEFORE or AFTER is stored as -1 cast to the enum.
                            ' The same happens with START/END and YES/NO below.
                            defaultBeforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
                        End If
                        ' START or END cycle point
                        If (String.Compare(reportPoint.Attributes("startEnd").Value, "START", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultStartEnd = CycleAdapter.TypeStartEnd.injectStart
                        ElseIf (String.Compare(reportPoint.Attributes("startEnd").Value, "END", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultStartEnd = CycleAdapter.TypeStartEnd.injectEnd
                        Else
                            defaultStartEnd = CType(-1, CycleAdapter.TypeStartEnd)
                        End If
                        ' In kinetics mode the template's commandPart attribute is ignored. The
                        ' concentration number is used instead.
                        defaultCommandPart = " - Concentration " & index2
                        defaultWindow = CInt(reportPoint.Attributes("window").Value)
                        If (String.Compare(reportPoint.Attributes("baseline").Value, "YES", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultBaseLine = CycleAdapter.TypeBaseLine.YES
                        ElseIf (String.Compare(reportPoint.Attributes("baseline").Value, "NO", StringComparison.OrdinalIgnoreCase) = 0) Then
                            defaultBaseLine = CycleAdapter.TypeBaseLine.NO
                        Else
                            defaultBaseLine = CType(-1, CycleAdapter.TypeBaseLine)
                        End If

                        ' Finds a free name: it tries the plain name first, then appends _2, _3
                        ' and so on. Example: if "stability_2" is taken, it tries "stability_2_2"
                        ' next. The loop ends only when ReportPointNameExist returns False.
                        Dim validName As Boolean = False
                        Dim reportPointIndex As Integer = 1
                        While (validName = False)
                            If (reportPointIndex = 1) Then
                                If (theCycleAdapter.ReportPointNameExist(reportPointName.ToString()) = False) Then
                                    validName = True
                                    realReportPointName = reportPointName.ToString()
                                Else
                                    reportPointIndex += 1
                                End If
                            Else
                                If (theCycleAdapter.ReportPointNameExist(reportPointName.ToString() & "_" & reportPointIndex) = False) Then
                                    validName = True
                                    realReportPointName = reportPointName.ToString() & "_" & reportPointIndex
                                Else
                                    reportPointIndex += 1
                                End If
                            End If
                        End While
                        ' The trailing Nothing is passed for the adapter's last parameter. Me.Id
                        ' and GuiName tie the point to this command.
                        theCycleAdapter.AddReportPoint(realReportPointName, defaultTime, defaultBeforeAfter, defaultStartEnd, Me.Id, Me.GuiName, defaultCommandPart, defaultWindow, defaultBaseLine, Nothing)
                    End If
                Next
            Next
        Else
            ' Without single-cycle kinetics, each template is added once, using its own
            ' commandPart attribute.
            Dim index As Integer
            For index = 0 To reportPointList.Count - 1
                reportPoint = DirectCast(reportPointList(index), Xml.XmlNode)
                reportPointName = New System.Text.StringBuilder(reportPoint.Attributes("name").Value)
                defaultTime = CInt(reportPoint.Attributes("time").Value)
                ' BEFORE or AFTER command
                If (String.Compare(reportPoint.Attributes("beforeAfter").Value, "BEFORE", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultBeforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
                ElseIf (String.Compare(reportPoint.Attributes("beforeAfter").Value, "AFTER", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultBeforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
                Else
                    defaultBeforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
                End If
                ' START or END cycle point
                If (String.Compare(reportPoint.Attributes("startEnd").Value, "START", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultStartEnd = CycleAdapter.TypeStartEnd.injectStart
                ElseIf (String.Compare(reportPoint.Attributes("startEnd").Value, "END", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultStartEnd = CycleAdapter.TypeStartEnd.injectEnd
                Else
                    defaultStartEnd = CType(-1, CycleAdapter.TypeStartEnd)
                End If
                defaultCommandPart = reportPoint.Attributes("commandPart").Value
                defaultWindow = CInt(reportPoint.Attributes("window").Value)
                If (String.Compare(reportPoint.Attributes("baseline").Value, "YES", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultBaseLine = CycleAdapter.TypeBaseLine.YES
                ElseIf (String.Compare(reportPoint.Attributes("baseline").Value, "NO", StringComparison.OrdinalIgnoreCase) = 0) Then
                    defaultBaseLine = CycleAdapter.TypeBaseLine.NO
                Else
                    defaultBaseLine = CType(-1, CycleAdapter.TypeBaseLine)
                End If

                ' This uses the same free-name search as the kinetics branch. Names added earlier
                ' in this loop count as existing, so a repeated template name gets a suffix.
                Dim validName As Boolean = False
                Dim reportPointIndex As Integer = 1
                While (validName = False)
                    If (reportPointIndex = 1) Then
                        If (theCycleAdapter.ReportPointNameExist(reportPointName.ToString()) = False) Then
                            validName = True
                            realReportPointName = reportPointName.ToString()
                        Else
                            reportPointIndex += 1
                        End If
                    Else
                        If (theCycleAdapter.ReportPointNameExist(reportPointName.ToString() & "_" & reportPointIndex) = False) Then
                            validName = True
                            realReportPointName = reportPointName.ToString() & "_" & reportPointIndex
                        Else
                            reportPointIndex += 1
                        End If
                    End If
                End While
                theCycleAdapter.AddReportPoint(realReportPointName, defaultTime, defaultBeforeAfter, defaultStartEnd, Me.Id, Me.GuiName, defaultCommandPart, defaultWindow, defaultBaseLine, Nothing)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds one text line per user-defined column, in collection order. Each line starts with a
    ''' newline, so a non-empty result begins with a line break and an empty collection returns "".
    ''' </summary>
    Private Function GetUserDefinedColumnsContent(ByVal commandValues As KeyValueList) As String
        Dim content As String = ""
        Dim anUserDefineColumn As String
        Dim dataClassifierId As String
        Dim columnText As System.Text.StringBuilder
        Dim identifier As String

        For index As Integer = 0 To Me.UserDefinedColumns.Count - 1
            anUserDefineColumn = DirectCast(Me.UserDefinedColumns.Item(index).Value, UserDefinedValues).VariableName
            ' The column's variable name is resolved to its data classifier, and that classifier's
            ' Id is the key used to look up the value in commandValues.
            dataClassifierId = GetDataClassifierObject(anUserDefineColumn).Id
            identifier = Name & " " & CStr(Me.NameIdentifier)
            ' The header is the command Name, its NameIdentifier and the column key, separated by
            ' spaces.
            columnText = New System.Text.StringBuilder(identifier & " " & Me.UserDefinedColumns.Item(index).Key.ToString())
            ' A unit is added only for predefined columns. Concentration types (both enum
            ' spellings are accepted) get the method's concentration unit, molecule-weight types
            ' get the molecular-weight unit, and any other type gets none.
            If DirectCast(Me.UserDefinedColumns.Item(index).Value, UserDefinedValues).PredefinedColumn = True Then
                If (GetDataClassifierObject(anUserDefineColumn).DynamicDataDescriptor.TypeOfData = DynamicDataType.CONCENTRATION OrElse _
                    GetDataClassifierObject(anUserDefineColumn).DynamicDataDescriptor.TypeOfData = DynamicDataType.Concentration) Then

                    columnText.Append(" (" & MethodManager.Instance.MethodSettingConcentrationUnitValue & ")")

                ElseIf (GetDataClassifierObject(anUserDefineColumn).DynamicDataDescriptor.TypeOfData = DynamicDataType.MoleculeWeight) Then
                    columnText.Append(" (" & MethodManager.Instance.MethodSettingMoleculeWeightUnitValue & ")")
                End If
            End If
            ' The value follows a "!" separator. Example: Name "Sample", identifier 2, key "Conc",
            ' unit U and value 10 give "Sample 2 Conc (U)!10".
            columnText.Append("!" & CStr(commandValues.ItemValue(dataClassifierId)))

            content += Environment.NewLine & columnText.ToString()
        Next
        Return (content)
    End Function

#End Region


End Class
