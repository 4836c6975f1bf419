''' <summary>
''' Hidden window that receives the power broadcasts of the system. It refuses a request to
''' suspend, so that a run is not cut off, and reports the request with PowerSave.
''' </summary>
Friend Class PowerSavePreventionForm
    Inherits System.Windows.Forms.Form

    Private Const WM_POWERBROADCAST As Integer = &H218
    Private Const PBT_APMQUERYSUSPEND As Integer = 0
    Private Const BROADCAST_QUERY_DENY As Integer = &H424D5144

    Public Event PowerSave(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        ShowInTaskbar = False
        CreateHandle()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_POWERBROADCAST AndAlso m.WParam.ToInt32() = PBT_APMQUERYSUSPEND Then
            RaiseEvent PowerSave(Me, EventArgs.Empty)
            m.Result = New IntPtr(BROADCAST_QUERY_DENY)
            Return
        End If
        MyBase.WndProc(m)
    End Sub
End Class
