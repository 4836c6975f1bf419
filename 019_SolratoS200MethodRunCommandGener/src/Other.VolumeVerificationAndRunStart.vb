Option Strict On
Option Explicit On

Imports System
Imports System.Collections
Imports System.Text

Imports System.Xml

Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Imports Solrato.S200.MethodRun.CommandGeneral.OtherConstants
Imports Solrato.S200.MethodRun.CommandGeneral.OtherConfiguration

Partial Public Class Other
    Inherits BaseCommand

#Region "Verify"

    'some commands share a solution1 volume verification part.
    'and because of that we shared that verification part.
    Private Function VerifySolution1Volume( _
        ByVal unconditionalVerification As Boolean, _
        ByVal messageSection As String, _
        ByVal messageKey As String, _
        ByVal fieldList As KeyValueList, _
        ByVal methodValues As KeyValueList, _
        ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
        ByRef message As StringBuilder _
    ) As Integer

        ' Checks that the solution 1 volume derived from flow and contact time fits the VOL
        ' limits. A field marked IsVariable is read from fieldList by its Id. Any other field
        ' is read from this command's own property. Failure text is appended to message, so
        ' repeated calls accumulate messages there.
        Dim verifyMessage As String
        Dim fieldItem As FieldData
        Dim flow As Integer
        Dim contactTimeValue As Integer
        Dim calculatedVol As Integer

        Dim buffer As New StringBuilder
        Dim successfulVerification As Boolean = True
        Dim verifyCalculatedValue As Boolean

        buffer.Length = 0

        'only do verification if no field for volume is a variable of method data. 
        'these values will be verified in verify method data elsewhere.
        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME)) And _
            (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW))) Or _
            unconditionalVerification Then

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
            If fieldItem.IsVariable Then
                ' The stored value must be numeric text, or CInt throws InvalidCastException.
                flow = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                flow = FlowRate
            End If

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
            If fieldItem.IsVariable Then
                contactTimeValue = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                contactTimeValue = ContactTime
            End If

            ' The volume is contact time times flow divided by 60. For example, 120 * 30 / 60
            ' gives 60. The product is an Integer multiplication, so it must fit in Integer
            ' before "/" makes it a Double. CInt then rounds halves to even, so 7.5 becomes 8
            ' and 2.5 becomes 2.
            calculatedVol = CInt((contactTimeValue * flow) / 60)

            With CType(GetDataClassifierObject(_DYN_DATA_VOL), SystemData).Value
                verifyCalculatedValue = .Verify(calculatedVol, buffer)
            End With

            If Not verifyCalculatedValue Then
                successfulVerification = False
                ' Only the solution 1 message ends with the text naming the cycle. The
                ' solution 2 and mix messages carry the value and the Verify explanation only.
                verifyMessage = MessageManager.Instance.GetMessageText(messageSection, messageKey, GuiName, CStr(calculatedVol))
                message.Append(verifyMessage & " " _
                               & buffer.ToString & " " _
                               & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, GuiName, CycleReference.name) & Environment.NewLine)
            End If

        End If

        ' 0 means the check passed or was skipped, and 1 means a message was appended.
        If (successfulVerification) Then
            Return 0
        Else
            Return 1
        End If

    End Function
    ''' <summary>
    ''' Same check as VerifySolution1Volume, but for solution 2. It uses CONTACT_TIME2 and
    ''' ContactTime2, with the shared flow, against the VOL2 limits.
    ''' </summary>
    Private Function VerifySolution2Volume( _
        ByVal unconditionalVerification As Boolean, _
        ByVal messageSection As String, _
        ByVal messageKey As String, _
        ByVal fieldList As KeyValueList, _
        ByVal methodValues As KeyValueList, _
        ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
        ByRef message As StringBuilder _
    ) As Integer

        Dim verifyMessage As String
        Dim fieldItem As FieldData
        Dim flow As Integer
        Dim contactTimeValue As Integer
        Dim calculatedVol As Integer

        Dim buffer As New StringBuilder
        Dim successfulVerification As Boolean = True
        Dim verifyCalculatedValue As Boolean

        buffer.Length = 0

        'only do verification if no field for volume is a variable of method data. 
        'these values will be verified in verify method data elsewhere.
        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME2)) And _
            (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW))) Or _
            unconditionalVerification Then

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
            If fieldItem.IsVariable Then
                flow = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                flow = FlowRate
            End If

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2), FieldData)
            If fieldItem.IsVariable Then
                contactTimeValue = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                contactTimeValue = ContactTime2
            End If

            calculatedVol = CInt((contactTimeValue * flow) / 60)

            With CType(GetDataClassifierObject(_DYN_DATA_VOL2), SystemData).Value
                verifyCalculatedValue = .Verify(calculatedVol, buffer)
            End With

            If Not verifyCalculatedValue Then
                successfulVerification = False
                verifyMessage = MessageManager.Instance.GetMessageText(messageSection, messageKey, GuiName, CStr(calculatedVol))
                message.Append(verifyMessage & " " _
                               & buffer.ToString & Environment.NewLine)
            End If

        End If

        If (successfulVerification) Then
            Return 0
        Else
            Return 1
        End If

    End Function

    'some commands share the mixvol and totalmixvol verification part.
    'and because of that we sharedthat verification part.
    Private Function VerifyMixVolumes( _
        ByVal unconditionalVerification As Boolean, _
        ByVal messageSection As String, _
        ByVal solutionMessageKey As String, _
        ByVal mixMessageKey As String, _
        ByVal mixWithMessageKey As String, _
        ByVal fieldList As KeyValueList, _
        ByVal methodValues As KeyValueList, _
        ByVal userDefinedVariables As Collections.Specialized.StringCollection, _
        ByRef message As StringBuilder _
    ) As Integer

        ' Checks the mix volume (contact time and flow) against MIX_VOL, then the total mix
        ' volume including overfills against TOTAL_MIX_VOL. Returns 0 on success and 1 on
        ' failure.
        Dim verifyMessage As String
        Dim fieldItem As FieldData
        Dim flow As Integer
        Dim contactTimeValue As Integer
        Dim calculatedVol As Integer
        Dim mixWith As Integer
        Dim washpreOverfill As Integer
        Dim washPostOverfill As Integer

        Dim buffer As New StringBuilder
        Dim successfulVerification As Boolean = True
        Dim verifyCalculatedValue As Boolean

        buffer.Length = 0

        'only do verification if no field for volume is a variable of method data. 
        'these values will be verified in verify method data elsewhere.
        If ((Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_CONTACT_TIME)) And _
            (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW)) And _
            (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_MIX_WITH_FRACTION))) Or _
            unconditionalVerification Then

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData)
            If fieldItem.IsVariable Then
                flow = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                flow = FlowRate
            End If

            fieldItem = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData)
            If fieldItem.IsVariable Then
                contactTimeValue = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
            Else
                contactTimeValue = ContactTime
            End If

            calculatedVol = CInt((contactTimeValue * flow) / 60)

            With CType(GetDataClassifierObject(_DYN_DATA_MIX_VOL), SystemData).Value
                verifyCalculatedValue = .Verify(calculatedVol, buffer)
            End With

            If Not verifyCalculatedValue Then
                successfulVerification = False
                verifyMessage = MessageManager.Instance.GetMessageText(messageSection, mixMessageKey, GuiName, CStr(calculatedVol))
                message.Append(verifyMessage & " " _
                               & buffer.ToString & Environment.NewLine)
            End If

            ' The total mix volume is checked only when the mix volume passed, so one call
            ' appends at most one message. The total mix volume failure uses mixWithMessageKey.
            If successfulVerification Then
                fieldItem = CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData)
                If fieldItem.IsVariable Then
                    mixWith = CInt(CStr(fieldList.ItemValue(fieldItem.Id)))
                Else
                    mixWith = MixWithFraction
                End If

                ' The overfills are taken from the QUALITY command only for the Quality
                ' purpose. Every other purpose uses the SPEED command's overfills.
                If Purpose.Equals(_PURPOSE_QUALITY) Then
                    washPostOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 2)
                    washpreOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_QUALITY, 1)
                Else
                    washPostOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 2)
                    washpreOverfill = MethodManager.Instance.CmdIfcReader.GetOverfill(_COMMAND_SPEED, 1)
                End If

                'mixVol + washpreOverfill + washpostOverfill + 10 
                calculatedVol = calculatedVol + washPostOverfill + washpreOverfill + 10
                ' At this point calculatedVol holds the total mix volume: mix volume + post
                ' overfill + pre overfill + 10. For example, 60 + 20 + 15 + 10 gives 105.
                With CType(GetDataClassifierObject(_DYN_DATA_TOTAL_MIX_VOL), SystemData).Value
                    verifyCalculatedValue = .Verify(calculatedVol, buffer)
                End With

                If Not verifyCalculatedValue Then
                    successfulVerification = False
                    verifyMessage = MessageManager.Instance.GetMessageText(messageSection, mixWithMessageKey, GuiName, CStr(calculatedVol), CStr(mixWith))
                    message.Append(verifyMessage & " " _
                                   & buffer.ToString & Environment.NewLine)
                End If

            End If

        End If

        If (successfulVerification) Then
            Return 0
        Else
            Return 1
        End If

    End Function

