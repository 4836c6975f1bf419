' Holds one area point's settings and hands out AreaPointRunItem copies of it, keeping each copy
' in a pending list until Handle is called with it. Setting ReferensPointTime stores the time and
' pushes it to every copy still pending, so a copy made before the time is known still receives
' it. Handled reports whether every copy handed out has been handled.
Imports System
Namespace RunData
Class PendingAreaPoint
    Private _runCycle As CycleRunItem
    Private _id As String
    Private _curveCommandId As Integer
    Private _referencePointId As Integer
    ''' <summary>
    ''' -1 means no reference time is known yet.
    ''' </summary>
    Private _refencePointTime As Single = -1.0!
    Private _handled As Boolean = False
    Private _referencePointOffset As Single
    Private _xWidth As Single
    Private _interceptWindow As Single
    Private _yOffset As Single
    ''' <summary>
    ''' Holds copies made by CloneAndAddAsRunAreaPoint that have not yet been passed to Handle.
    ''' </summary>
    Private _unhandledAreaPointCopies As New ArrayList()
    Public Property ReferensPointTime() As Single
        Get
            Return _refencePointTime
        End Get
        Set(ByVal Value As Single)
            _refencePointTime = Value
            ' Copies already removed by Handle keep the time they had.
            For Each rap As AreaPointRunItem In _unhandledAreaPointCopies
                rap.ReferensPointTime = _refencePointTime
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

    Public ReadOnly Property PendingAreaPointCount() As Integer
        Get
            Return _unhandledAreaPointCopies.Count
        End Get
    End Property
    Public ReadOnly Property [Handled]() As Boolean
        Get
            ' Also true before any copy has been made, as the list then starts empty.
            If (_unhandledAreaPointCopies.Count = 0) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New(ByVal id As String, ByVal referencePointId As Integer, ByVal curveCommandId As Integer, ByVal referencePointOffset As Single, ByVal xWidth As Single, ByVal interceptWindow As Single, ByVal yOffset As Single, ByVal runCycle As CycleRunItem)
        _runCycle = runCycle
        _id = id
        _referencePointId = referencePointId
        _curveCommandId = curveCommandId
        _referencePointOffset = referencePointOffset
        _xWidth = xWidth
        _interceptWindow = interceptWindow
        ' A negative window becomes 50, for example -1 gives 50, while zero is kept.
        If _interceptWindow < 0 Then
            _interceptWindow = 50
        End If
        _yOffset = yOffset
    End Sub

    Public Function CloneAndAddAsRunAreaPoint() As AreaPointRunItem
        ' The copy gets the current reference time if one is known, and any later
        ' ReferensPointTime set while it is pending.
        Dim ap As New RunData.AreaPointRunItem(_id, _referencePointId, _curveCommandId, _referencePointOffset, _xWidth, _interceptWindow, _yOffset)
        If _refencePointTime <> -1.0! Then
            ap.ReferensPointTime = _refencePointTime
        End If
        _unhandledAreaPointCopies.Add(ap)
        Return ap
    End Function

    Public Sub Handle(ByVal runAreaPoint As AreaPointRunItem)
        ' A copy that is not in the list, such as one already handled, is ignored.
        If (_unhandledAreaPointCopies.Contains(runAreaPoint)) Then
            _unhandledAreaPointCopies.Remove(runAreaPoint)
        End If

    End Sub


End Class
End Namespace
