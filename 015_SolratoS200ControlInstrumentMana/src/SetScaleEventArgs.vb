''' <summary>
''' Carries one axis-scaling request for a chart: the cycle, window and axis it applies to, either
''' automatic scaling or a fixed minimum and maximum, either automatic ticks or a fixed tick
''' spacing, and the axis label. Every value is set by the constructor and exposed read-only.
''' </summary>
Public Class SetScaleEventArgs
    Inherits EventArgs

    Private _cycle As Integer
    Private _windowId As Integer
    Private _axisId As Integer
    Private _autoScale As Boolean
    ''' <summary>
    ''' Min and Max are kept even when AutoScale is True, and nothing here checks that Min lies
    ''' below Max.
    ''' </summary>
    Private _min As Double
    Private _max As Double
    Private _autoTick As Boolean
    ''' <summary>
    ''' Tick is likewise kept even when AutoTick is True.
    ''' </summary>
    Private _tick As Double
    Private _axisLabel As String

    Public ReadOnly Property CycleId() As Integer
        Get
            Return _cycle
        End Get
    End Property

    Public ReadOnly Property WindowId() As Integer
        Get
            Return _windowId
        End Get
    End Property

    Public ReadOnly Property AxisId() As Integer
        Get
            Return _axisId
        End Get
    End Property

    Public ReadOnly Property AutoScale() As Boolean
        Get
            Return _autoScale
        End Get
    End Property

    Public ReadOnly Property Min() As Double
        Get
            Return _min
        End Get
    End Property

    Public ReadOnly Property Max() As Double
        Get
            Return _max
        End Get
    End Property

    Public ReadOnly Property AutoTick() As Boolean
        Get
            Return _autoTick
        End Get
    End Property

    Public ReadOnly Property Tick() As Double
        Get
            Return _tick
        End Get
    End Property

    Public ReadOnly Property AxisLabel() As String
        Get
            Return _axisLabel
        End Get
    End Property

    ''' <summary>
    ''' Parameters are stored in order without checks; cycle is exposed as CycleId.
    ''' </summary>
    Public Sub New(ByVal cycle As Integer, ByVal windowId As Integer, ByVal axisId As Integer, ByVal autoScale As Boolean, ByVal min As Double, ByVal max As Double, ByVal autoTick As Boolean, ByVal tick As Double, ByVal axisLabel As String)
        _cycle = cycle
        _windowId = windowId
        _axisId = axisId
        _autoScale = autoScale
        _min = min
        _max = max
        _autoTick = autoTick
        _tick = tick
        _axisLabel = axisLabel
    End Sub

End Class
