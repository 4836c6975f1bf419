' Holds the definition of a report point that waits for its reference point, and issues
' ReportPointRunItem copies that are tracked until each is passed to Handle. Handled turns true
' when no copies are outstanding, which is also the case before the first copy is made. Setting
' ReferensPointTime pushes the time into every outstanding copy, whose own setter then recomputes
' Time as reference time plus offset. Unlike PendingAreaPoint, it also passes the current
' reference time to each new copy, so copies made after the time is known start with it.
Imports System
Imports Solrato.S200.Control.InstrumentManagement.RunData
Imports Solrato.LogManagement
Imports System.Reflection
Namespace RunData
Class PendingReportPoint
    Private Shared _log As log4net.ILog
    Private _id As String
    Private _runCycle As CycleRunItem
    Private _uniqueId As Integer
    Private _curveCommandId As Integer
    Private _wait As Boolean
    Private _referencePointId As Integer
    ''' <summary>
    ''' -1 marks a reference time that is not yet known. ReportPointRunItem treats -1 as having no
    ''' reference point, and its CompareTo sorts such copies after those that have one.
    ''' </summary>
    Private _refencePointTime As Single = -1.0!
    Private _referencePointOffset As Single
    Private _offsetWindow As Single
    Private _baseLine As Boolean
    Private _unhandledReportPointCopies As New ArrayList()
    Private _handled As Boolean = False

    Public ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property UniqueId() As Integer
        Get
            Return _uniqueId
        End Get
    End Property
    Public Property ReferensPointTime() As Single
        Get
            Return _refencePointTime
        End Get
        Set(ByVal Value As Single)
            _refencePointTime = Value
            ' Copies already handled are out of the list and keep their previous time.
            For Each rp As ReportPointRunItem In _unhandledReportPointCopies
                rp.ReferencePointTime = _refencePointTime
            Next
        End Set
    End Property
    Public Property ReferencePointId() As Integer
        Get
            Return _referencePointId
        End Get
        Set(ByVal Value As Integer)
            _referencePointId = Value
        End Set
    End Property

    Public ReadOnly Property CurveCommandId() As Integer
        Get
            Return _curveCommandId
        End Get

    End Property
    ''' <summary>
    ''' Computed from the outstanding copies only; _handled is not read.
    ''' </summary>
    Public ReadOnly Property [Handled]() As Boolean
        Get
            If (_unhandledReportPointCopies.Count = 0) Then
                If _log.IsDebugEnabled Then
                    _log.Debug("Handled: _curveReportPointCopies.Count =" & _unhandledReportPointCopies.Count)
                End If

                Return True
            Else
                If _log.IsDebugEnabled Then
                    _log.Debug("Handled: _curveReportPointCopies.Count =" & _unhandledReportPointCopies.Count)
                End If
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property PendingReportPointCount() As Integer
        Get
            Return _unhandledReportPointCopies.Count
        End Get
    End Property

    Public ReadOnly Property Wait() As Boolean
        Get
            Return _wait
        End Get
    End Property

    Public Sub New(ByVal id As String, ByVal uniqueId As Integer, ByVal wait As Boolean, ByVal referencePointId As Integer, ByVal curveCommandId As Integer, ByVal referencePointOffset As Single, ByVal offsetWindow As Single, ByVal baseLine As Boolean, ByVal runCycle As CycleRunItem)
        _id = id
        _uniqueId = uniqueId
        _wait = wait
        _referencePointId = referencePointId
        _curveCommandId = curveCommandId
        _referencePointOffset = referencePointOffset
        _offsetWindow = offsetWindow
        _baseLine = baseLine
        _runCycle = runCycle
        ' A negative offset window falls back to 5.
        If _offsetWindow < 0.0! Then
            _offsetWindow = 5.0!
        End If
        ' _log is shared, so each construction reassigns it with a logger obtained for this same
        ' type.
        _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ''' <summary>
    ''' The new copy's constructor sets Time to reference time plus offset. For example, a reference
    ''' time of 120 with an offset of 30 gives a Time of 150, and with a window of 5 its NeededTime
    ''' is 152.5.
    ''' </summary>
    Public Function CloneAndAddAsRunReportPoint() As RunData.ReportPointRunItem
        Dim rp As New RunData.ReportPointRunItem(_id, _uniqueId, _wait, _referencePointId, _refencePointTime, _curveCommandId, _referencePointOffset, _offsetWindow, _baseLine)
        _unhandledReportPointCopies.Add(rp)
        Return rp
    End Function

    Public Sub Handle(ByVal runReportPoint As ReportPointRunItem)
        If _log.IsDebugEnabled Then
            _log.Debug("Handle: Removing " & runReportPoint.Id() & " count=" & _unhandledReportPointCopies.Count)
        End If

        ' An item that is not outstanding leaves the count unchanged; the debug lines are written
        ' either way.
        If (_unhandledReportPointCopies.Contains(runReportPoint)) Then
            _unhandledReportPointCopies.Remove(runReportPoint)
        End If

        If _log.IsDebugEnabled Then
            _log.Debug("Handle: After Removing " & runReportPoint.Id() & " count=" & _unhandledReportPointCopies.Count)
        End If

    End Sub
    ''' <summary>
    ''' Looks up this point's id in the ReportPoints of each curve that the cycle's data reader
    ''' returns for the cycle name. It returns False at the first curve whose lookup throws
    ''' KeyNotFoundException, and True when there are no curves or every lookup succeeds.
    ''' </summary>
    Private Function AreAllCurveReportPointHandled() As Boolean
        'For all curves in cycle, there is a curve report point asigned with the id
        For Each c As Data.ControlDataManagement.CurveItem In _runCycle.Cycle.DataManager.GetDataReader.GetCurves(New Data.ControlDataManagement.DataSelection(_runCycle.Cycle.Name))
            Try
                Dim rp As Data.ControlDataManagement.ReportPointItem = c.ReportPoints.Item(_id)
            Catch ex As KeyNotFoundException
                Return False
            End Try
        Next
        Return True
    End Function
End Class
End Namespace