#End Region


#Region "BEGIN_RUN_COMMAND"

    ''' <summary>
    ''' Replaces a flow path that is not in the currently valid values with a default that
    ''' depends on the detection mode. If the detection value matches none of the three modes,
    ''' FlowPath is left unchanged.
    ''' </summary>
    Private Sub EnsureValidFlowPath()
        Dim flowPathValuePresentInValidValues As Boolean
        Dim flowPathValue As String

        flowPathValue = CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        flowPathValuePresentInValidValues = GetCurrentFlowPathValues().Contains(flowPathValue)

        If Not flowPathValuePresentInValidValues Then
            Dim detection As DataClassifierBase

            detection = _detectionAdapter.GetDetectionValue("Detection")

            ' The detection value is upper-cased before the comparison, so the mode constants
            ' match only if they are upper case.
            If detection.Value.ToString.ToUpper.Equals(_DETECTION_SINGLE) Then
                Me.FlowPath = "-"

            ElseIf detection.Value.ToString.ToUpper.Equals(_DETECTION_DUAL) Then
                Me.FlowPath = "Both"

            ElseIf detection.Value.ToString.ToUpper.Equals(_DETECTION_MULTI) Then

                'The given flowpath value is NOT valid. If only for example flowpath 1 is available and flowpath 2 is configured,
                'the aller study will need to be changed. Solution: in case the given flowpath is not available, set the flowpath
                'on all four flowpathes.
                Me.FlowPath = "1,2,3,4"
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds the configured report points to the cycle of this command. Each point's name is
    ''' made unique within the cycle by adding a numeric suffix when needed.
    ''' </summary>
    Private Sub AddReportPoints()

        Dim node As XmlNode
        Dim reportPointName As String
        Dim uniqueReportPointName As String = ""

        Dim time As Integer
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter
        Dim startEnd As CycleAdapter.TypeStartEnd
        Dim cmdPart As String
        Dim window As Integer
        Dim baseLine As CycleAdapter.TypeBaseLine


        Dim currentCycleAdapter As CycleAdapter
        Dim reportPoints As ArrayList

        ' Only the CoInject purpose uses the co-inject list and a mixing step the mix-inject list.
        ' Every other step gets the general list.
        If Purpose.Equals(_PURPOSE_COINJECT) Then
            reportPoints = OtherConfiguration.Instance.CoInjectReportPoints
        ElseIf UseMix Then
            reportPoints = OtherConfiguration.Instance.MixInjectReportPoints
        Else
            reportPoints = OtherConfiguration.Instance.GeneralReportPoints
        End If

        currentCycleAdapter = MethodManager.Instance.FetchCycleAdapter(CycleReference.Id)

        For index As Integer = 0 To reportPoints.Count - 1

            ' Every node must have all seven attributes. A missing one returns Nothing, and
            ' reading its Value throws NullReferenceException.
            node = CType(reportPoints.Item(index), XmlNode)

            'get the reportpoint's name 
            reportPointName = node.Attributes("name").Value

            'the time is expected to be a number (see validation of config file)
            time = CInt(node.Attributes("time").Value)

            If node.Attributes("beforeAfter").Value.ToUpper.Equals("BEFORE") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
            ElseIf node.Attributes("beforeAfter").Value.ToUpper.Equals("AFTER") Then
                beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
            Else
                ' A value other than BEFORE or AFTER is passed on as -1. The same applies to
                ' startEnd and baseline. All three comparisons ignore case.
                beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
            End If

            If node.Attributes("startEnd").Value.ToUpper.Equals("START") Then
                startEnd = CycleAdapter.TypeStartEnd.injectStart
            ElseIf node.Attributes("startEnd").Value.ToUpper.Equals("END") Then
                startEnd = CycleAdapter.TypeStartEnd.injectEnd
            Else
                startEnd = CType(-1, CycleAdapter.TypeStartEnd)
            End If

            cmdPart = node.Attributes("commandPart").Value

            'the window is expected to be a number (see validation of config file)
            window = CInt(node.Attributes("window").Value)

            If node.Attributes("baseline").Value.ToUpper.Equals("YES") Then
                baseLine = CycleAdapter.TypeBaseLine.Yes
            ElseIf node.Attributes("baseline").Value.ToUpper.Equals("NO") Then
                baseLine = CycleAdapter.TypeBaseLine.No
            Else
                baseLine = CType(-1, CycleAdapter.TypeBaseLine)
            End If

            Dim freeNameFound As Boolean = False
            Dim counter As Integer = 1

            'find out whether there are reportpoints which start with name, first take "name" then continue with "name_1", "name_2", . . .
            'first search "name"
            'if not found take "name_1"
            'if not found take "name_2"
            'if not found take . . .
            'loop search until notfound is true and exit then
            'this is to avoid having duplicate reportpointnames, 
            'in case report point with "name" has to be moved to a different place 
            'and a new report point with "name" is added from the componentspalette
            'in this case there is a problem if the added reportpoint has the name "name", knowing that in the 
            'method template there is already a reportpoint with name "name"
            'to solve this problem the added report point needs to have a different name. 
            'the solution is to give the added report point the name "name_1"
            Do Until freeNameFound

                ' The first suffix tried is "_2", not "_1", because the counter is already 2
                ' when the suffixed name is first built. For example, with "Peak" and "Peak_2"
                ' in the cycle the new point becomes "Peak_3". The loop ends only once a name
                ' not yet in the cycle is found.
                If counter = 1 Then
                    'find out, if a report point exists with name "name"
                    If Not currentCycleAdapter.ReportPointNameExist(reportPointName) Then
                        freeNameFound = True
                        uniqueReportPointName = reportPointName
                    Else
                        counter += 1
                    End If
                Else
                    'find out whether a report point with for example "name_1" exists
                    If Not currentCycleAdapter.ReportPointNameExist(reportPointName & "_" & CStr(counter)) Then
                        freeNameFound = True
                        uniqueReportPointName = reportPointName & "_" & CStr(counter)
                    Else
                        counter += 1
                    End If
                End If
            Loop

            ' Me.Id and GuiName tie the new point to this command.
            currentCycleAdapter.AddReportPoint(uniqueReportPointName, time, _
                                        beforeAfter, startEnd, _
                                        Me.Id, GuiName, cmdPart, window, baseLine, _
                                        Nothing)

        Next

    End Sub

    ''' <summary>
    ''' Narrows the Quality, Speed and CoInject constraint lists to the instrument's ranges. A
    ''' minimum is only raised and a maximum only lowered, so configured limits are never
    ''' widened. The lists belong to the shared OtherConfiguration.Instance and are changed in
    ''' place, so every later reader sees the narrowed values.
    ''' </summary>
    Private Sub AdjustConfigurationLimits()
        Dim flowStart, flowEnd, volStart, volEnd, contactTimeMaxSec, mixMin, mixMax As Integer
        Dim washpreStart, washpreEnd As Integer
        Dim constraints As Solrato.MethodRun.Util.KeyValueList


        '''''''''''''''
        ' QUALITY
        '''''''''''''''

        constraints = Solrato.S200.MethodRun.CommandGeneral.OtherConfiguration.Instance.ConstraintsQuality

        ' The same clamping is repeated for Speed and CoInject, with the volume and time
        ' ranges taken from each purpose's own command.
        MethodManager.Instance.CmdIfcReader.GetFlowRange(flowStart, flowEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < flowStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = flowStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)) > flowEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_FLOW) = flowEnd
        End If


        ' The allowed volume is the overlap of the WASHPOS part 1 range and this command's
        ' part 2 range. For example, 10–500 and 20–250 give 20–250.
        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_WASHPOS, washpreStart, washpreEnd, 1)
        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_QUALITY, volStart, volEnd, 2)
        'Get the overall limits on volume by checking: 
        '1) Overfill on solution 1
        '2) Normal command data range
        If washpreStart > volStart Then
            volStart = washpreStart
        End If
        If washpreEnd < volEnd Then
            volEnd = washpreEnd
        End If

        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_VOLUME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_VOLUME) = volEnd
        End If


        'Calculate the max contact time based on flow and volume
        flowStart = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
        ' The maximum contact time is the time needed to fill the maximum volume at the
        ' slowest allowed flow: floor(MAX_VOLUME * 60 / MIN_FLOW). For example, 250 * 60 / 10
        ' gives 1500. It reads the already clamped MIN_FLOW and MAX_VOLUME, so the flow and
        ' volume steps above must run first. A MIN_FLOW of 0 yields Infinity, and CInt then
        ' throws OverflowException.
        contactTimeMaxSec = CInt(Math.Floor(CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60 / flowStart))

        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contactTimeMaxSec Then
            constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contactTimeMaxSec
        End If


        ' From here on, volStart and volEnd hold time ranges, not volumes. The same reuse
        ' applies to the mix volume range further down.
        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_QUALITY, volStart, volEnd, 1)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = volEnd
        End If


        ' The stabilization period is bounded by the WAIT command's time range, and the same
        ' range is applied to all three purposes.
        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_WAIT, volStart, volEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = volEnd
        End If


        ' The mix fraction and total mix volume limits are narrowed only for Quality and
        ' Speed. The CoInject list gets no mix limits.
        MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_MIX, _COMMAND_MIX_RATIO, mixMin, mixMax)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FRACTION)) < mixMin Then
            constraints.ItemValue(_CONSTRAINT_MIN_FRACTION) = mixMin
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FRACTION)) > mixMax Then
            constraints.ItemValue(_CONSTRAINT_MAX_FRACTION) = mixMax
        End If


        MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_MIX, _COMMAND_MIX_VOLUME, volStart, volEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME) = volEnd
        End If


        '''''''''''''''
        ' SPEED
        '''''''''''''''

        constraints = Solrato.S200.MethodRun.CommandGeneral.OtherConfiguration.Instance.ConstraintsSpeed

        MethodManager.Instance.CmdIfcReader.GetFlowRange(flowStart, flowEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < flowStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = flowStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)) > flowEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_FLOW) = flowEnd
        End If


        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_WASHPOS, washpreStart, washpreEnd, 1)
        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_SPEED, volStart, volEnd, 2)
        'Get the overall limits on volume by checking: 
        '1) Overfill on solution 1
        '2) Normal command data range
        If washpreStart > volStart Then
            volStart = washpreStart
        End If
        If washpreEnd < volEnd Then
            volEnd = washpreEnd
        End If

        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_VOLUME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_VOLUME) = volEnd
        End If


        'Calculate the max contact time based on flow and volume
        flowStart = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
        contactTimeMaxSec = CInt(Math.Floor(CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60 / flowStart))

        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contactTimeMaxSec Then
            constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contactTimeMaxSec
        End If


        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_SPEED, volStart, volEnd, 1)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = volEnd
        End If


        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_WAIT, volStart, volEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = volEnd
        End If


        MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_MIX, _COMMAND_MIX_RATIO, mixMin, mixMax)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FRACTION)) < mixMin Then
            constraints.ItemValue(_CONSTRAINT_MIN_FRACTION) = mixMin
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FRACTION)) > mixMax Then
            constraints.ItemValue(_CONSTRAINT_MAX_FRACTION) = mixMax
        End If


        MethodManager.Instance.CmdIfcReader.GetDefinedParameterIntegerRange(_COMMAND_MIX, _COMMAND_MIX_VOLUME, volStart, volEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_TOTAL_MIX_VOLUME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_TOTAL_MIX_VOLUME) = volEnd
        End If


        '''''''''''''''
        ' COINJECT
        '''''''''''''''

        constraints = Solrato.S200.MethodRun.CommandGeneral.OtherConfiguration.Instance.ConstraintsCoInject

        MethodManager.Instance.CmdIfcReader.GetFlowRange(flowStart, flowEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < flowStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = flowStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOW)) > flowEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_FLOW) = flowEnd
        End If


        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_WASHPOS, washpreStart, washpreEnd, 1)
        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_COINJECT, volStart, volEnd, 2)
        'Get the overall limits on volume by checking: 
        '1) Overfill on solution 1
        '2) Normal command data range
        If washpreStart > volStart Then
            volStart = washpreStart
        End If
        If washpreEnd < volEnd Then
            volEnd = washpreEnd
        End If

        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_VOLUME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_VOLUME) = volEnd
        End If


        'Calculate the max contact time based on flow and volume
        flowStart = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
        contactTimeMaxSec = CInt(Math.Floor(CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME)) * 60 / flowStart))

        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME)) > contactTimeMaxSec Then
            constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME) = contactTimeMaxSec
        End If


        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_WASHPOS, washpreStart, washpreEnd, 1)
        ' The second co-inject solution uses part 4 of the COINJECT volume range, again
        ' intersected with the WASHPOS part 1 range. The result goes into the MIN_VOLUME2 and
        ' MAX_VOLUME2 limits.
        MethodManager.Instance.CmdIfcReader.GetVolRange(_COMMAND_COINJECT, volStart, volEnd, 4)
        'Get the overall limits on volume by checking: 
        '1) Overfill on solution 1
        '2) Normal command data range
        If washpreStart > volStart Then
            volStart = washpreStart
        End If
        If washpreEnd < volEnd Then
            volEnd = washpreEnd
        End If

        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME2)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_VOLUME2) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME2)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_VOLUME2) = volEnd
        End If


        'Calculate the max contact time based on flow and volume
        flowStart = CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW))
        ' MAX_CONTACT_TIME2 is derived from MAX_VOLUME2 and the same clamped MIN_FLOW as the
        ' first solution. The same rules apply, including the throw when MIN_FLOW is 0.
        contactTimeMaxSec = CInt(Math.Floor(CInt(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME2)) * 60 / flowStart))

        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME2)) > contactTimeMaxSec Then
            constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME2) = contactTimeMaxSec
        End If


        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_COINJECT, volStart, volEnd, 1)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME) = volEnd
        End If


        MethodManager.Instance.CmdIfcReader.GetTimeRange(_COMMAND_WAIT, volStart, volEnd)
        'Adjust min limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD)) < volStart Then
            constraints.ItemValue(_CONSTRAINT_MIN_STABILIZATION_PERIOD) = volStart
        End If
        'Adjust max limit
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD)) > volEnd Then
            constraints.ItemValue(_CONSTRAINT_MAX_STABILIZATION_PERIOD) = volEnd
        End If

    End Sub

#End Region


End Class
