''' <summary>
''' Event data that lets a handler set Handled to say it has dealt with a stop-run request; Handled
''' starts False and instances can only be created inside this assembly.
''' </summary>
Public Class StopRunEventArgs
    Inherits EventArgs


#Region " Member Variables "

    Private _handled As Boolean = False

#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Properties "

    Public Property Handled() As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal value As Boolean)
            _handled = value
        End Set
    End Property

#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Constructor "

    Friend Sub New()
    End Sub

#End Region

End Class
