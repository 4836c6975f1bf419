''' <summary>
''' Arguments of the RackTray events, holding what the handlers read.
''' </summary>
Public Class VialClickEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set only by the constructor, so handlers read the vial that was passed when the event was
    ''' raised.
    ''' </summary>
    Private _vial As Vial

    Public Sub New(ByVal vial As Vial)
        _vial = vial
    End Sub

    ''' <summary>
    ''' VialDropCompletedEventArgs inherits this property, so handlers of both events read the vial
    ''' in the same way.
    ''' </summary>
    Public ReadOnly Property Vial() As Vial
        Get
            Return _vial
        End Get
    End Property
End Class

''' <summary>
''' Raised before the tray selects, drags or drops a vial on its own; a handler that sets
''' Cancel stops the action.
''' </summary>
Public Class BeforeMouseActionEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Public Sub New(ByVal mouseAction As AutomaticMouseActions, ByVal vial As Vial)
    End Sub

    Public Sub New(ByVal mouseAction As AutomaticMouseActions, ByVal sourceVial As Vial, ByVal destinationVial As Vial)
    End Sub
End Class

Public Class VialDropRejectedEventArgs
    Inherits EventArgs

    Private _reason As DropRejectReason

    Public Sub New(ByVal sourceVial As Vial, ByVal destinationVial As Vial, ByVal reason As DropRejectReason)
        _reason = reason
    End Sub

    ''' <summary>
    ''' The only value this class keeps for handlers; it tells them why the drop was refused.
    ''' </summary>
    Public ReadOnly Property Reason() As DropRejectReason
        Get
            Return _reason
        End Get
    End Property
End Class

Public Class VialDropCompletedEventArgs
    Inherits VialClickEventArgs

    ''' <summary>
    ''' Passes the dropped vial to the base class, which stores it and exposes it as Vial.
    ''' </summary>
    Public Sub New(ByVal vial As Vial)
        MyBase.New(vial)
    End Sub
End Class

Public Class SelectedVialChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal previousVial As Vial, ByVal vial As Vial)
    End Sub
End Class

Public Class RackVisibleChangedEventArgs
    Inherits EventArgs

    Private _visible As Boolean

    Public Sub New(ByVal visible As Boolean)
        _visible = visible
    End Sub

    ''' <summary>
    ''' The new visibility of the rack, as passed when the event was raised.
    ''' </summary>
    Public ReadOnly Property Visible() As Boolean
        Get
            Return _visible
        End Get
    End Property
End Class

Public Class ExceptionEventArgs
    Inherits EventArgs

    Private _exception As Exception

    Public Sub New(ByVal exception As Exception)
        _exception = exception
    End Sub

    ''' <summary>
    ''' Returns the exception exactly as it was given to the constructor, so handlers can inspect or
    ''' log the original error.
    ''' </summary>
    Public ReadOnly Property Exception() As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
