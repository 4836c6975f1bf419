' Applies every change to one shared DataManager held in _data, so all edits to the result file's
' data go through this class. Each method changes the model, marks the data dirty (through IsDirty
' or MakeDirty), and for most creations also raises the matching DataManager notification so
' listeners see the new item. Some edits also write an audit trail entry, and some mark the owning
' cycle dirty. Items are looked up by string keys: cycle and window numbers are turned into
' strings with ToString before indexing the collections.
Option Strict On
Imports Solrato.Utility
Imports Solrato.Data.DataManagementBase


Public Class DataModifier
    Friend Sub New(ByVal data As DataManager)
        _data = data
    End Sub
#Region " Create new objects "

    ''' <summary>
    ''' Wraps the title and text in a new Method and hands it to the data manager; no event or audit
    ''' entry is raised.
    ''' </summary>
    Public Sub AddMethod(ByVal methodTitle As String, ByVal methodText As String)
        _data.SetMethod(New Method(methodTitle, methodText))
        _data.IsDirty = True
    End Sub


#End Region

#Region " AppDataStreams "
    ''' <summary>
    ''' Adds a new AppDataStream to the ColDataStructure
    ''' </summary>
    ''' <param name="streamName">Name of new data stream</param>
    ''' <param name="streamData">Data to add to stream. Note: no data manipulation</param>
    Public Sub AddAppDataStream(ByVal streamName As String, ByVal streamData As String)
        ' Delegates to SetAppDataStream, so adding a name that already exists overwrites that
        ' stream's data instead of creating a second stream.
        SetAppDataStream(streamName, streamData)
    End Sub
    ''' <summary>
    ''' Adds a new AppDataStream to the ColDataStructure
    ''' </summary>
    ''' <param name="stream">Name of new data stream</param>
    ''' <param name="streamData">Data to add to stream. Note: no data manipulation</param>
    Public Sub AddAppDataStream(ByVal stream As AppDataStreams, ByVal streamData As String)
        ' Same as the string overload, with the enum's member name used as the stream key.
        SetAppDataStream(stream, streamData)
    End Sub

    ''' <summary>
    ''' Adds / sets an AppDataStream in the ColdDataStructure
    ''' </summary>
    ''' <param name="streamName">Name of data stream</param>
    ''' <param name="streamData">Data to add to stream. Note: no data manipulation</param>
    ''' <remarks>Removes all already existing information from the selected stream</remarks>
    Public Sub SetAppDataStream(ByVal streamName As String, ByVal streamData As String)
        Dim stream As AppDataStreamItem

        ' This is an upsert: an existing stream is reused, otherwise a new item is created and
        ' registered before its data is set, so both paths end at the same SetStreamData call.
        If _data.AppDataStreams.ContainsKey(streamName) Then
            stream = _data.AppDataStreams(streamName)
        Else
            stream = New AppDataStreamItem(streamName)
            _data.AppDataStreams.Add(stream)
        End If

        stream.SetStreamData(streamData)
        _data.IsDirty = True
    End Sub
    ''' <summary>
    ''' Adds / sets an AppDataStream in the ColdDataStructure
    ''' </summary>
    ''' <param name="stream">Name of data stream</param>
    ''' <param name="streamData">Data to add to stream. Note: no data manipulation</param>
    ''' <remarks>Removes all already existing information from the selected stream</remarks>
    Public Sub SetAppDataStream(ByVal stream As AppDataStreams, ByVal streamData As String)
        ' The enum member's name becomes the key, so this overload and the string overload share
        ' the same streams when the names match.
        SetAppDataStream(stream.ToString, streamData)
    End Sub
#End Region

