Imports System

''' <summary>
''' NewCycleEventEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewCycleEventEventArgs
    Inherits EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' This holds the created cycle event. The property has no setter, so handlers cannot
    ''' replace it.
    ''' </summary>
    Private _event As CycleEventItem

#End Region

#Region " Public Method Area "
    ''' <summary>
    ''' Returns the cycle event.
    ''' </summary>
    Public ReadOnly Property [CycleEvent]() As CycleEventItem
        Get
            Return Me._event
        End Get
    End Property

#End Region

#Region " Package Level Method Area "

    ''' <summary>
    ''' Constructor of the cycle event arguments when it was created.
    ''' </summary>
    ''' <param name="cycleEvent">The cycle event that was created.</param>
    Public Sub New(ByVal cycleEvent As CycleEventItem)
        MyBase.New()
        Me._event = cycleEvent
    End Sub

#End Region

End Class
