#Region " NewCycleEventArgs Class "

''' <summary>
''' NewCycleEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewCycleEventArgs
    Inherits System.EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' Unlike most event arguments here, this constructor is Public. ChartTitle is the only
    ''' value handlers can change, and it stays Nothing until one sets it.
    ''' </summary>
    Private _cycle As CycleItem
    Private _chartTitle As String

#End Region

#Region " Public Method Area "
    ''' <summary>
    ''' Constructor of the Cycle arguments when it was created.
    ''' </summary>
    ''' <param name="cycle">The cycle that was created.</param>
    Public Sub New(ByVal cycle As CycleItem)
        MyBase.New()
        Me._cycle = cycle
    End Sub

    ''' <summary>
    ''' Returns the Control cycle.
    ''' </summary>
    Public ReadOnly Property Cycle() As CycleItem
        Get
            Return Me._cycle
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the chart title applied to the sensogram.
    ''' </summary>
    Public Property ChartTitle() As String
        Get
            Return _chartTitle
        End Get
        Set(ByVal Value As String)
            _chartTitle = Value
        End Set
    End Property
#End Region

End Class

#End Region