#Region " Element modification "

    Public Sub SetNotebook(ByVal notebookText As String)
        ' An unchanged notebook returns early, so no dirty flag and no audit entry are produced.
        ' notebookText must not be Nothing, because Equals is called on it.
        If notebookText.Equals(_data.ResultFileInformation.Notebook) Then Return

        _data.ResultFileInformation.SetNotebook(notebookText)
        _data.IsDirty = True
        _data.AuditTrail.AddAuditTrailEntry("Edited notebook", "")
    End Sub


    ''' <summary>
    ''' Creates a new cycle at the end of the existing run cycles
    ''' </summary>
    Public Function NewRunCycle() As CycleItem
        Dim cycle As CycleItem

        ' Create new cycle
        cycle = New CycleItem(_data, _data.Cycles.Count + 1)
        _data.Cycles.Add(cycle)
        ' The NewCycle notification is raised before the data is marked dirty.
        _data.OnNewCycle(New NewCycleEventArgs(cycle))
        _data.MakeDirty()

        Return cycle
    End Function

    Public Function AddFileTag(ByVal tag As String) As FileTagItem
        Dim fileTag As FileTagItem

        fileTag = New FileTagItem(tag)
        _data.ResultFileInformation.FileTags.Add(fileTag)
        _data.MakeDirty()

        Return fileTag
    End Function

    ''' <summary>
    ''' Appends an event to the given cycle, which must not be Nothing, then raises the new-event
    ''' notification and marks the data dirty.
    ''' </summary>
    Public Function AddEvent(ByVal cycle As CycleItem, ByVal eventId As Integer, _
    ByVal time As Double, ByVal parameters As String) As CycleEventItem
        Dim cycleEvent As CycleEventItem

        cycleEvent = New CycleEventItem(eventId, time, parameters)
        cycle.CycleEvents.Add(cycleEvent)
        _data.OnNewCycleEvent(New NewCycleEventEventArgs(cycleEvent))
        _data.IsDirty = True

        Return cycleEvent
    End Function

    ''' <summary>
    ''' The keyword is created with a reference to its curve and added to that curve's KeyWords
    ''' before the notification is raised, so handlers can already find it in the collection.
    ''' </summary>
    Public Function AddKeyword(ByVal curve As CurveItem, ByVal name As String, _
        ByVal value As String, ByVal system As Boolean) As KeywordItem
        Dim keywordItem As KeywordItem
        Dim keywordArgs As NewKeywordEventArgs

        keywordItem = New KeywordItem(curve, name, value, system)
        curve.KeyWords.Add(keywordItem)
        keywordArgs = New NewKeywordEventArgs(keywordItem)
        _data.OnNewKeyword(keywordArgs)
        _data.IsDirty = True

        Return keywordItem
    End Function

    ''' <summary>
    ''' dataReduction is taken ByRef and handed straight to the curve's own AddCurveData. The
    ''' notification fires after the data is appended.
    ''' </summary>
    Public Sub AddCurveData(ByVal curve As CurveItem, ByVal data As String, ByRef dataReduction As Boolean)
        curve.AddCurveData(data, dataReduction)
        _data.OnNewCurveData(New NewCurveEventArgs(curve))
        _data.IsDirty = True
    End Sub

    Public Function CreateCurve(ByVal cycleNumber As Integer, ByVal windowNumber As Integer, _
        ByVal properties As CurveProperties) As CurveItem
        Dim curve As CurveItem
        ' Indexes the cycles by the number's string form, e.g. cycleNumber 2 becomes key "2"; the
        ' window is found the same way inside that cycle.
        Dim cycle As CycleItem = _data.Cycles(cycleNumber.ToString)
        Dim window As WindowItem = cycle.Windows(windowNumber.ToString)

        curve = New CurveItem(window, properties)
        window.Curves.Add(curve)
        ' Runs after the curve is added, so the window's curve-type information includes the new
        ' curve.
        window.UpdateCurveTypes()
        _data.IsDirty = True
        _data.OnNewCurve(New NewCurveEventArgs(curve))

        Return curve
    End Function

    Public Function CreateReportPoint(ByVal name As String, ByVal time As Double, _
            ByVal window As Double, ByVal baseline As Boolean, ByVal curve As CurveItem) As ReportPointItem
        Dim reportPoint As ReportPointItem
        reportPoint = New ReportPointItem(name, time, window, baseline, curve)
        curve.ReportPoints.Add(reportPoint)
        ' The whole curve's report points are recalculated after the new one is added. The owning
        ' cycle is then flagged dirty along with the data.
        curve.CalculateReportPoints()
        _data.IsDirty = True
        curve.Window.Cycle.Dirty = True
        _data.OnNewReportPoint(New NewReportPointEventArgs(reportPoint))

        Return reportPoint
    End Function

    Public Function CreateReportPoint(ByVal name As String, ByVal time As Double, _
        ByVal window As Double, ByVal baseline As Boolean, ByVal curve As CurveItem, _
        ByVal baseLineDefined As Boolean, ByVal baseLineValue As Double) As ReportPointItem

        Dim reportPoint As ReportPointItem
        reportPoint = New ReportPointItem(name, time, window, baseline, curve)
        ' The point is added only if its own calculation with the given baseline succeeds. On
        ' failure nothing is added, nothing is marked dirty, no event fires, and Nothing is
        ' returned, so callers must check for Nothing.
        If reportPoint.CalculateReportPoint(baseLineDefined, baseLineValue) Then
            curve.ReportPoints.Add(reportPoint)
            _data.IsDirty = True
            curve.Window.Cycle.Dirty = True
            reportPoint.Curve.CalculateReportPoints()
            _data.OnNewReportPoint(New NewReportPointEventArgs(reportPoint))

            Return reportPoint
        End If
        Return Nothing
    End Function

    Public Function CreateAreaPoint(ByVal name As String, ByVal time As Double, _
        ByVal intercept As Double, ByVal xWidth As Double, ByVal offset As Double, ByVal curve As CurveItem) As AreaPointItem

        Dim areaPoint As AreaPointItem
        areaPoint = New AreaPointItem(name, time, intercept, xWidth, offset, curve)
        ' As with the validated report point, a failed CalculateAreaPoint returns Nothing and
        ' leaves the curve untouched. Success marks only the data as dirty, not the cycle.
        If areaPoint.CalculateAreaPoint Then
            curve.AreaPoints.Add(areaPoint)
            _data.IsDirty = True
            _data.OnNewAreaPoint(New NewAreaPointEventArgs(areaPoint))

            Return areaPoint
        End If
        Return Nothing
    End Function

    Public Function CreateWindow(ByVal cycleNumber As Integer, ByVal windowId As Integer, ByVal title As String) As WindowItem
        Dim cycle As CycleItem
        Dim window As WindowItem

        cycle = _data.Cycles(cycleNumber.ToString)
        ' The window is created with an empty string as its third argument and the given id and
        ' title.
        window = New WindowItem(cycle, windowId, "", title)
        cycle.Windows.Add(window)
        _data.IsDirty = True
        _data.OnNewWindow(New NewWindowEventArgs(window))

        Return window
    End Function

    Public Sub AddMethodScale(ByVal cycleNumber As Integer, ByVal windowId As Integer, _
        ByVal chartAxisId As Integer, ByVal autoScale As Boolean, ByVal min As Double, _
        ByVal max As Double, ByVal autoTick As Boolean, ByVal tickSize As Double, _
        ByVal axisLabel As String)
        Dim cycle As CycleItem
        Dim window As WindowItem
        Dim axis As AxisItem

        cycle = _data.Cycles(cycleNumber.ToString)
        window = cycle.Windows(windowId.ToString)

        ' The axis is taken from the window's AxisArray by index, so chartAxisId must be a valid
        ' position in that array.
        axis = window.AxisArray(chartAxisId)

        ' Explicit limits apply only when autoScale is False, and the tick size only when autoTick
        ' is also False. For example, autoScale False with autoTick True calls SetScale(min, max)
        ' and ignores tickSize. autoScale True ignores min, max, autoTick and tickSize. The label
        ' is set in every case.
        If Not autoScale Then
            axis.SetScale(min, max)

            If Not autoTick Then
                axis.SetTickSize(tickSize)
            End If
        End If

        axis.SetLabel(axisLabel)
        _data.IsDirty = True
        _data.OnNewMethodScale(New NewMethodScaleEventArgs(axis))
    End Sub

#End Region

#Region " Object Editing "
    Public Sub DeleteCurve(ByVal curve As CurveItem)
        ' Removes the curve from its window by name. No event, audit entry or cycle dirty flag is
        ' produced.
        curve.Window.Curves.Remove(curve.Name)

        _data.IsDirty = True
    End Sub

    Public Sub DeleteReportPoint(ByVal reportPoint As ReportPointItem)
        ' After removal the remaining points are recalculated. The audit message still reads the
        ' curve and cycle names through reportPoint.Curve, which keeps its reference after the
        ' point leaves the collection.
        reportPoint.Curve.ReportPoints.Remove(reportPoint.Name)
        _data.IsDirty = True
        reportPoint.Curve.CalculateReportPoints()
        reportPoint.Curve.Window.Cycle.Dirty = True
        _data.AuditTrail.AddAuditTrailEntry(String.Format("Deleted report point '{0}' in curve '{1}' for cycle '{2}'.", reportPoint.Name, reportPoint.Curve.Name, reportPoint.Curve.Window.Cycle.Name), "")
    End Sub

    Public Sub EditReportPoint(ByVal reportPoint As ReportPointItem, ByVal name As String, ByVal time As Double, _
    ByVal window As Double, ByVal baseline As Boolean)


        Dim curve As CurveItem = reportPoint.Curve
        ' The point is removed under its old name before renaming and then re-added, so the
        ' curve's collection ends up keyed by the new name rather than the stale one.
        curve.ReportPoints.Remove(reportPoint.Name)
        reportPoint.SetName(name)
        reportPoint.SetTime(time)
        reportPoint.SetWindow(window)
        reportPoint.SetBaseline(baseline)
        curve.ReportPoints.Add(reportPoint)
        _data.IsDirty = True
        reportPoint.Curve.Window.Cycle.Dirty = True
        ' Recalculates all points on the curve after the edited point is back in the collection.
        curve.CalculateReportPoints()

    End Sub

    Public Sub ClearAuditTrail()
        ' Clears the audit trail without setting the dirty flag.
        _data.AuditTrail.Clear()
    End Sub

    Public Sub SetKeywordValue(ByVal keyword As KeywordItem, ByVal newValue As String)

        ' Changes only the keyword's value and marks the data dirty; no event or audit entry is
        ' raised.
        keyword.SetValue(newValue)
        _data.IsDirty = True
    End Sub


    Public Sub SetSensorgramCaption(ByVal cycle As CycleItem, ByVal windowId As Integer, ByVal sensorgramCaption As String)
        ' The window is looked up inside the given cycle by the id's string form, e.g. windowId 1
        ' becomes key "1".
        Dim window As WindowItem = cycle.Windows(windowId.ToString)
        window.SetSensorgramCaption(sensorgramCaption)

        _data.IsDirty = True
        window.Cycle.Dirty = True
        _data.AuditTrail.AddAuditTrailEntry(String.Format("Changed sensorgram caption in cycle '{0}'.", cycle.Name), "")
        _data.OnSetSensorgramCaption(New NewWindowEventArgs(window))
    End Sub
#End Region

    Public Sub SetEnvironmentVariable(ByVal key As String, ByVal value As String)
        Dim environmentItem As EnvironmentVariableItem

        ' Upsert: an existing variable gets the new value, otherwise a new item with this key is
        ' added.
        If _data.EnvironmentVariables.ContainsKey(key) Then
            environmentItem = CType(_data.EnvironmentVariables.Item(key), EnvironmentVariableItem)
            environmentItem.SetValue(value)
        Else
            environmentItem = New EnvironmentVariableItem(key, value)
            _data.EnvironmentVariables.Add(environmentItem)
        End If

        _data.IsDirty = True
    End Sub

    Public Sub SetEnvironmentVariable(ByVal key As EnvironmentVariableKeys, ByVal value As String)
        Dim environmentItem As EnvironmentVariableItem

        ' Same upsert, but a newly created item is stored under the enum member's name.
        If _data.EnvironmentVariables.ContainsKey(key) Then
            environmentItem = CType(_data.EnvironmentVariables.Item(key), EnvironmentVariableItem)
            environmentItem.SetValue(value)
        Else
            environmentItem = New EnvironmentVariableItem(key.ToString, value)
            _data.EnvironmentVariables.Add(environmentItem)
        End If

        _data.IsDirty = True
    End Sub
    ''' <summary>
    ''' Adds or updates an environment variable
    ''' </summary>
    Public Sub SetEnvironmentVariable(ByVal key As ControlEnvironmentVariableKeys, ByVal value As String)
        Dim environmentItem As EnvironmentVariableItem

        ' Same upsert for the control keys enum, with new items named by the enum member's name.
        If _data.EnvironmentVariables.ContainsKey(key) Then
            environmentItem = CType(_data.EnvironmentVariables.Item(key), EnvironmentVariableItem)
            environmentItem.SetValue(value)
        Else
            environmentItem = New EnvironmentVariableItem(key.ToString, value)
            _data.EnvironmentVariables.Add(environmentItem)
        End If

        _data.IsDirty = True
    End Sub

    Public Sub BeginAuditTrailBatchUpdate()
        ' Maps directly onto the audit trail's BeginMultiUpdate. Its counterpart
        ' EndAuditTrailBatchUpdate passes the batch description to EndMultiUpdate, so the pairing
        ' rules are those of the audit trail.
        _data.AuditTrail.BeginMultiUpdate()
    End Sub

    Public Sub EndAuditTrailBatchUpdate(ByVal changeDescription As String)

        _data.AuditTrail.EndMultiUpdate(changeDescription)
    End Sub

    ''' <summary>
    ''' Public method to allow write of audit trail information
    ''' </summary>
    Public Sub AddAuditTrailEntry(ByVal changeDescription As String, ByVal comment As String)
        ' Writes the entry directly to the audit trail without marking the data dirty.
        _data.AuditTrail.AddAuditTrailEntry(changeDescription, comment)
    End Sub

    Public Sub SetChipInformation(ByVal chip As ChipInformation)
        ' Replaces the chip information on the result file information and marks the data dirty.
        _data.ResultFileInformation.SetChipInformation(chip)
        _data.IsDirty = True
    End Sub

    ''' <summary>
    ''' The single data manager that every method reads and changes; it is set once in the
    ''' constructor.
    ''' </summary>
    Private _data As DataManager
End Class
