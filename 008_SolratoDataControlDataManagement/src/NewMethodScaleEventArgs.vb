''' <summary>
''' NewMethodScaleEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewMethodScaleEventArgs
    Inherits EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' This holds the modified axis. It is set once by the constructor and is read-only
    ''' afterwards.
    ''' </summary>
    Private _axis As AxisItem

#End Region

#Region " Public Method Area "
    ''' <summary>
    ''' Constructor of the method scale arguments when the axis was modified.
    ''' </summary>
    ''' <param name="axis">The axis that was modified.</param>
    Public Sub New(ByVal axis As AxisItem)
        MyBase.New()
        Me._axis = axis
    End Sub

    ''' <summary>
    ''' Returns the Control axis.
    ''' </summary>
    Public ReadOnly Property Axis() As AxisItem
        Get
            Return Me._axis
        End Get
    End Property

#End Region

End Class
