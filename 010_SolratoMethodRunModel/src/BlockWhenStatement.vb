''' <summary>
''' Holds the timing options for when a block occurs: whether it falls first or last, an Every
''' count, a Distribute count, the name of a block it reoccurs in, and an IntervalStatus choosing
''' between no interval, the every mode and the distribute mode. Every and Distribute both start at
''' 1. Their setters run the new value through the shared VerifyEvery and VerifyDistribute checks,
''' which accept only values of 1 or more. A value such as 0 or -2 raises a ModelException and
''' leaves the old value in place. Because the checks are Friend Shared, they can also be called
''' without an instance. Setting IntervalSettings does not change Every or Distribute, and setting
''' those does not change IntervalSettings.
''' </summary>
Friend Class BlockWhenStatement
    Friend Enum IntervalStatus
        statusNone
        statusEvery
        statusDistribute
    End Enum

    Private _first As Boolean
    Private _last As Boolean
    Private _every As Integer = 1
    Private _distribute As Integer = 1
    Private _reoccurringInBlock As String = ""
    Private _intervalSettings As IntervalStatus = BlockWhenStatement.IntervalStatus.statusNone

    Friend Sub New()
    End Sub

    Friend Property First() As Boolean
        Get
            Return Me._first
        End Get
        Set(ByVal Value As Boolean)
            Me._first = Value
        End Set
    End Property

    Friend Property Last() As Boolean
        Get
            Return Me._last
        End Get
        Set(ByVal Value As Boolean)
            Me._last = Value
        End Set
    End Property

    Friend Property Every() As Integer
        Get
            Return Me._every
        End Get
        Set(ByVal Value As Integer)
            If Not BlockWhenStatement.VerifyEvery(Value) Then
                Throw New ModelException("Value must be an integer >0")
            Else
                Me._every = Value
            End If
        End Set
    End Property

    Friend Property Distribute() As Integer
        Get
            Return Me._distribute
        End Get
        Set(ByVal Value As Integer)
            If Not BlockWhenStatement.VerifyDistribute(Value) Then
                Throw New ModelException("Value must be an integer >0")
            Else
                Me._distribute = Value
            End If
        End Set
    End Property

    Friend Property ReoccurringInBlock() As String
        Get
            Return Me._reoccurringInBlock
        End Get
        Set(ByVal Value As String)
            Me._reoccurringInBlock = Value
        End Set
    End Property

    Friend Property IntervalSettings() As BlockWhenStatement.IntervalStatus
        Get
            Return Me._intervalSettings
        End Get
        Set(ByVal Value As BlockWhenStatement.IntervalStatus)
            Me._intervalSettings = Value
        End Set
    End Property

    Friend Shared Function VerifyEvery(ByVal EveryValue As Integer) As Boolean
        If EveryValue < 1 Then
            Return False
        End If
        Return True
    End Function

    Friend Shared Function VerifyDistribute(ByVal DistributeValue As Integer) As Boolean
        If DistributeValue < 1 Then
            Return False
        End If
        Return True
    End Function

End Class
