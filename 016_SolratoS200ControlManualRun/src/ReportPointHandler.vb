' Queues report point definitions read from a wizard bag, pins each one to a time when its
' injection event arrives from the result file, and creates report points on every curve of the
' newest cycle once enough data exists past that time. The nested AutoReportPoint parses one
' definition line and judges readiness. The handler keeps the pending list, reacts to the
' DataManager's NewEvent and NewCycle events, and uses a two-second timer to retry while points
' are still waiting. AttachToResultFile builds the shared instance and disposes any earlier one,
' and Instance throws until that has happened. A new cycle discards every pending point.
Option Explicit On 

Imports System.Windows.Forms
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement

'-------------------------------------------------------------------------------
''' <summary>
''' Mange the automatic report points
''' </summary>
''' <remarks>
''' This class can be used in three modes:
''' 1. Can be used in the form of an object where AttachToResultFile is not called
'''    and an instance is created for handling the report points manually
'''    (used by ManualCommands.ReportPoint)
''' 2. Used in the for of a singleton where AttachToResultFile is not called
'''    a internal singleton is used for handling the report points
'''    (used by manual loop)
''' 3. Like the singeton, but changing the result file when the user open
'''    another result file (used by Solrato.S200.Control.Forms.Results.Results)
''' </remarks>
Public Class ReportPointHandler
	Implements IDisposable

	'-------------------------------------------------------------------------------
	Private Class AutoReportPoint

		Public RelativeEvent As RelativeEvents
		Public RelativeTime As Integer
		''' <summary>
		''' Stays -1 until the matching event sets it to the event time plus RelativeTime, so any
		''' negative value means the event has not been seen yet.
		''' </summary>
		Public Time As Double = -1
		Public Name As String
		Public Baseline As Boolean
		Public Window As Integer

		''' <summary>
		''' Set once the point has been written, so that points can be removed after the For Each
		''' pass rather than while the list is being enumerated.
		''' </summary>
		Public RemoveMe As Boolean = False

		Public Sub New(ByVal definition As String)
			' A definition is exactly five fields, each separated by a single space or tab: event,
			' relative time, name, baseline flag and window, e.g. "InjectEnd 30 Stab 0 5". Two
			' adjacent separators produce an empty field and fail the count check.
			Dim items() As String = definition.Split(New Char() {" "c, ControlChars.Tab})
			If items.Length <> 5 Then
				Throw New ManualRunException(ManualRunExceptionType.InvalidNumberOfReportPointParameters, definition)
			End If

			' The event name is matched case-insensitively against RelativeEvents. An unknown name
			' or a non-numeric field throws, and AddReportPointsForCommand wraps that error.
			RelativeEvent = CType([Enum].Parse(GetType(RelativeEvents), items(0), True), RelativeEvents)
			RelativeTime = CInt(items(1))
			Name = items(2)
			' Any value other than "0" marks the point as a baseline.
			Baseline = Not items(3).Trim.Equals("0")
			Window = CInt(items(4))
		End Sub

		Public Function IsRelativeEventMissing() As Boolean
			Return Time < 0
		End Function

		Public Function IsDataReady(ByVal availableTime As Double) As Boolean
			If Time < 0 Then
				Return False
			ElseIf Time + System.Math.Ceiling(Window / 2) + 1 > availableTime Then
				Return False
			Else
				Return True
			End If
		End Function

	End Class

	'-------------------------------------------------------------------------------
	Private Enum RelativeEvents
		InjectStart
		InjectEnd
	End Enum


	'-------------------------------------------------------------------------------
	Dim WithEvents _resultFile As DataManager
	Dim WithEvents _pollTimer As New Timer

	Dim _pendingReportPoints As New ArrayList

	Private Const _REPORTPOINTS_KEY As String = "ReportPoints"

	Private Shared _instance_st As ReportPointHandler = Nothing

	'-------------------------------------------------------------------------------
	Public Shared ReadOnly Property Instance() As ReportPointHandler
		Get
			If _instance_st Is Nothing Then
				Throw New ManualRunException(ManualRunExceptionType.ReportPointHandlerIsNotAttactedToAResultFile)
			Else
				Return _instance_st
			End If
		End Get
	End Property

	'-------------------------------------------------------------------------------
	Public Shared Sub AttachToResultFile(ByVal resultFile As DataManager)
		' Disposing the previous instance first clears its WithEvents fields, which unhooks its
		' handlers so the old result file no longer drives it.
		DettachFromResultFile()
		_instance_st = New ReportPointHandler(resultFile)
	End Sub

	'-------------------------------------------------------------------------------
	Public Shared Sub DettachFromResultFile()
		If Not _instance_st Is Nothing Then
			_instance_st.Dispose()
			_instance_st = Nothing
		End If
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub New(ByVal resultFile As DataManager)
		_resultFile = resultFile

		' The timer starts disabled and is only started when points are still pending after a
		' check.
		_pollTimer.Enabled = False
		_pollTimer.Interval = 2000
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub Dispose() Implements IDisposable.Dispose
		' Setting the WithEvents fields to Nothing detaches the Tick, NewEvent and NewCycle
		' handlers.
		_pollTimer.Stop()
		_pollTimer = Nothing
		_resultFile = Nothing
		_pendingReportPoints = Nothing
	End Sub

	'-------------------------------------------------------------------------------
	''' <summary>
	''' Add report points to the pending report points
	''' </summary>
	Public Sub AddReportPointsForCommand(ByVal bagName As String)
		' Holds the definition text stored under "ReportPoints" in the given bag, one report point
		' per line.
		Dim reportPoints As String = _
				myWizardService_gb.WizardDefinition.GetString(bagName, _REPORTPOINTS_KEY)

		Try
			' Normalising CRLF to LF lets either line ending split correctly. Lines left blank
			' after trimming are skipped.
			reportPoints = reportPoints.Replace(ControlChars.CrLf, ControlChars.Lf)
			Dim reportPointsList As String() = reportPoints.Split(New Char() {ControlChars.Lf})

			For Each reportPoint As String In reportPointsList
				reportPoint = reportPoint.Trim(" "c, ControlChars.Tab)

				If reportPoint.Length > 0 Then
					_pendingReportPoints.Add(New AutoReportPoint(reportPoint))
				End If
			Next
		Catch ex As Exception
			' Points parsed before the failing line stay in the pending list.
			Throw New ManualRunException(ManualRunExceptionType.InvalidReportPointDefinition, New String() {"[" & bagName & "]", _REPORTPOINTS_KEY}, ex)
		End Try
	End Sub

	'-------------------------------------------------------------------------------
	''' <summary>
	''' Removes all report points
	''' </summary>
	''' <remarks>
	''' This is necessary when a manual loop is ended by the user, otherwise
	''' one report point would be attached to an event in the nex loop
	''' </remarks>
	Public Sub ClearPendingReportPoints()
		_pendingReportPoints.Clear()
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub AddReportPoint(ByVal reportPointData As AutoReportPoint, _
							   ByVal curves As ArrayList, ByVal usedReportPoints As ArrayList)

		' The new name is Name_ followed by one more than the highest integer suffix already used
		' in the cycle, compared case-insensitively. For example, existing "Stab_1", "stab_3" and
		' "Stab_x" give "Stab_4".
		Dim reportPointNumber As Double
		Dim lastReportPointNumber As Integer = 0
		Dim namePrefix As String = reportPointData.Name & "_"

		'find the greates report point number used for the report point
		For Each reportPoint As ReportPointItem In usedReportPoints
			If reportPoint.Name.ToLower.StartsWith(namePrefix.ToLower) Then
				If Double.TryParse(reportPoint.Name.Substring(namePrefix.Length),
						System.Globalization.NumberStyles.Integer,
						System.Globalization.NumberFormatInfo.InvariantInfo,
						reportPointNumber) Then

					' The range check keeps CInt from overflowing on very large suffixes.
					If reportPointNumber < Integer.MaxValue AndAlso reportPointNumber > Integer.MinValue AndAlso _
							CInt(reportPointNumber) > lastReportPointNumber Then

						lastReportPointNumber = CInt(reportPointNumber)
					End If
				End If
			End If
		Next

		Dim reportPointName As String = namePrefix & (lastReportPointNumber + 1).ToString
		Dim dataModifier As DataModifier = _resultFile.GetDataModifier()

		For Each curve As CurveItem In curves
			' The baseline search runs per curve: only baseline points on this same curve at or
			' before this point's time count, and the latest one wins.
			Dim existsBaseline As Boolean = False
			Dim baselineAbsoluteResponse As Double = 0
			Dim baselineTime As Double = 0

			'find the lates baseline
			For Each reportPoint As ReportPointItem In usedReportPoints
				If Not reportPoint.Curve Is curve Then Continue For
				If Not reportPoint.IsBaseline Then Continue For

				If reportPoint.Time <= reportPointData.Time AndAlso _
						reportPoint.Time > baselineTime Then

					existsBaseline = True
					baselineAbsoluteResponse = reportPoint.AbsoluteResponse
					baselineTime = reportPoint.Time
				End If
			Next

			' Each curve gets a point with the same name, along with whether a baseline was found
			' and that baseline's absolute response.
			dataModifier.CreateReportPoint(reportPointName, reportPointData.Time,
					reportPointData.Window, reportPointData.Baseline, curve,
					existsBaseline, baselineAbsoluteResponse)
		Next
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub AddAnyReportPointsThatAreReady()
		' The timer is stopped on entry and restarted only at the end if points remain, so at most
		' one retry is ever scheduled.
		_pollTimer.Stop()

		If _pendingReportPoints.Count > 0 Then
			'check if any report point can be calculated
			Dim relativeEventKnown As Boolean = False

			' Reading data is skipped entirely while no pending point has received its event time.
			For Each reportPoint As AutoReportPoint In _pendingReportPoints
				If Not reportPoint.IsRelativeEventMissing Then
					relativeEventKnown = True
					Exit For
				End If
			Next

			If relativeEventKnown Then
				'get last time
				Dim dataReader As DataReader = _resultFile.GetDataReader()
				' Cycles.Count is used as the selection text for the newest cycle.
				Dim LastCycle As Integer = dataReader.Cycles.Count
				Dim curves As ArrayList = dataReader.GetCurves(New DataSelection(LastCycle.ToString))

				' lastTime becomes the smallest last x value across curves that have data, so a
				' point is ready only when every such curve has reached it. If no curve has
				' points, it stays at MaxValue and every timed point counts as ready.
				Dim lastTime As Double = Double.MaxValue

				For Each curve As CurveItem In curves
					If curve.BDataCurve.NumberOfPoints > 0 Then
						Dim currTime As Double = curve.BDataCurve.GetLastX

						If lastTime > currTime Then
							lastTime = currTime
						End If
					End If
				Next

				' Existing report points are read once here, before any new ones are added in this
				' pass.
				Dim usedReportPoints As ArrayList = dataReader.GetReportPoints(New DataSelection(LastCycle.ToString))

				'for all report points where the data is available, calculate a report point
				For Each reportPoint As AutoReportPoint In _pendingReportPoints
					If reportPoint.IsDataReady(lastTime) Then
						AddReportPoint(reportPoint, curves, usedReportPoints)
						reportPoint.RemoveMe = True
					End If
				Next

				'remove all report points that are already done
				For i As Integer = _pendingReportPoints.Count - 1 To 0 Step -1
					Dim reportPoint As AutoReportPoint = _pendingReportPoints(i)
					If reportPoint.RemoveMe Then
						_pendingReportPoints.Remove(reportPoint)
					End If
				Next

				If _pendingReportPoints.Count > 0 Then
					_pollTimer.Start()
				End If
			End If
		End If
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub _resultFile_NewEvent(ByVal sender As Object, ByVal e As NewCycleEventEventArgs) _
			Handles _resultFile.NewEvent
		Try

			Dim relativeEvent As RelativeEvents
			' EV_INJECT_START maps to InjectStart, and EV_INJECT_READY or EV_INJECT_STOP map to
			' InjectEnd. EV_START only triggers a readiness check, and every other event is
			' ignored.
			Select Case e.CycleEvent.EventId
				Case BiaEvent.EV_INJECT_START
					relativeEvent = ReportPointHandler.RelativeEvents.InjectStart

				Case BiaEvent.EV_START
					AddAnyReportPointsThatAreReady()
					Exit Sub

				Case BiaEvent.EV_INJECT_READY, BiaEvent.EV_INJECT_STOP
					relativeEvent = RelativeEvents.InjectEnd

				Case Else
					Exit Sub
			End Select

			For Each reportPoint As AutoReportPoint In _pendingReportPoints
				If reportPoint.RelativeEvent = relativeEvent Then
					' Only the first matching event sets the time, so a later EV_INJECT_STOP does
					' not move a point already pinned by EV_INJECT_READY.
					If reportPoint.IsRelativeEventMissing Then
						' For example, an inject end at 250 with RelativeTime 30 gives Time 280.
						reportPoint.Time = e.CycleEvent.Time + reportPoint.RelativeTime
					End If
				End If
			Next

			AddAnyReportPointsThatAreReady()

		Catch ex As Exception
			' Errors are shown to the user instead of propagating back into the result file's
			' event.
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub _resultFile_NewCycle(ByVal sender As Object, ByVal e As NewCycleEventArgs) _
			Handles _resultFile.NewCycle

		Try
			' A new cycle drops every pending point, including ones still waiting for their event.
			_pollTimer.Stop()
			_pendingReportPoints.Clear()

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Sub

	'-------------------------------------------------------------------------------
	Private Sub _pollTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _pollTimer.Tick
		' The timer is stopped before the check so ticks do not repeat while it runs.
		' AddAnyReportPointsThatAreReady restarts it when points remain.
		_pollTimer.Stop()

		Try
			AddAnyReportPointsThatAreReady()

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Sub


End Class
