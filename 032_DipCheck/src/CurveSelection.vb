''' <summary>
''' One curve chosen in the read options: the row or pixel Lower, or with Averaged the mean of
''' Lower to Upper.
''' </summary>
Public Class CurveSelection
    Implements ICloneable

    Private _averaged As Boolean
    Private _lower As Integer
    Private _upper As Integer

    Public Property Averaged() As Boolean
        Get
            Return _averaged
        End Get
        Set(ByVal value As Boolean)
            _averaged = value
        End Set
    End Property

    Public Property Lower() As Integer
        Get
            Return _lower
        End Get
        Set(ByVal value As Integer)
            _lower = value
        End Set
    End Property

    Public Property Upper() As Integer
        Get
            Return _upper
        End Get
        Set(ByVal value As Integer)
            _upper = value
        End Set
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
End Class
