Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Imports Solrato.Math.ValueConversion
Imports Solrato.S200.SharedModules
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.DataFilter

Namespace RunData

    ' Represents a cycle during a run in the instrument
    Friend Class CycleRunItem

#Region "Variables"

        ' Represents a cycle item in this cycle
        Private _cycle As CycleItem

        ' List of RunItem.RunCurveItem
        Private _runCurves As Hashtable

        ' Last cycle time for Filtering (not filtered data)
        Private _lastXnotFiltered As New Dictionary(Of Integer, Double)

        ' True if flushing of the filtered sensorgram has been made
        Private _sensorgramFilteringFlushed As Boolean = False

        ' List of RunItem.PendingKeywordItem
        Private _runKeywords As New ArrayList

        ' We must wait to add report point since we must first
        ' get events that has happened before. 
        ' Key = uniqeu report point id, value=PendingReportPointItem
        Private _pendingReportPoints As New Hashtable

        ' Report points that has been handled. (are no longer pending)
        ' Key = uniqeu report point id, value=PendingReportPointItem
        Private _handledReportPoints As New Hashtable

        ''' <summary>
        ''' Counts of pending report and area points that are not yet handled. UnlockAprog is raised
        ''' when both are zero.
        ''' </summary>
        Private _pendingReportPointCount As Integer = 0

        Private _pendingAreaPoints As New Hashtable
        Private _pendingAreaPointCount As Integer = 0

        ' Key referencepoint id, value ReferencePointItem
        Private _referencePoints As New Hashtable

        ' Reference subtraction 
        Private _referenceSubtractionSettings As String = ""
        Private _referenceSubtractions As ArrayList


        'Dead volume compensation
        Private _isDeadVolumeCompensationAvailable As Boolean
        ''' <summary>
        ''' The injection id queues are FIFO lists joined by line feed, so one entry may itself hold
        ''' a comma-separated list of substances.
        ''' </summary>
        Private Const _INJECTID_SEPARATOR As String = vbLf

        Private _injectionStartIds As String = ""
        Private _injectionEndIds As String = ""
        Private _injectionDissociationIds As String = ""
        Private _injectionDissociationPending As Boolean = False

        ''' <summary>
        ''' The key is the injection id including its sequence character, and the value is the next
        ''' sequence number to hand out.
        ''' </summary>
        Private _injectionIdSequenceNrs As New Hashtable()
        Private _currentFlowpath As String = ""
        ''' <summary>
        ''' Stays -1 until the instrument reports a flow.
        ''' </summary>
        Private _currentFlow As Double = -1
        Private _deadVolumeTimeCorrectionList As New ArrayList

        Private _areInitialCycleEventsPresent As Boolean = False

        Private Shared _log As log4net.ILog
        Private Shared _InstrumentSWLog As log4net.ILog
#End Region

#Region "Constants"

        ' The time xaxis reference Id that are not saved in the bdata cycle
        Private Const _TIME_XAXIS_ID As Integer = 1

#End Region

#Region "Events"
        Public Delegate Sub ReportPointFinishedEventHandler(ByVal id As Integer)
        Public Event ReportPointFinished As ReportPointFinishedEventHandler

        ' Used to Update time correction
        Public Event UnlockAprog()

        Public Delegate Sub UpdateTimeCorrectionEventHandler(ByVal timeCorrectionItem As DeadVolumeTimeCorrectionItem)
        Public Event UpdateTimeCorrection As UpdateTimeCorrectionEventHandler

#End Region

#Region "Properties"
        Public ReadOnly Property DeadVolumeTimeCorrectionList() As ArrayList
            Get
                ' Returns the live list, which grows as flowpath and flow events arrive.
                Return _deadVolumeTimeCorrectionList
            End Get
        End Property

        Friend ReadOnly Property CurrentFlowpath() As String
            Get
                Return _currentFlowpath
            End Get
        End Property
        Friend Property AreInitialCycleEventsPresent() As Boolean
            Get
                Return _areInitialCycleEventsPresent
            End Get
            Set(ByVal value As Boolean)
                _areInitialCycleEventsPresent = value
            End Set
        End Property
#End Region

#Region "Construction"
        ' Initializes by adding the events from reference points
        ' and run keywords.
        Friend Sub New(ByVal cycle As CycleItem)
            MyBase.new()
            _cycle = cycle
            _runCurves = New Hashtable
            _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
            _InstrumentSWLog = Solrato.LogManagement.LogManager.GetLogger("InstrumentSWLog")
            ' Read once when the cycle is created. Reference subtraction uses this value for the
            ' whole cycle.
            _isDeadVolumeCompensationAvailable = InstrumentManager.Instance.InstrumentConfiguration.IFC.IsDeadVolumeCompensationAvailable()
        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' Records the time of each flowpath or flow change, together with the flow and flowpath
        ''' then in force, and raises UpdateTimeCorrection. Nothing is recorded before a flowpath is
        ''' known.
        ''' </summary>
        Private Sub AddDeadVolumeTimeCorrection(ByVal eventTime As Double)

            If _currentFlowpath Is Nothing Then
                Return
            End If
            If _currentFlowpath = "" Then
                Return
            End If
            If _currentFlow < 0 Then Return
            Dim timeCorrectionItem As New DeadVolumeTimeCorrectionItem(eventTime, _currentFlow, _currentFlowpath)
            _deadVolumeTimeCorrectionList.Add(timeCorrectionItem)
            RaiseEvent UpdateTimeCorrection(timeCorrectionItem)

        End Sub

        ' Adds events to the BDataCycle.
        ' Associates the event with the most recente curve
        ' updated time. (LastTime minor than curves time 
        ' if adding filtered data)
        Public Function AddEvent(ByVal id As Integer, _
                                    ByVal parameters As String) _
                                    As CycleEventItem

            ' Must have some curves, to determine the last event time
            Dim time As Double = -1

            ' The event time comes from curve progress. It is the latest sensorgram time, or, if
            ' no sensorgram has data, the latest time-axis curve. It stays -1 until one is found.
            Dim curve As CurveRunItem

            For Each curve In _runCurves.Values
                If curve.Curve.BDataCurve.CurveClass = BDataCurveClass.Sensorgram Then
                    If curve.FilterRequested AndAlso Not _sensorgramFilteringFlushed Then
                        ' While a filtered curve is not yet flushed, its LastX lags behind because
                        ' the filter holds samples back, so the unfiltered time in
                        ' _lastXnotFiltered is used instead. CreateNewCurve seeds this key for
                        ' every filtered curve, and the indexer throws for a missing key.
                        time = System.Math.Max(_lastXnotFiltered(curve.CurveId), time)
                    Else
                        time = System.Math.Max(curve.LastX, time)
                    End If
                End If
            Next

            If time < 0 Then
                ' No sensorgrams has started, look for non sensorgram curves.
                For Each curve In _runCurves.Values
                    If curve.XAxisTypeId = _TIME_XAXIS_ID Then
                        If curve.FilterRequested AndAlso Not _sensorgramFilteringFlushed Then
                            time = System.Math.Max(_lastXnotFiltered(curve.CurveId), time)
                        Else
                            time = System.Math.Max(curve.LastX, time)
                        End If
                    End If
                Next
            End If

            ' With no curves at all the time becomes 0, not -1.
            time = System.Math.Max(time, 0)

            ' If flushing has been made already, events may come from later if cycle is overlapped.
            ' Since the events is allready added they must be added later in time as well, not to
            ' double action id will not work. Note that a later event can hide an earlier event later on sis.
            ' Earlier events will be aborted.
            Dim cycleEvent As CycleEventItem
            ' The event is never placed earlier than any event already in the cycle, so event
            ' times within a cycle do not decrease.
            For Each cycleEvent In _cycle.CycleEvents
                time = System.Math.Max(time, cycleEvent.Time)
            Next

            ' False, so a time derived from curve data is not shifted by half a sample.
            Return AddEvent(id, time, parameters, False)

        End Function

        Public Function AddEvent(ByVal id As Integer, _
                                    ByVal time As Double, _
                                    ByVal parameters As String, _
                                    Optional ByVal averageAdjustTime As Boolean = True) As CycleEventItem

            Dim singleParameter As String
            Select Case id
                Case BiaEvent.EV_INJID
                    ' Event 84 only registers injection ids and is not stored as a cycle event.
                    ' Each id is queued for the next start, end and dissociation event.
                    Dim injectedSubstance As String = GenerateInjectionIdSequenceNumbers(CycleEventItem.GetParameter(parameters, "I"), "#")
                    injectedSubstance = injectedSubstance.Replace("_", " ")
                    _injectionStartIds = Append(_injectionStartIds, injectedSubstance)
                    _injectionEndIds = Append(_injectionEndIds, injectedSubstance)
                    ' A dissociation id still armed by an earlier start is dropped, so later
                    ' dissociation events pick up the id of this injection.
                    If _injectionDissociationPending = True Then
                        RemoveFirst(_injectionDissociationIds)
                    End If
                    _injectionDissociationIds = Append(_injectionDissociationIds, injectedSubstance)
                    _injectionDissociationPending = False
                    Return Nothing

                Case BiaEvent.EV_INJECT_START, _
                        BiaEvent.EV_EXTINJ_START

                    ' This follows the same rule as event 84: an unconsumed dissociation id from
                    ' the previous start is discarded.
                    If _injectionDissociationPending = True Then
                        RemoveFirst(_injectionDissociationIds)
                    End If
                    If _injectionStartIds.Length > 0 Then
                        ' The start event takes the oldest queued injection id as ";i<id>" and
                        ' arms the next dissociation event. With an empty queue nothing is added
                        ' and nothing is armed.
                        parameters &= ";i" & RemoveFirst(_injectionStartIds)
                        _injectionDissociationPending = True
                    End If
                    AddEventDataToRefSub(time)

                Case BiaEvent.EV_INJECT_READY, _
                        BiaEvent.EV_INJECT_STOP, _
                        BiaEvent.EV_EXTINJ_STOP, _
                        BiaEvent.EV_EXTINJ_READY
                    If _injectionEndIds.Length > 0 Then
                        parameters &= ";i" & RemoveFirst(_injectionEndIds)
                    End If
                    AddEventDataToRefSub(time)

                Case BiaEvent.EV_DISSOC_READY
                    ' A dissociation event gets an id only when a start event armed it. The flag
                    ' is cleared afterwards in either case.
                    If _injectionDissociationPending = True AndAlso _
                            _injectionDissociationIds.Length > 0 Then
                        parameters &= ";i" & RemoveFirst(_injectionDissociationIds)
                    End If
                    AddEventDataToRefSub(time)
                    _injectionDissociationPending = False

                Case BiaEvent.EV_FLOWPATH
                    For Each singleParameter In parameters.Split(";".ToCharArray)
                        If singleParameter.StartsWith("c") OrElse _
                            singleParameter.StartsWith("C") Then
                            ' The flowpath uses commas instead of dashes. Example: "c1-1" gives
                            ' "1,1".
                            _currentFlowpath = singleParameter.Substring(1).Replace("-"c, ","c)
                            AddDeadVolumeTimeCorrection(time)

                            Exit For
                        End If
                    Next

                Case BiaEvent.EV_FLOW
                    For Each singleParameter In parameters.Split(";".ToCharArray)
                        If singleParameter.StartsWith("f") OrElse _
                            singleParameter.StartsWith("F") Then
                            singleParameter = singleParameter.Substring(1)
                            ' Parsing uses the invariant culture, so "12.5" reads the same on
                            ' every locale. An unparsable value sets the flow to 0 and still
                            ' records a time correction.
                            If Not Double.TryParse(singleParameter, _
                                                System.Globalization.NumberStyles.Float, _
                                                System.Globalization.NumberFormatInfo.InvariantInfo, _
                                                _currentFlow) Then
                                _currentFlow = 0
                            End If
                            AddDeadVolumeTimeCorrection(time)

                            Exit For
                        End If
                    Next
                Case BiaEvent.EV_DEBUG
                    If parameters.StartsWith("x") OrElse parameters.StartsWith("X") Then
                        _InstrumentSWLog.Debug(time.ToString + " " + parameters.Substring(1))
                    Else
                        _InstrumentSWLog.Debug(time.ToString + " " + parameters)
                    End If
                    ' Event 82 only goes to the instrument log and is not stored as a cycle event.
                    Return Nothing
                Case BiaEvent.EV_FLANKING_SOLUTION_START
                    AddEventDataToRefSub(time)
            End Select

            ' 10 Hz X values will not be adjusted
            If Not CurrentSamplingRate = 10 AndAlso _
                    time > 0 Then
                If averageAdjustTime AndAlso CurrentSamplingRate > 0 Then
                    Dim adjustTime As Double = (1 / CurrentSamplingRate) / 2
                    time = time + adjustTime
                End If
            End If


            Return _cycle.DataManager.GetDataModifier.AddEvent(_cycle, id, time, parameters)


        End Function

        'replace for each comma, increment value until charactersize
        Private Function GenerateInjectionIdSequenceNumbers(ByVal injectionIdString As String, ByVal sequenceChar As String) As String
            ' Each comma-separated id ending in sequenceChar has that character replaced by a
            ' counter, starting at 1. The counter is kept per id for the lifetime of this cycle.
            ' Example with "#": "A#,B" becomes "A1,B", and the next call with "A#,B" gives "A2,B".
            Dim stringBuilder As New System.Text.StringBuilder()
            Dim sequenceNumber As Integer
            Dim extractedInjectionId As String
            Dim splittedArray() As String = injectionIdString.Split(",".ToCharArray)
            For i As Integer = 0 To splittedArray.Length - 1
                extractedInjectionId = splittedArray(i)
                If extractedInjectionId.EndsWith(sequenceChar) Then

                    If _injectionIdSequenceNrs.ContainsKey(extractedInjectionId) Then
                        sequenceNumber = CInt(_injectionIdSequenceNrs(extractedInjectionId))
                        _injectionIdSequenceNrs(extractedInjectionId) = sequenceNumber + 1
                    Else
                        'Lowest sequence number (the first) is 1
                        sequenceNumber = 1
                        ' The table holds the next number to hand out, so the first use stores 2.
                        _injectionIdSequenceNrs.Add(extractedInjectionId, 2)
                    End If
                    'replacing with injectid
                    extractedInjectionId = extractedInjectionId.Substring(0, extractedInjectionId.Length - 1) & sequenceNumber.ToString()
                End If
                If i > 0 Then
                    stringBuilder.Append(",")
                End If
                stringBuilder.Append(extractedInjectionId)
            Next

            Return stringBuilder.ToString()
        End Function

        ''' <summary>
        ''' Removes and returns the first entry of separatedString. Example: "a" &amp; vbLf &amp;
        ''' "b" returns "a" and leaves "b". Without a separator the whole string is returned and the
        ''' variable becomes empty. An empty input returns an empty string.
        ''' </summary>
        Private Function RemoveFirst(ByRef separatedString As String, Optional ByVal separator As String = _INJECTID_SEPARATOR) As String
            Dim subString As String

            Dim separatorIndex As Integer = separatedString.IndexOf(separator)
            If _log.IsDebugEnabled Then
                _log.Debug("RemoveFirst: separatedString=" & separatedString)
            End If
            If separatorIndex > -1 Then
                subString = separatedString.Substring(0, separatorIndex)
                separatedString = separatedString.Substring(separatorIndex + 1)
                If _log.IsDebugEnabled Then
                    _log.Debug("RemoveFirst: subString=" & subString)
                    _log.Debug("RemoveFirst: separatedString=" & separatedString)
                End If
                Return subString
            Else
                subString = separatedString
                separatedString = ""
                Return subString
            End If
        End Function

        'concatenate appendItem to separatedString with separator
        Private Function Append(ByVal separatedString As String, ByVal appendItem As String, Optional ByVal separator As String = _INJECTID_SEPARATOR) As String
            ' An empty list gets no leading separator.
            If separatedString = "" Then
                Return appendItem
            Else
                Return separatedString & separator & appendItem
            End If
        End Function
        ' Adds an event from the instrument.
        ' Return the AddID if the event are added, or null if the event have been ignored
        ' Additional parameter are stored in the Cycle 
        ' S200 label file  "ZweiFunction_20" ini 
        '	000024091;-1
        'F0036;30

        'F0113;35
        'F0113;35
        'F0113;35
        'F0114;62
        'F9071135;4001;c1-1
        'F0125;64
        'F0213;35
        'F0213;35
        'F0213;35
        Public Function AddEvent(ByVal data As String) _
                                    As CycleEventItem
            ' Parses "F<time in ms>;<id>[;<parameters>]". Example: "F9071135;4001;c1-1" gives time
            ' 9071.135 s, id 4001 and parameters "c1-1".
            Try
                data = data.Trim
                If Not data.ToUpper.StartsWith("F") Then Return Nothing
                If data.EndsWith(";"c) Then data = data.Substring(0, data.Length - 1)
                ' The limit of 3 keeps any further ";" inside the parameters.
                Dim parts() As String = Split(data.Substring(1), ";", 3)
                If parts.Length < 2 Or parts.Length > 3 Then Return Nothing
                If parts(0) = "-1" Then Return Nothing
                Dim time As Double = CLng(parts(0)) / 1000
                Dim id As Integer = CInt(parts(1))
                Dim param As String
                If parts.Length = 3 Then
                    param = parts(2)
                Else
                    param = ""
                End If

                ' Flowpath events from the instrument are ignored until
                ' AreInitialCycleEventsPresent is set.
                If id = BiaEvent.EV_FLOWPATH Then
                    If Not _areInitialCycleEventsPresent Then
                        Return Nothing
                    End If
                End If

                Return AddEvent(id, time, param)

            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
            End Try

            ' Any parse or conversion failure ends here and reaches the caller only as Nothing.
            Return Nothing

        End Function

        ' Add a pending keyword.
        ' Add keywords runKeywords
        Public Function AddKeyword(ByVal name As String, _
                                    ByVal value As String, _
                                    ByVal system As Boolean) _
                                    As PendingKeyword

            Dim keyword As New PendingKeyword(name, value, system)
            _runKeywords.Add(keyword)
            Return keyword
        End Function

        ' Add a report without commiting to the bdata layer.
        ' The report points is handled as pending 
        ' If report point id should wait then true is returned,
        ' else false is returned.
        ' if false then handled will be true.
        Public Sub AddReportPoint(ByVal id As String, _
                                    ByVal uniqueId As Integer, _
                                    ByVal wait As Boolean, _
                                    ByVal referencePointId As Integer, _
                                    ByVal CurveCommandId As Integer, _
                                    ByVal ReferencePointOffset As Single, _
                                    ByVal offsetWindow As Single, _
                                    ByVal baseline As Boolean)
            Try
                If _log.IsDebugEnabled Then _log.Debug("AddReportPoint: Add report point: " & id)

                Dim pendingReportPoint As New PendingReportPoint _
                    (id, uniqueId, wait, referencePointId, _
                        CurveCommandId, ReferencePointOffset, offsetWindow, baseline, Me)

                ' The reference point may arrive before or after the report point; this branch
                ' covers "before". AddReferencePoint covers the other order.
                If _referencePoints.ContainsKey(referencePointId) Then
                    pendingReportPoint.ReferensPointTime = CType(_referencePoints(referencePointId), ReferencePoint).Time
                End If
                _pendingReportPointCount = _pendingReportPointCount + 1
                ' A duplicate uniqueId makes Hashtable.Add throw, and this reaches the caller as
                ' CycleDataException.
                _pendingReportPoints.Add(uniqueId, pendingReportPoint)

                Dim curve As CurveRunItem
                ' Each curve with the matching command id gets its own copy. Curves created later
                ' receive their copies in CreateNewCurve.
                For Each curve In _runCurves.Values
                    If curve.CurveCommandId = pendingReportPoint.CurveCommandId Then
                        Dim reportPoint As ReportPointRunItem = pendingReportPoint.CloneAndAddAsRunReportPoint
                        curve.AddReportPoint(reportPoint)
                    End If
                Next

            Catch ex As CycleDataException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw ex
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New CycleDataException(ex)
            End Try

        End Sub

        ' Add an area point, with parameter from the instrument.
        Public Sub AddAreaPoint(ByVal id As String, ByVal referencePointId As Integer, ByVal curveCommandId As Integer, ByVal referencePointOffset As Single, ByVal xWidth As Single, ByVal interceptWindow As Single, ByVal yOffset As Single)
            Try
                If _log.IsDebugEnabled Then _log.Debug("AddAreaPoint: Add report point: " & id)

                Dim pendingAreaPoint As New PendingAreaPoint(id, referencePointId, curveCommandId, referencePointOffset, xWidth, interceptWindow, yOffset, Me)

                If _referencePoints.ContainsKey(referencePointId) Then
                    pendingAreaPoint.ReferensPointTime = CType(_referencePoints(referencePointId), ReferencePoint).Time
                End If
                _pendingAreaPointCount = _pendingAreaPointCount + 1
                ' Area points are keyed by id, not by a unique id, so two with the same id cannot
                ' be pending together.
                _pendingAreaPoints.Add(id, pendingAreaPoint)

                For Each curve As CurveRunItem In _runCurves.Values
                    If curve.CurveCommandId = pendingAreaPoint.CurveCommandId Then
                        Dim areaPoint As AreaPointRunItem = pendingAreaPoint.CloneAndAddAsRunAreaPoint
                        curve.AddAreaPoint(areaPoint)
                    End If
                Next

            Catch ex As CycleDataException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw ex
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New CycleDataException(ex)
            End Try

        End Sub

        ' Add the reference point ot reportpoints having the same id

        Friend Sub AddReferencePoint(ByVal id As Integer, ByVal time As Single)
            Dim referencePoint As New ReferencePoint(id, time)
            Try
                If _log.IsDebugEnabled Then _log.Debug("AddReferencePoint: Add reference point: " & id & ", " & time)
                ' Reference ids must be unique within the cycle, because a second Add with the
                ' same id throws.
                _referencePoints.Add(id, referencePoint)

                ' "Allow" (adjust for) reference point
                ' for existing pending report points

                Dim pendingReportPoint As PendingReportPoint
                For Each pendingReportPoint In _pendingReportPoints.Values
                    If pendingReportPoint.ReferencePointId = id Then
                        pendingReportPoint.ReferensPointTime = time
                    End If
                Next
                ' "Allow" (adjust) reference point for existing pending area points
                For Each pendingAreaPoint As PendingAreaPoint In _pendingAreaPoints.Values
                    If pendingAreaPoint.ReferencePointId = id Then
                        pendingAreaPoint.ReferensPointTime = time
                    End If
                Next

                ' Update the runreportpoint cache (sorts)
                For Each curve As CurveRunItem In _runCurves.Values
                    ' Curves are re-sorted before pending data is handled, because reference times
                    ' were just set.
                    curve.SortReportPoints()
                Next

                ' Check for any pending data 
                If True Then
                    Dim handledReportPoints As ArrayList
                    Dim handledAreaPoints As ArrayList
                    Dim curve As CurveRunItem
                    For Each curve In _runCurves.Values
                        ' Fresh lists are used per curve, so each HandlePendingPoints call sees
                        ' only the points handled on that curve.
                        handledReportPoints = New ArrayList
                        handledAreaPoints = New ArrayList
                        curve.HandlePendingCurveRelatedData(handledReportPoints, handledAreaPoints)
                        HandlePendingPoints(handledReportPoints, handledAreaPoints)
                    Next
                End If

            Catch ex As CycleDataException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw ex
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New CycleDataException(ex)
            End Try

        End Sub

        Public ReadOnly Property Cycle() As CycleItem
            Get
                Return _cycle
            End Get
        End Property

        ' Returen the method controllable item loaded.
        Friend ReadOnly Property SensorgramIdType() As BMETHLNKLib.MethodSensIdTypes
            Get
                Return InstrumentManager.Instance.MethodControlItem.methodClient.SensorgramIdType
            End Get
        End Property

        Public ReadOnly Property CurrentSamplingRate() As Double
            Get
                ' DeltaX is the sample interval in ms, so the rate is in Hz. Example: DeltaX 100
                ' gives 10 Hz. The first sensorgram with a non-zero DeltaX decides, and 0 means no
                ' rate is known.
                Dim delta As Integer = 0

                For Each window As WindowItem In _cycle.Windows
                    For Each curve As CurveItem In window.Curves
                        If curve.BDataCurve.CurveClass = BDataCurveClass.Sensorgram Then
                            delta = curve.DeltaX
                            If Not delta = 0 Then
                                Return 1000 / delta
                            End If
                        End If
                        If Not delta = 0 Then
                            delta = curve.DeltaX
                        End If
                    Next
                Next
                If delta = 0 Then
                    Return 0
                Else
                    Return 1000 / delta
                End If

            End Get
        End Property
#End Region

#Region "Manipulate Runitems"


        ' Create a new RunItem.CurveRunItem in cycle
        Public Function CreateNewCurve(ByVal line As String) _
                            As CurveRunItem

            Dim data As New CurveBeginPackage(Me, line)
            ' Handle keywords for this curve
            'Regexp to handle keywords for specific curves
            '	Example cxx_keyword
            Static keywordRegExp As New Regex("\AFc(?<flowcell>\d+)_(?<keyword>.+)", _
                                        RegexOptions.IgnoreCase Or RegexOptions.Compiled Or _
                                        RegexOptions.Singleline)
            Dim keywordMatch As Match
            Dim index As Integer

            ' Curve ids are stored as keys in string form. A repeated begin package for the same
            ' id throws.
            If _runCurves.Contains(data.CurveId.ToString) Then
                Throw New CycleDataException(CycleDataExceptionType.InvalidBeginPackageCurveIdAlreadyUsed)
            End If

            ' Create new curve
            Dim dataModifier As DataModifier = _cycle.DataManager.GetDataModifier
            Dim curveItem As CurveItem = dataModifier.CreateCurve(data.RunCycle.Cycle.CycleNumber, _
                                                     data.WindowId, _
                                                     data.GetCurveProperties)


            Dim runCurve As New CurveRunItem(curveItem, data, Me)
            _runCurves.Add(runCurve.CurveId.ToString, runCurve)

            ' Traces last time point
            If runCurve.FilterRequested Then
                ' AddEvent and AddData2Curve index this entry directly, so it must exist for every
                ' filtered curve before data arrives.
                _lastXnotFiltered.Add(runCurve.CurveId, 0)
            End If
            ' Handle pending report points for this curve
            For Each pendingReportPoint As PendingReportPoint In _pendingReportPoints.Values
                If runCurve.CurveCommandId = pendingReportPoint.CurveCommandId Then
                    Dim runReportPoint As ReportPointRunItem = pendingReportPoint.CloneAndAddAsRunReportPoint()
                    runCurve.AddReportPoint(runReportPoint)
                End If
            Next

            ' Handle pending area points for this curve
            For Each pendingAreaPoint As PendingAreaPoint In _pendingAreaPoints.Values
                If runCurve.CurveCommandId = pendingAreaPoint.CurveCommandId Then
                    Dim runAreaPoint As AreaPointRunItem = pendingAreaPoint.CloneAndAddAsRunAreaPoint()
                    runCurve.AddAreaPoint(runAreaPoint)
                End If
            Next

            ' Handle pending keywords
            Dim flowCell As String = data.FlowCell
            ' Only the part before the first dash is compared. Example: flow cell "2-1" gives "2";
            ' keyword "Fc2_Ligand" matches it, and the curve gets keyword "Ligand". Keywords
            ' "Fc<n>_" for other flow cells are skipped for this curve. Names that do not match
            ' the pattern go to every curve.
            index = flowCell.IndexOf("-"c)
            If index > 0 Then flowCell = flowCell.Substring(0, index)

            For Each keyword As PendingKeyword In _runKeywords
                keywordMatch = keywordRegExp.Match(keyword.Name)
                If keywordMatch.Success Then
                    If keywordMatch.Groups("flowcell").Value = flowCell Then
                        dataModifier.AddKeyword(runCurve.Curve, keywordMatch.Groups("keyword").Value, keyword.Value, keyword.IsSystem)
                    End If
                Else
                    dataModifier.AddKeyword(runCurve.Curve, keyword.Name, keyword.Value, keyword.IsSystem)
                End If
            Next

            ' Add flowcell and diode keyword
            dataModifier.AddKeyword(runCurve.Curve, SystemKeywords.Flowcell.ToString, data.FlowCell, True)
            dataModifier.AddKeyword(runCurve.Curve, SystemKeywords.Diode.ToString, data.DiodeRow.ToString, True)

            Return runCurve

        End Function
        Public Function GetCurveFromId(ByVal curveId As Integer) As CurveRunItem
            ' Hashtable returns Nothing for a missing key, so an unknown id yields Nothing.
            Return CType(_runCurves.Item(curveId.ToString), CurveRunItem)
        End Function

        Public Sub CreateReportPoint()

        End Sub


        ' Add data to a curve runitem in a cycle
        Public Function AddData2Curve(ByVal line As String) _
                                    As CurveRunItem

            Dim upperLine As String = line.ToUpper
            If _log.IsDebugEnabled Then
                _log.Debug("AddData2Curve: " & upperLine)
            End If
            Dim runCurve As CurveRunItem
            Dim dataReduction As Boolean
            Try
                Dim data As New CurveDataPackage(line)

                Try
                    runCurve = GetCurveFromId(data.CurveId)
                Catch ex As Exception
                    Throw New CycleDataException(CycleDataExceptionType.CurveDoesNotExist, New String() {data.CurveId.ToString})
                End Try
                If _log.IsDebugEnabled Then
                    _log.Debug("AddData2Curve: Curve " & runCurve.CurveId & " data=" & upperLine)
                End If
                data.ParseDataBlockInformation(runCurve)


                If runCurve.FilterRequested Then
                    ' The unfiltered time advances by the sample count times DeltaX, converted to
                    ' seconds. Example: 10 samples at DeltaX 100 ms add 1.0 s. The filter may
                    ' return Nothing while it collects samples.
                    _lastXnotFiltered(runCurve.CurveId) += (data.XValues.Length * runCurve.DeltaX / 1000)
                    Dim filteredData As CurveDataPackage = runCurve.FilterData(data)
                    If Not filteredData Is Nothing Then
                        runCurve.AddCurveData(filteredData, dataReduction)
                    End If
                Else
                    runCurve.AddCurveData(data, dataReduction)
                End If
                If dataReduction Then
                    ' Event 19 marks data reduction on the curve: "x<name>", plus ";c<flowcell>" and
                    ' ";o<spot>" when they are set.
                    Dim filetrInfo As String = "x" & runCurve.Curve.CurveName
                    If Not runCurve.Curve.FlowCell = "" Then
                        filetrInfo = filetrInfo & ";c" & runCurve.Curve.FlowCell
                    End If
                    If Not runCurve.Curve.Spot = "" Then
                        filetrInfo = filetrInfo & ";o" & runCurve.Curve.Spot
                    End If
                    AddEvent(BiaEvent.EV_DATAREDUCTION, runCurve.LastX, filetrInfo, True)
                End If
                ' Cycle data added, must check data for reference subtraction
                UpdateReferenceCurves(runCurve)

                ' *************************************
                ' Handle report points
                Dim handledReportPoints As New ArrayList
                Dim handledAreaPoints As New ArrayList

                runCurve.HandlePendingCurveRelatedData(handledReportPoints, handledAreaPoints)
                HandlePendingPoints(handledReportPoints, handledAreaPoints)
                ' *************************************
            Catch ex As CycleDataException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw ex
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New CycleDataException(ex)
            End Try

            Return runCurve
        End Function

#End Region

#Region "Reference Subtraction"
        Friend Property ReferenceSubtractionSettings() As String
            Get
                Return _referenceSubtractionSettings
            End Get
            Set(ByVal value As String)
                _referenceSubtractionSettings = value
            End Set
        End Property

        ' Creates a new output curves for reference subtraction in
        ' the next cycle.  Also an event is constructed for this
        ' curve 

        Friend Sub InitializeReferenceSubtraction()
            Dim destinationCrv As CurveRunItem
            Dim flowcellString As String = Nothing
            Dim referenceSubtraction As ReferenceSubtractionRunItem = Nothing
            Dim spotsString As String = Nothing
            Dim methodInfo As String = Nothing
            Dim inxItem As Integer

            Try
                ' The list is created before the empty check, so later loops over it see an empty
                ' list rather than Nothing.
                _referenceSubtractions = New ArrayList()
                Dim referenceSettings() As String
                referenceSettings = _referenceSubtractionSettings.Split(",".ToCharArray)

                ' Splitting an empty string yields one empty entry, so only the length of the
                ' settings string detects "no settings".
                If referenceSettings.Length = 0 Or _referenceSubtractionSettings.Length = 0 Then Exit Sub

                For Each setItem As String In referenceSettings
                    ' Each entry is "<source diode row>-<reference diode row>". Example: "2-1"
                    ' subtracts the curve on diode row 1 from the one on row 2. An entry without a
                    ' dash after its first character throws.
                    If setItem.IndexOf("-") > 0 Then ' indicating reference is an entire flow cell
                        If (InstrumentManager.Instance.MethodControlItem.methodClient.SensorgramIdType = BMETHLNKLib.MethodSensIdTypes.mSensId_DiodeRow2FcSpot) OrElse _
                            (InstrumentManager.Instance.MethodControlItem.methodClient.SensorgramIdType = BMETHLNKLib.MethodSensIdTypes.mSensId_FlowCell) Then
                            Dim singleSetItems() As String
                            referenceSubtraction = New ReferenceSubtractionRunItem()
                            singleSetItems = setItem.Split("-".ToCharArray)
                            referenceSubtraction.rcRefCrv = GetCurveFromDiodeRow(CInt(singleSetItems(1)))
                            referenceSubtraction.rcSrcCrv = GetCurveFromDiodeRow(CInt(singleSetItems(0)))
                            If InstrumentManager.Instance.MethodControlItem.methodClient.SensorgramIdType = BMETHLNKLib.MethodSensIdTypes.mSensId_DiodeRow2FcSpot Then
                                If Not referenceSubtraction.rcRefCrv.Curve.FlowCell = referenceSubtraction.rcSrcCrv.Curve.FlowCell Then
                                    flowcellString = referenceSubtraction.rcSrcCrv.Curve.FlowCell & "-" & referenceSubtraction.rcRefCrv.Curve.FlowCell
                                    methodInfo = "Subtracted Fc=" & referenceSubtraction.rcSrcCrv.Curve.FlowCell & _
                                        " Spot=" & referenceSubtraction.rcSrcCrv.Curve.Spot & " - Fc=" & referenceSubtraction.rcRefCrv.Curve.FlowCell & _
                                        " Spot=" & referenceSubtraction.rcRefCrv.Curve.Spot
                                    spotsString = ""
                                Else

                                    flowcellString = referenceSubtraction.rcSrcCrv.Curve.FlowCell.ToString
                                    methodInfo = "Subtracted Fc=" & referenceSubtraction.rcSrcCrv.Curve.FlowCell & _
                                            " Spot=" & referenceSubtraction.rcSrcCrv.Curve.Spot & "-" & referenceSubtraction.rcRefCrv.Curve.Spot
                                    spotsString = referenceSubtraction.rcSrcCrv.Curve.Spot & "-" & referenceSubtraction.rcRefCrv.Curve.Spot
                                End If

                            Else
                                flowcellString = referenceSubtraction.rcSrcCrv.Curve.FlowCell & "-" & referenceSubtraction.rcRefCrv.Curve.FlowCell
                                methodInfo = "Subtracted Fc=" & flowcellString
                                spotsString = ""
                            End If

                        End If
                        ' Output curves get instrument ids from 11100 upward, in entry order.
                        inxItem = _referenceSubtractions.Count + 11100
                        ' The output curve is created from a begin line in the same format as
                        ' instrument begin packages, using the source curve's default length.
                        Dim beginComm As String = "B" & inxItem & ";x;c" & flowcellString
                        If spotsString <> "" Then
                            beginComm &= ";d" & spotsString
                        End If
                        beginComm &= ";pt" & CStr(23) & _
                                        ",n-1,w1,r0,x1,y10,m" & methodInfo
                        beginComm &= ",l" & InstrumentManager.Instance.MethodControlItem.GetCurveDefaultLength(referenceSubtraction.rcSrcCrv.DeltaX)
                        destinationCrv = Me.CreateNewCurve(beginComm)
                        referenceSubtraction.rcDestCrv = destinationCrv
                        referenceSubtraction.hDestCrv = destinationCrv.Curve.BDataCurve.BDataCurveHandle
                        referenceSubtraction.lInstrCrvId = inxItem

                        referenceSubtraction.hRefCrv = referenceSubtraction.rcRefCrv.Curve.BDataCurve.BDataCurveHandle
                        referenceSubtraction.hSrcCrv = referenceSubtraction.rcSrcCrv.Curve.BDataCurve.BDataCurveHandle
                        ' Subtraction starts at the first source point.
                        referenceSubtraction.lPtInx = 0
                        referenceSubtraction.lFlowEvInx = 1

                        _referenceSubtractions.Add(referenceSubtraction)
                    Else
                        ' Spot reference not yet implemented
                        Throw New CycleDataException(CycleDataExceptionType.InvalidReferenceModeRequest)
                    End If
                Next
            Catch ex As Exception
                ' Failures, including a diode row with no curve, are reported here and not
                ' rethrown. Entries completed before the failure stay active.
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
            End Try


        End Sub

        ' Finish the Bdata Curves 
        Public Sub FinishCycle()
            If Not _referenceSubtractions Is Nothing Then
                For Each referenceSubtractionRunItem As ReferenceSubtractionRunItem In _referenceSubtractions
                    ' -1 processes all remaining points and flushes the outlier filter.
                    UpdateOneReferenceCurve(referenceSubtractionRunItem, -1)
                Next
            End If

            ' Condense all sensorgram curves
            For Each curve As CurveRunItem In _runCurves.Values
                curve.Curve.BDataCurve.ShrinkCurve()
            Next
        End Sub

        ' adds events to referens subtraction object
        Private Sub AddEventDataToRefSub(ByVal time As Double)

            For Each referenceSubtraction As ReferenceSubtractionRunItem In _referenceSubtractions
                referenceSubtraction._reduceOutlier.AddEvent(time)
            Next
        End Sub


        ' Updates any destination items using this updatedCurve as source or reference curve
        Private Sub UpdateReferenceCurves(ByVal updatedCurve As CurveRunItem)
            For Each referenceSubtraction As ReferenceSubtractionRunItem In _referenceSubtractions
                If InstrumentManager.Instance.MethodControlItem.methodClient.SensorgramIdType = BMETHLNKLib.MethodSensIdTypes.mSensId_DiodeRow2FcSpot Then
                    ' With mSensId_DiodeRow2FcSpot the spot also decides whether an update affects a
                    ' subtraction; otherwise the flow cell alone decides.
                    If referenceSubtraction.IsAffectedByUpdate(updatedCurve.Curve.FlowCell, updatedCurve.Curve.Spot) Then
                        ' With dead volume compensation, 3 holds back the newest 3 s of source
                        ' data.
                        UpdateOneReferenceCurve(referenceSubtraction, 3)
                    End If
                Else
                    If referenceSubtraction.IsAffectedByUpdate(updatedCurve.Curve.FlowCell) Then
                        UpdateOneReferenceCurve(referenceSubtraction, 3)
                    End If
                End If
            Next
        End Sub

        Private Sub AddReferenceCurveData(ByVal referenceSubtraction As RunData.ReferenceSubtractionRunItem, ByVal xValue As Double, ByVal yValue As Double)
            ' The outlier filter may return NaN, and only points with both values set are written.
            yValue = referenceSubtraction._reduceOutlier.AddData(xValue, yValue)
            If Not Double.IsNaN(xValue) And Not Double.IsNaN(yValue) Then
                ' Points are fed back as an instrument data line "<id>;<x>,<y>". Str always uses a
                ' period as decimal separator and puts a leading space before positive numbers,
                ' hence Trim.
                Me.AddData2Curve(referenceSubtraction.lInstrCrvId.ToString + ";" + Trim(Str(xValue)) + "," + Trim(Str(yValue)))
            End If
        End Sub


        Private Sub FlushMedianFilteredData(ByVal referenceSubtraction As RunData.ReferenceSubtractionRunItem)
            Dim xArray As New System.Collections.Generic.List(Of Double)()
            Dim yArray As New System.Collections.Generic.List(Of Double)()
            yArray = referenceSubtraction._reduceOutlier.FlushLastData(xArray)
            For i As Integer = 0 To yArray.Count - 1
                Me.AddData2Curve(referenceSubtraction.lInstrCrvId.ToString + ";" + Trim(Str(xArray(i))) + "," + Trim(Str(yArray(i))))
            Next
        End Sub


        ''' <summary>
        ''' Appends source-minus-reference points to the destination curve, starting at lPtInx. A
        ''' delayTime of -1 means the cycle is finishing, and UpdateReferenceCurves passes 3.
        ''' </summary>
        Private Sub UpdateOneReferenceCurve(ByVal referenceSubtraction As ReferenceSubtractionRunItem, ByVal delayTime As Double)
            Const TIME_TOLERANCE As Double = 0.01
            Dim errorCode As Integer

            Dim deadVolumeTimeCorrectionAtSourceXValue As Double
            Dim referenceXvalue As Double
            Dim sourceXValue As Double
            Dim sourceYValue As Double
            Dim referenceYValue As Double
            Dim referenceTimeCorrection As Double

            ' If instrument NOT_DV do not update dead volume time correction unit
            If (Not _isDeadVolumeCompensationAvailable) Then
                ' Without dead volume compensation the reference is read at the same time as the
                ' source point.
                For j As Integer = referenceSubtraction.lPtInx To dCrvGetNoPts(referenceSubtraction.hSrcCrv) - 1

                    errorCode = dCrvGetPt(referenceSubtraction.hSrcCrv, j, sourceXValue, sourceYValue)
                    errorCode = dCrvGetPt(referenceSubtraction.hRefCrv, -1, referenceXvalue, referenceYValue)
                    ' Stop once the source has run past the last reference point, so no value is
                    ' taken beyond the reference data. The remaining points wait for the next
                    ' update.
                    If sourceXValue > referenceXvalue Then
                        Exit For
                    End If
                    errorCode = dCrvInterpolateY(referenceSubtraction.hRefCrv, sourceXValue, referenceYValue)
                    If errorCode <> 0 Then
                        Exit For
                    End If
                    AddReferenceCurveData(referenceSubtraction, sourceXValue, sourceYValue - referenceYValue)
                    referenceSubtraction.lPtInx = j + 1
                Next

                ' Only FinishCycle passes -1. Besides processing all remaining points, this
                ' empties the outlier filter, whose buffered points would otherwise never reach
                ' the output curve.
                If delayTime = -1 Then
                    FlushMedianFilteredData(referenceSubtraction)
                End If
            Else
                ' With delayTime -1 the 9.0E+300 limit lets every remaining source point through.
                ' With a positive delayTime only points at least delayTime older than the newest
                ' source point are processed. Example: newest source x 120.0 and delayTime 3 give
                ' a limit of 117.0.
                Dim predictiveXValue As Double = 9.0E+300
                If (delayTime > 0) Then
                    errorCode = dCrvGetPt(referenceSubtraction.hSrcCrv, -1, sourceXValue, sourceYValue)
                    predictiveXValue = sourceXValue - delayTime
                End If

                Dim rcSrcFlowCell As String = referenceSubtraction.rcSrcCrv.Curve.FlowCell
                Dim rcRefFlowCell As String = referenceSubtraction.rcRefCrv.Curve.FlowCell

                ' lPtInx is the next source point to subtract. It advances only past points
                ' actually written, so a point that stops the loop is retried on the next update
                ' and no point is written twice.
                For j As Integer = referenceSubtraction.lPtInx To dCrvGetNoPts(referenceSubtraction.hSrcCrv) - 1

                    errorCode = dCrvGetPt(referenceSubtraction.hSrcCrv, j, sourceXValue, sourceYValue)
                    ' end predictive calculation	
                    If sourceXValue > predictiveXValue Then
                        Exit For
                    End If
                    'get back in time at CurveXValue
                    deadVolumeTimeCorrectionAtSourceXValue = referenceSubtraction.rcSrcCrv.GetTimeCorrection(sourceXValue)
                    referenceTimeCorrection = referenceSubtraction.rcRefCrv.GetTimeCorrection(sourceXValue) - deadVolumeTimeCorrectionAtSourceXValue
                    ' now find XValue
                    If sourceXValue > predictiveXValue Then
                        Exit For
                    End If

                    ' The reference is read at the source time shifted by the difference of the
                    ' two curves' dead volume corrections. Example: a source correction of 1.2 and
                    ' a reference correction of 1.5 give a shift of 0.3, so a source point at
                    ' 100.0 is paired with the reference value at 100.3.
                    errorCode = dCrvInterpolateY(referenceSubtraction.hRefCrv, sourceXValue + referenceTimeCorrection, referenceYValue)
                    ' Error -37 is accepted only when the shifted time lies before the reference
                    ' curve's first point or within TIME_TOLERANCE (0.01) after it. Error -31 is
                    ' accepted as well. Any other non-zero code ends this pass.
                    If errorCode = -37 AndAlso _
                        referenceSubtraction.rcRefCrv.GetFirstXValue(-1.0E+99) > sourceXValue + referenceTimeCorrection - TIME_TOLERANCE Then
                        errorCode = 0
                    End If
                    If errorCode <> 0 AndAlso errorCode <> -31 Then
                        Exit For
                    End If

                    AddReferenceCurveData(referenceSubtraction, sourceXValue, sourceYValue - referenceYValue)
                    referenceSubtraction.lPtInx = j + 1
                Next

                If delayTime = -1 Then
                    FlushMedianFilteredData(referenceSubtraction)
                End If

            End If

        End Sub

        Private Function GetCurveFromDiodeRow(ByVal diodeRow As Integer) _
                            As CurveRunItem

            ' Returns the first curve on that diode row, or Nothing if there is none.
            For Each curve As CurveRunItem In _runCurves.Values
                If curve.Curve.DiodeRow = diodeRow Then
                    Return curve
                End If
            Next
            Return Nothing

        End Function
#End Region

#Region "Private Methods"

        ' Handle new reportpoints.
        ' - find pending report points
        ' - may remove itself (wait, tolerance)
        ' - may cause AWaitingReportPoint to be removed. Can raise
        Private Sub HandlePendingPoints(ByVal handledReportPoints As ArrayList, ByVal handledAreaPoints As ArrayList)
            Try
                Dim reportPoint As ReportPointRunItem

                ' *********************************************************
                ' ReportPoints 
                For Each reportPoint In handledReportPoints

                    Dim pendingReportPoint As PendingReportPoint = CType(_pendingReportPoints.Item(reportPoint.UniqueId), PendingReportPoint)
                    pendingReportPoint.Handle(reportPoint)
                    If pendingReportPoint.Handled Then
                        ' Report point is handled 
                        ' Has been found or timed out or ToMuchData or 
                        ' ReferencePointUsed and Offset passed
                        ' if Handled=false then Found is false
                        ' if Found=true then Timeout is false and ToMuchData is false
                        ' if Timeout=true then ReferencePointUsed is false, but not the opposity, 
                        '		ReferencePointUsed can be set after timeout passed (out of data or curve ends)
                        ' if ToMUchData is true then only one point can be reported (the one that exeed allowed distance)
                        ' The time value is foundPoint.x-offset compared with reference point time
                        ' The value is the foundPoint.y
                        ' 1. FoundPoint=True, OffsetPoint=True: The foundpoint is used for determine value. The point found with reference to the referencepoint.

                        ' 2. FoundPoint=False, OffsetPoint= False, 
                        '       ToMuchData=False, Timeout=True, Reference Point=False)
                        '       Waiting for more data, if reference point comes beyond time slot, 
                        '       then the reference point will be used for all old old pending report points

                        '       with a report point id.  Any Output from Awaiting curves 
                        '       must be withdrawn from the queue's.

                        ' 3. FoundPoint=False, OffsetPoint= False, 
                        '      ToMuchData=True, Timeout=False, Reference Point=False)
                        '      Waiting for more data, if reference point comes beyond time slot, 
                        '      then the reference point will be used for all old old pending report points

                        '      with a report point id.  Any Output from Awaiting curves 
                        '      must be withdrawn from the queue's.


                        ' 4. FoundPoint=True, OffsetPoint= False, 
                        '      ToMuchData=False, Timeout=True, Reference Point=False)
                        ' Waiting for more data, if reference point comes beyond time slot, 
                        ' then the reference point will be used for all old old pending report points


                        ' Result reported
                        '   if ( OffsetPoint= true or (Foundpoint and ReferencePoint) or (Timeout and ReferencePoint)
                        '   Sequence for Curve, if report points wiht timing. 
                        '   Sequence On bdata level (in CurveData)

                        ' if ReportPoint should wait, 
                        ' Only Disptact export can have "wait=0'.  
                        ' Only curves within batch sequence can have report points with "wait" parameter. 
                        ' Disptact (Export.Dispatch, and Control.Write) can be part off a batch sequence
                        ' (since it is a batch step althothe outer curve will have state complete and not 
                        '  AwaitReportPoints, it's just borrowing the state of a sub curve).
                        ' RunItem.ReportPoint should have a link to the curve, that should have the AwaitingReportPoint

                        _pendingReportPointCount = _pendingReportPointCount - 1

                        'call baseline
                        If pendingReportPoint.Wait Then
                            ' Only report points created with wait raise ReportPointFinished.
                            RaiseEvent ReportPointFinished(pendingReportPoint.UniqueId)
                        End If

                    End If

                Next
                ' *********************************************************
                ' AreaPoints 
                Dim areaPoint As AreaPointRunItem
                For Each areaPoint In handledAreaPoints
                    Dim pendingAreaPoint As PendingAreaPoint = CType(_pendingAreaPoints.Item(areaPoint.Id), PendingAreaPoint)
                    pendingAreaPoint.Handle(areaPoint)
                    If pendingAreaPoint.Handled Then
                        _pendingAreaPointCount = _pendingAreaPointCount - 1
                    End If
                Next

                ' UnlockAprog is raised on every call that finds both counters at zero, not only
                ' when they reach zero, so handlers must tolerate repeats.
                If _pendingReportPointCount = 0 AndAlso _
                    _pendingAreaPointCount = 0 Then
                    _log.Debug("HandlePendingPoints: Raise event: UnlockAProg")
                    RaiseEvent UnlockAprog()
                End If

            Catch ex As CycleDataException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw ex
            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New CycleDataException(ex)
            End Try

        End Sub
#End Region

        Friend Sub FlushFilteredData()
            ' Flush the filtered sensorgram before saving to avoid flush calls out of order.
            ' The flushed sign is set in order to allow following respective preceeding cycle calls.
            Dim curveDataPackage As CurveDataPackage
            Dim dummy As Boolean

            For Each curve As CurveRunItem In _runCurves.Values
                If curve.FilterRequested Then
                    curveDataPackage = curve.FlushFilterData
                    If Not curveDataPackage Is Nothing Then
                        ' The data reduction flag is ignored here, so flushed data raises no
                        ' event 19 and no reference update.
                        curve.AddCurveData(curveDataPackage, dummy)
                    End If
                End If
            Next
            ' From here on AddEvent uses LastX of filtered curves, which now includes the flushed
            ' data.
            _sensorgramFilteringFlushed = True
        End Sub

    End Class
End Namespace
