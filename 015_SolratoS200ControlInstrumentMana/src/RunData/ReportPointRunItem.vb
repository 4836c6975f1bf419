#Region " Imports "

#End Region

Namespace RunData
''' <summary>
''' Report Point object for Cycles
''' </summary>
''' <remarks>See Control Data Management for interface</remarks>
Public Class ReportPointRunItem
    Implements IComparable

#Region " Member Variables "

    Private _id As String
    Private _uniqueId As Integer
    Private _curveCommandId As Integer
    Private _wait As Boolean
    Private _referencePointId As Integer = -1
    ''' <summary>
    ''' -1 means no reference time yet. ReferencePointAvailable tests for exactly this value.
    ''' </summary>
    Private _referencePointTime As Single = -1.0!
    Private _time As Single = 0.0!
    Private _handled As Boolean = False
    Private _referencePointOffset As Single
    Private _offsetWindow As Single
    Private _baseLine As Boolean
    Private _quality As Boolean
    Private _valid As Boolean = False
    Private _absoluteResponse As Double

#End Region

#Region " Constructors "

    Public Sub New(ByVal id As String, ByVal uniqueId As Integer, ByVal wait As Boolean, ByVal referencePointId As Integer, ByVal referencePointTime As Single, ByVal curveCommandId As Integer, ByVal referencePointOffset As Single, ByVal offsetWindow As Single, ByVal baseLine As Boolean)
        _id = id
        _uniqueId = uniqueId
        _wait = wait
        _referencePointId = referencePointId
        _curveCommandId = curveCommandId
        _referencePointOffset = referencePointOffset
        _offsetWindow = offsetWindow
        _baseLine = baseLine
        ' Assigned through the property, after the offset is stored, so that _time is computed
        ' from both. Moving this above the offset assignment would leave Time missing the offset.
        Me.ReferencePointTime = referencePointTime
    End Sub

#End Region

#Region " Properties "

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

    Public ReadOnly Property ReferencePointAvailable() As Boolean
        Get
            ' Exact comparison with the -1 sentinel. Any other value, negative ones included,
            ' counts as available.
            If _referencePointTime <> -1.0! Then Return True
            Return False
        End Get
    End Property

    Public Property ReferencePointTime() As Single
        Get
            Return _referencePointTime
        End Get
        Set(ByVal value As Single)
            _referencePointTime = value
            ' Time follows the reference time: reference 120 with offset 30 gives 150. While the
            ' reference is still -1, Time is the offset minus 1.
            _time = _referencePointTime + _referencePointOffset
        End Set
    End Property

    Public ReadOnly Property ReferencePointOffset() As Single
        Get
            Return _referencePointOffset
        End Get
    End Property

    Public ReadOnly Property OffsetWindow() As Single
        Get
            Return _offsetWindow
        End Get
    End Property

    Public ReadOnly Property NeededTime() As Single
        Get
            ' End of the offset window around Time: 120 + 30 + 5 / 2 = 152.5.
            Return CType((_referencePointTime + _referencePointOffset + _offsetWindow / 2), Single)
        End Get
    End Property

    Public Property [Handled]() As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal Value As Boolean)
            _handled = Value
        End Set
    End Property

    Public ReadOnly Property Wait() As Boolean
        Get
            Return _wait
        End Get
    End Property

    Public ReadOnly Property BaseLine() As Boolean
        Get
            Return _baseLine
        End Get
    End Property

    Public ReadOnly Property Time() As Single
        Get
            Return _time
        End Get
    End Property

    Public ReadOnly Property AbsolutResponse() As Double
        Get
            Return _absoluteResponse
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Compare reportPoint with regards to time.
    ''' </summary>
    ''' <param name="obj">Object to compare to</param>
    ''' <returns>-1 if only this has a reference point, 1 if only obj has one, otherwise the rounded difference of the needed times</returns>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Throws if obj is not a ReportPointRunItem.
        Dim rp As ReportPointRunItem = CType(obj, ReportPointRunItem)
        'Sort on referencePoint available first.
        If Me.ReferencePointAvailable <> rp.ReferencePointAvailable Then 'If one has reference time
            If Me.ReferencePointAvailable Then Return -1
            Return 1
        Else 'Both has or not have referencepoint,shall be equals if both not has RP yet 
            Return Me.NeededTime.CompareTo(rp.NeededTime)
        End If
    End Function

    ''' <summary>
    ''' Create a report point calulation and calculate it.
    ''' </summary>
    ''' <param name="curve">The curve to make reportpoint from</param>
    ''' <param name="baselineDefined">Whether a baseline is defined or not.</param>
    ''' <param name="baselineValue">The actual baseline</param>
    ''' <returns>True if successful, otherwise false</returns>
    Friend Function Calculate(ByVal curve As CurveRunItem, ByVal baselineDefined As Boolean, ByVal baselineValue As Double) As Boolean
        ' The point is created at Time with the full offset window, not at NeededTime.
        Dim rp As Data.ControlDataManagement.ReportPointItem = _
            InstrumentManager.Instance.MethodControlItem.runData.Data.GetDataModifier.CreateReportPoint(_id, _time, _offsetWindow, _baseLine, curve.Curve, _
                    baselineDefined, baselineValue)
        ' Only Nothing counts as failure. An invalid point still returns True but leaves
        ' AbsolutResponse at its previous value, which is 0 if it was never set.
        If (rp Is Nothing) Then
            Return False
        End If
        If rp.IsValid Then
            _absoluteResponse = rp.AbsoluteResponse
        End If
        Return True

    End Function

#End Region

End Class

End Namespace
