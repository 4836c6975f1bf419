' Computes and describes the settings of one run command whose Purpose selects quality, speed or
' co-injection handling, with optional mix, predip, dissociation, extra wash and stabilization
' steps. GetCalculatedSystemDataValues takes each field either from the per-cycle commandValues
' row, when its classifier IsVariable, or from the command's fixed property. From these it derives
' volumes, overfills, predip names and end times and stores them under classifier Ids, reading
' fixed overfills from MethodManager.Instance.CmdIfcReader. GetCommandDetails and
' GetCommandSummary turn the same fields into display text, with the varies-by-cycle text in place
' of any variable value, and GetFieldByEnum maps a field type to its classifier object.
#Region "Usings"

Imports System.Collections.Specialized
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
#End Region

Partial Public Class Other
    Inherits BaseCommand

#Region "Constants"

#End Region

    ''' <summary>
    ''' Returns one entry per derived value, keyed by the Id of the system data classifier it fills.
    ''' Which keys appear depends on UseMix, Purpose, Predip, Predip2, UseDissociationTime and
    ''' UseExtraWash. methodValues is not read here. Every volume or overfill that is not derived
    ''' from flow and time comes from GetOverfill or GetCalculatedVolume, called with a command
    ''' constant and an integer index.
    ''' </summary>
    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList

        Dim calculationResults As New KeyValueList
        ' Locals start at zero, so ct2 and dt stay 0 when their branches are skipped, and the
        ' end-time sums below rely on that.
        Dim flow, ct, ct2, ctSystem, dt As Integer
        Dim endDistime, endCoInjectTime As Integer
        Dim flowID, ctID, ct2ID, dtID, endDistimeID, extraWashOverfillID As String
        Dim extraWashWithVolumeID, mixSolution As String
        Dim mfID, mvID, predipVolumeID As String
        Dim mvoID, totMvID, totMvOID, commandNameID, predipSolutionName As String
        Dim solutionSelectionID As String
        Dim overFill, mixOverFill, commandVol As Integer


        ' get the flow
        If CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).IsVariable = True Then
            ' A variable field takes its value from this cycle's row, looked up by the field's Id;
            ' CInt throws if the cell cannot be converted to an integer.
            flowID = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Id
            flow = CInt(commandValues.ItemValue(flowID))
        Else
            ' A fixed field uses the value set on the command itself.
            flow = FlowRate
        End If

        ' get the contact time
        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable = True Then
            ctID = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
            ct = CInt(commandValues.ItemValue(ctID))
        Else
            ct = ContactTime
        End If

        ' get the system volume
        ctSystem = flow * ct / 60

        ' ctSystem, set above as flow * ct / 60, is the first contact volume. The division is
        ' floating point and the result is rounded into the Integer with halves going to the even
        ' value: flow 30 and ct 120 give 60, while flow 10 and ct 39 give 6.5 and store 6.
        If UseMix Then

            ' set overfill
            mvoID = CType(GetDataClassifierObject(_DYN_DATA_MIX_OVERFILL), SystemData).Id
            ' In the mix path any Purpose other than quality, co-injection included, takes the
            ' speed indices.
            If Purpose.Equals(_PURPOSE_QUALITY) Then
                ' mixOverFill sums indices 2 and 1 of the purpose command with index 5 of the mix
                ' command; it is stored as the mix overfill and reused in totVol below.
                mixOverFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 2) + _
                              MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 1) + _
                              MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5)
            Else
                mixOverFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 2) + _
                              MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 1) + _
                              MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5)
            End If
            calculationResults.Add(mvoID, mixOverFill)

            ' set mix vial overfill
            totMvOID = CType(GetDataClassifierObject(_DYN_DATA_MIX_VIAL_OVERFILL), SystemData).Id
            ' Index 5 of the mix command alone is the mix vial overfill, which is also part of
            ' mixOverFill.
            calculationResults.Add(totMvOID, MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5))

            ' Set contact volume overfill
            ctID = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id
            ' In the mix path the contact overfill is mix index 2 plus mix index 1, whatever the
            ' Purpose.
            overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 2)
            commandVol = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 1)
            overFill = overFill + commandVol
            calculationResults.Add(ctID, overFill)

            ' set mix volume overfill
            mfID = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_OVERFILL), SystemData).Id
            commandVol = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 4)
            ' With predip, mix index 3 is left out of the mix-with overfill and is reported
            ' instead as the predip volume at the end of this branch, so it is counted in only one
            ' of the two.
            If Predip Then
                overFill = 0
            Else
                overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 3)
            End If
            ' For example, mix index 4 = 12 and index 3 = 8 give 20 without predip, and 12 with
            ' predip.
            commandVol = commandVol + overFill
            calculationResults.Add(mfID, commandVol)

            ' set mix volume
            mvID = CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData).Id
            ' The mix volume is the contact volume ctSystem unchanged.
            commandVol = ctSystem
            calculationResults.Add(mvID, commandVol)

            If Purpose.Equals(_PURPOSE_QUALITY) Then
                commandVol = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 1)
            Else
                commandVol = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 1)
            End If
            ' Expanding mixOverFill, mix index 5 cancels, so totVol is ctSystem plus purpose
            ' indices 2 and 1 plus 20. Example: ctSystem 60, quality index 2 = 10, index 1 = 5 and
            ' mix index 5 = 15 give mixOverFill 30 and totVol 60 + 30 + 20 - 15 = 95.
            Dim totVol As Integer = ctSystem + mixOverFill + 20 - MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 5)
            totMvID = CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData).Id
            calculationResults.Add(totMvID, totVol)

            Dim callValue As String
            Dim mixWith As Integer

            ' mix fraction
            Dim fraction As Integer
            ' The mix fraction comes from the cycle row when variable, otherwise from
            ' MixWithFraction; it becomes the Ratio part of the calculation request.
            If CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).IsVariable = True Then
                ' get variables from method
                mfID = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Id
                fraction = CInt(commandValues.ItemValue(mfID))
            Else
                fraction = MixWithFraction
            End If

            ' get the calculated values
            callValue = "Volume=" & totVol & ";Ratio=" & fraction
            ' callValue has the form "Volume=95;Ratio=50" for totVol 95 and fraction 50. The same
            ' string goes to mix indices 2 and 4, which give the mix-with volume and the volume
            ' written just below.
            mixWith = MethodManager.Instance.CmdIfcReader.GetCalculatedVolume(_COMMAND_MIX, 2, callValue)
            commandVol = MethodManager.Instance.CmdIfcReader.GetCalculatedVolume(_COMMAND_MIX, 4, callValue)

            'set mix with volume
            mvID = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_VOL), SystemData).Id
            ' mvID holds the Id of several classifiers in turn; each Add uses whichever Id was
            ' assigned just before it.
            calculationResults.Add(mvID, mixWith)

            'set volume
            mvID = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Id
            calculationResults.Add(mvID, commandVol)

            ' set commands
            commandNameID = CType(GetDataClassifierObject(_DYN_DATA_MIX_SOLUTION), SystemData).Id
            ' Mix mode reports the fixed command name "Mix" as its mix solution.
            calculationResults.Add(commandNameID, "Mix")

            'handle solution names
            If Predip Then
                'handle solution1 name
                If CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).IsVariable = True Then
                    mixSolution = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Id
                    ' The predip name is the mix-with solution, from the row or from
                    ' MixWithSolution, with " (predip)" appended; unlike the non-mix path, no
                    ' user-defined column text is added.
                    predipSolutionName = CStr(commandValues.ItemValue(mixSolution)) & " (predip)"
                Else
                    predipSolutionName = MixWithSolution & " (predip)"
                End If

                solutionSelectionID = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION), SystemData).Id
                calculationResults.Add(solutionSelectionID, predipSolutionName)

                ' set volume predip
                predipVolumeID = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_PREDIP_VOLUME), SystemData).Id
                ' The predip volume is mix index 3, the part removed from the mix-with overfill
                ' above.
                calculationResults.Add(predipVolumeID, _
                                       MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_MIX, 3))
            End If
        Else
            ' set overfill
            ctID = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL), SystemData).Id

            ' Without mix, overfill is index 2 of the purpose's command, plus index 1 only when
            ' there is no predip; with predip, index 1 becomes the predip volume below. Any
            ' Purpose other than quality and speed uses the co-injection command here.
            If Purpose.Equals(_PURPOSE_QUALITY) Then
                overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 2)
                If Not Predip Then
                    overFill = overFill + MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 1)
                End If
            ElseIf Purpose.Equals(_PURPOSE_SPEED) Then
                overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 2)
                If Not Predip Then
                    overFill = overFill + MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 1)
                End If
            Else
                overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 2)
                If Not Predip Then
                    overFill = overFill + MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 1)
                End If
            End If
            calculationResults.Add(ctID, overFill)

            ' set volume
            mvID = CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Id
            ' The contact volume from the first contact time is stored as the volume.
            calculationResults.Add(mvID, ctSystem)

            'set solution
            'check and see if predip is enabled
            If Predip Then
                'handle solution1 name
                If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable = True Then
                    solutionSelectionID = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Id
                    ' Predip solution names get " (predip)" followed by the text
                    ' GetUserDefinedColumnsContent builds from this row.
                    predipSolutionName = CStr(commandValues.ItemValue(solutionSelectionID)) & " (predip)" & GetUserDefinedColumnsContent(commandValues)
                Else
                    predipSolutionName = SolutionName & " (predip)" & GetUserDefinedColumnsContent(commandValues)
                End If

                'set solution
                solutionSelectionID = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION), SystemData).Id
                calculationResults.Add(solutionSelectionID, predipSolutionName)

                ' set volume predip
                predipVolumeID = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME), SystemData).Id
                ' The predip volume is index 1 of the same command whose index 2 formed the
                ' overfill, matching the part left out of it.
                If Purpose.Equals(_PURPOSE_QUALITY) Then
                    overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 1)
                ElseIf Purpose.Equals(_PURPOSE_SPEED) Then
                    overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 1)
                Else
                    overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 1)
                End If
                calculationResults.Add(predipVolumeID, overFill)
            End If

            ' handle second solution overfill and volume
            If Purpose.Equals(_PURPOSE_COINJECT) Then
                ' get the contact time
                If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData).IsVariable = True Then
                    ct2ID = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData).Id
                    ct2 = CInt(commandValues.ItemValue(ct2ID))
                Else
                    ct2 = ContactTime2
                End If
                ' ctSystem is overwritten with the second solution's contact volume; the first
                ' volume was already stored under its own key.
                ctSystem = flow * ct2 / 60

                ctID = CType(GetDataClassifierObject(_DYN_DATA_OVERFILL2), SystemData).Id
                ' The second solution uses co-injection indices 4 and 3 the way the first uses 2
                ' and 1, with Predip2 deciding whether index 3 goes into the overfill or into the
                ' predip volume.
                overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 4)
                If Not Predip2 Then
                    overFill = overFill + MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 3)
                End If
                calculationResults.Add(ctID, overFill)

                ' set volume
                mvID = CType(GetDataClassifierObject(_DYN_DATA_VOL2), SystemData).Id
                calculationResults.Add(mvID, ctSystem)

                'set solution
                'check and see if predip is enabled
                If Predip2 Then
                    'handle solution2 name if predip is used
                    If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData).IsVariable = True Then
                        ctID = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData).Id
                        ' The second predip name is built like the first, from the row value or
                        ' SolutionName2, plus " (predip)" and the user-defined column text.
                        predipSolutionName = CStr(commandValues.ItemValue(ctID)) & " (predip)" & GetUserDefinedColumnsContent(commandValues)
                    Else
                        predipSolutionName = SolutionName2 & " (predip)" & GetUserDefinedColumnsContent(commandValues)
                    End If

                    mvID = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_SOLUTION_2), SystemData).Id
                    calculationResults.Add(mvID, predipSolutionName)

                    ' set volume predip
                    predipVolumeID = CType(GetDataClassifierObject(_DYN_DATA_PREDIP_VOLUME_2), SystemData).Id
                    overFill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COINJECT, 3)
                    calculationResults.Add(predipVolumeID, overFill)
                End If
            End If
        End If

        If Purpose.Equals(_PURPOSE_COINJECT) Then
            ' The co-injection end time is the sum of both contact times, e.g. 120 + 60 = 180. ct2
            ' is set only in the non-mix branch, so with UseMix this adds 0.
            endCoInjectTime = ct + ct2

            'set coinject end time
            mvID = CType(GetDataClassifierObject(_DYN_DATA_RPT_COINJECT_END_TIME), SystemData).Id
            calculationResults.Add(mvID, endCoInjectTime)
        End If

        ' get the dissociation time
        If UseDissociationTime Then
            If CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).IsVariable = True Then
                dtID = CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Id
                ' The dissociation value is converted to a string first and then to an integer.
                dt = CInt(CStr(commandValues.ItemValue(dtID)))
            Else
                dt = DissociationTime
            End If
        End If
        ' set dissociation time
        If Purpose.Equals(_PURPOSE_COINJECT) Then
            ' The dissociation end is counted from the end of the whole contact phase: with ct
            ' 120, ct2 60 and dt 300 a co-injection gives 480, and other purposes give 120 + 300 =
            ' 420. Without UseDissociationTime dt is 0, so the end time equals the contact end.
            endDistime = endCoInjectTime + dt
        Else
            endDistime = ct + dt
        End If

        ' The dissociation end time is written even when UseDissociationTime is off.
        endDistimeID = CType(GetDataClassifierObject(_DYN_DATA_RPT_DISSOCIATION_END_TIME), SystemData).Id
        calculationResults.Add(endDistimeID, endDistime)


        ' Extra wash always reports volume 0; its overfill is index 1 of the co-injection wash
        ' position command for co-injection, otherwise of the wash position command.
        If UseExtraWash Then
            ' calculate the extra wash
            extraWashWithVolumeID = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_VOLUME), SystemData).Id
            calculationResults.Add(extraWashWithVolumeID, 0)

            extraWashOverfillID = CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_OVERFILL), SystemData).Id
            If Purpose.Equals(_PURPOSE_COINJECT) Then
                calculationResults.Add(extraWashOverfillID, MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_COWASHPOS, 1))
            Else
                calculationResults.Add(extraWashOverfillID, MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_WASHPOS, 1))
            End If

        End If

        ' The key set varies with the flags above, so callers cannot expect every key to be
        ' present.
        Return calculationResults

    End Function
    ''' <summary>
    ''' Any field type without a Case here returns Nothing, so callers must handle a null result.
    ''' </summary>
    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
        Dim returnValue As DataClassifierBase = Nothing

        Select Case enumType

            Case FieldDataType.solution
                returnValue = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)

            Case FieldDataType.solution2
                returnValue = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)

            Case FieldDataType.flowRate
                returnValue = GetDataClassifierObject(_DYN_DATA_FLOW)

            Case FieldDataType.contactTime
                returnValue = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)

            Case FieldDataType.dissociationTime
                returnValue = GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)

            Case FieldDataType.extraWashWith
                returnValue = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)

            Case FieldDataType.stabilizationPeriod
                returnValue = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)

        End Select

        Return returnValue
    End Function

    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
        ' This command returns no specific information, whatever the inputs.
        Return Nothing
    End Function

    ''' <summary>
    ''' Each line is "label: value", with the label taken from the classifier's UiText, in a fixed
    ''' order: type, solutions, contact times, flow, flow path, dissociation, predip, mix, extra
    ''' wash, stabilization, then user-defined columns. Second-solution lines appear only for
    ''' co-injection.
    ''' </summary>
    Public Overrides Function GetCommandDetails() As StringCollection
        Dim commandDetails As New StringCollection

        ' The type line shows the text that GetPurposes() holds under the current Purpose key.
        commandDetails.Add($"Type: {CStr(GetPurposes().ItemValue(Purpose))}")
        ' name
        Dim fieldInfo As FieldData
        ' The classifier is assigned to a FieldData variable, which requires it to be a FieldData
        ' at run time; another type throws InvalidCastException.
        fieldInfo = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
        If fieldInfo.IsVariable = True Then
            commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
        Else
            commandDetails.Add($"{fieldInfo.UiText}: {SolutionName}")
        End If

        If Purpose.Equals(_PURPOSE_COINJECT) Then
            ' name 2
            fieldInfo = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            If fieldInfo.IsVariable = True Then
                commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
            Else
                commandDetails.Add($"{fieldInfo.UiText}: {SolutionName2}")
            End If
        End If

        ' contact time
        fieldInfo = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
        If fieldInfo.IsVariable = True Then
            commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
        Else
            commandDetails.Add($"{fieldInfo.UiText}: {ContactTime}")
        End If

        If Purpose.Equals(_PURPOSE_COINJECT) Then
            ' contact time 2
            fieldInfo = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2)
            If fieldInfo.IsVariable = True Then
                commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
            Else
                commandDetails.Add($"{fieldInfo.UiText}: {ContactTime2}")
            End If
        End If

        ' flow rate
        fieldInfo = GetDataClassifierObject(_DYN_DATA_FLOW)
        If fieldInfo.IsVariable = True Then
            commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
        Else
            commandDetails.Add($"{fieldInfo.UiText}: {FlowRate}")
        End If

        ' flow path
        fieldInfo = GetDataClassifierObject(_DYN_DATA_FLOW_PATH)
        If fieldInfo.IsVariable = True Then
            commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
        Else
            commandDetails.Add($"{fieldInfo.UiText}: {FlowPath}")
        End If

        ' dissociation time
        If UseDissociationTime Then
            ' The dissociation line is left out entirely when unused, whereas mix, extra wash and
            ' stabilization print a "No" line instead.
            fieldInfo = GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
            If fieldInfo.IsVariable = True Then
                commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
            Else
                commandDetails.Add($"{fieldInfo.UiText}: {DissociationTime}")
            End If
        End If

        'predip
        If Purpose.Equals(_PURPOSE_COINJECT) Then
            'predip
            If Predip Then
                ' Co-injection lists a predip flag for each solution; other purposes list a single
                ' Predip line.
                commandDetails.Add("Predip first solution: Yes")
            Else
                commandDetails.Add("Predip first solution: No")
            End If

            'predip
            If Predip2 Then
                commandDetails.Add("Predip second solution: Yes")
            Else
                commandDetails.Add("Predip second solution: No")
            End If
        Else
            If Predip Then
                commandDetails.Add("Predip: Yes")
            Else
                commandDetails.Add("Predip: No")
            End If
        End If

        'handle mix if quality or speed
        If Purpose.Equals(_PURPOSE_QUALITY) Or Purpose.Equals(_PURPOSE_SPEED) Then
            ' Mix lines appear only for quality and speed; co-injection shows nothing about mix
            ' even if UseMix is set.
            If UseMix = True Then
                '   Solution
                fieldInfo = GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)
                If fieldInfo.IsVariable = True Then
                    commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
                Else
                    commandDetails.Add($"{fieldInfo.UiText}: {MixWithSolution}")
                End If

                '   Fraction
                fieldInfo = GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION)
                If fieldInfo.IsVariable = True Then
                    commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
                Else
                    commandDetails.Add($"{fieldInfo.UiText}: {MixWithFraction}")
                End If
            Else
                commandDetails.Add("Mix: No")
            End If

        End If

        ' Extra wash
        If UseExtraWash = True Then
            fieldInfo = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            If fieldInfo.IsVariable = True Then
                commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
            Else
                commandDetails.Add($"{fieldInfo.UiText}: {ExtraWashWith}")
            End If
        Else
            commandDetails.Add("Extra wash: No")
        End If

        ' stabilization time
        If UseStabilizationPeriod = True Then
            fieldInfo = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
            If fieldInfo.IsVariable = True Then
                commandDetails.Add($"{fieldInfo.UiText}: {_TEXT_VARIES_BY_CYCLE}")
            Else
                commandDetails.Add($"{fieldInfo.UiText}: {StabilizationPeriod}")
            End If
        Else
            commandDetails.Add("Stabilization period: No")
        End If

        ' Each user-defined column is listed by its key and always shown with the varies-by-cycle
        ' text, never a fixed value.
        For i = 0 To UserDefinedColumns.Count - 1
            Dim IDColumn As String = CStr(UserDefinedColumns.Item(i).Key)
            commandDetails.Add($"{IDColumn}: {_TEXT_VARIES_BY_CYCLE}")
        Next

        Return commandDetails
    End Function

    ''' <summary>
    ''' The summary lists the solution and contact time, then the second solution and contact time
    ''' for co-injection, then the dissociation time, with an "s" after each fixed time. Every part
    ''' except the dissociation time is followed by _TEXT_SUMMARY_SEPARATOR, so without dissociation
    ''' the string ends with a separator. Example: SolutionName "A", ContactTime 120 and
    ''' DissociationTime 300, not co-injection, give "A", separator, "120s", separator, "300s".
    ''' </summary>
    Public Overrides Function GetCommandSummary() As String
        Dim summary As String
        If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).IsVariable = True Then
            summary = _TEXT_VARIES_BY_CYCLE & _TEXT_SUMMARY_SEPARATOR
        Else
            summary = SolutionName & _TEXT_SUMMARY_SEPARATOR
        End If

        If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).IsVariable = True Then
            summary = $"{summary}{_TEXT_VARIES_BY_CYCLE}{_TEXT_SUMMARY_SEPARATOR}"
        Else
            summary = $"{summary}{ContactTime}s{_TEXT_SUMMARY_SEPARATOR}"
        End If

        If Purpose.Equals(_PURPOSE_COINJECT) Then
            If CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData).IsVariable = True Then
                summary = $"{summary}{_TEXT_VARIES_BY_CYCLE}{_TEXT_SUMMARY_SEPARATOR}"
            Else
                summary = $"{summary}{SolutionName2}{_TEXT_SUMMARY_SEPARATOR}"
            End If

            If CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData).IsVariable = True Then
                summary = $"{summary}{_TEXT_VARIES_BY_CYCLE}{_TEXT_SUMMARY_SEPARATOR}"
            Else
                summary = $"{summary}{ContactTime2}s{_TEXT_SUMMARY_SEPARATOR}"
            End If
        End If

        If UseDissociationTime Then
            If CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).IsVariable = True Then
                summary = $"{summary}{_TEXT_VARIES_BY_CYCLE}"
            Else
                summary = $"{summary}{DissociationTime}s"
            End If
        End If

        Return summary
    End Function


End Class
