' Holds one area point request of a run until the time of its reference point is known. Setting
' that reference time fixes the point's absolute time. NeededTime and CompareTo let a caller order
' pending items: those with a known reference come first, then the one with the earliest needed
' time. Calculate passes the stored time, window, width and offset with a curve to the run data
' modifier to create the point.
Imports log4net
Imports Solrato.S200.Control.InstrumentManagement.CommandConfiguration
Imports Solrato.Data.ControlDataManagement

Namespace RunData
#Region " AreaPointRunItem."
  Public Class AreaPointRunItem
    Implements IComparable
#Region "Members."
    Private _id As String
    Private _curveCommandId As Integer
    Private _referencePointId As Integer
    ''' <summary>
    ''' -1 marks that no reference time has been set yet; ReferencePointAvailable tests for exactly
    ''' this value.
    ''' </summary>
    Private _refencePointTime As Single = -1
    Private _handled As Boolean = False
    Private _referencePointOffset As Single
    Private _xWidth As Single
    Private _interceptWindow As Single
    Private _yOffset As Single
    Private _valid As Boolean = False
    ''' <summary>
    ''' Absolute time of the area point. The ReferensPointTime setter keeps it equal to reference
    ''' time plus offset, and it is passed to CreateAreaPoint.
    ''' </summary>
    Private _time As Single = 0
    Private _area As Single
    Private _lowArea As Single
    Private _offsetArea As Single
    Private Shared _log As ILog
#End Region
#Region "Properties."
    Public ReadOnly Property Id() As String
      Get
        Return _id
      End Get
    End Property


    Public ReadOnly Property ReferencePointAvailable() As Boolean
      Get
        If _refencePointTime <> -1 Then
          Return True
        Else
          Return False
        End If
      End Get
    End Property

    Public Property ReferensPointTime() As Single
      Get
        Return _refencePointTime
      End Get
      Set(ByVal Value As Single)
        _refencePointTime = Value
        _time = _refencePointTime + _referencePointOffset
      End Set
    End Property

    Public ReadOnly Property ReferencePointOffset() As Single
      Get
        Return _referencePointOffset
      End Get
    End Property

    Public ReadOnly Property NeededTime() As Single
      Get
        ' Latest time the curve must reach before the point can be calculated: reference time,
        ' offset, x width, half the intercept window and a margin of 5. Example: reference 10,
        ' offset 2, width 3, window 4 gives 10+2+3+2+5 = 22.
        Return _refencePointTime + _referencePointOffset + _xWidth + _interceptWindow / 2 + 5
      End Get
    End Property

    Public Property Handled() As Boolean
      Get
        Return _handled
      End Get
      Set(ByVal Value As Boolean)
        _handled = Value
      End Set
    End Property

#End Region
#Region "Public methods."
    Public Sub New(ByVal id As String, ByVal referencePointId As Integer, ByVal curveCommandId As Integer, ByVal referencePointOffset As Single, ByVal xWidth As Single, ByVal interceptWindow As Single, ByVal yOffset As Single)
      _id = id
      _referencePointId = referencePointId
      _curveCommandId = curveCommandId
      _referencePointOffset = referencePointOffset
      _xWidth = xWidth
      _interceptWindow = interceptWindow
      _yOffset = yOffset
      _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    ''' <summary>
    ''' Items with a known reference point sort before those without one; between items of the same
    ''' kind, the earlier NeededTime comes first. obj must be an AreaPointRunItem or the cast
    ''' throws.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
      Dim areaPointRunItem As AreaPointRunItem = CType(obj, AreaPointRunItem)
      Dim result As Integer
      If Not ReferencePointAvailable = areaPointRunItem.ReferencePointAvailable Then
        If ReferencePointAvailable Then
          result = -1
        Else
          result = 1
        End If
      Else
        result = NeededTime.CompareTo(areaPointRunItem.NeededTime)
      End If
      Return result
    End Function
    ' Used by CurveRunItem only. And only of CurveRunItem finds the necessary reference point
    Friend Function Calculate(ByVal curve As CurveRunItem) As Boolean
      ' Success is judged only by whether the modifier returns an object; Nothing means the area
      ' point was not created.
      If InstrumentManager.Instance.MethodControlItem.runData.Data.GetDataModifier.CreateAreaPoint(_id, _time, _interceptWindow, _xWidth, _yOffset, curve.Curve) Is Nothing Then
        Return False
      Else
        Return True
      End If
    End Function
#End Region
  End Class
#End Region
End Namespace
