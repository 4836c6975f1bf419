' Sets an active flag and starts a named background thread that clears it after about 100
' milliseconds. IsActive reads the flag under a lock on the instance.
Imports System.Threading
Friend Class DelayTimer

    Private _active As Boolean

    Friend Sub StartTimer()
        ' The flag is set before the thread starts, so IsActive already reads True once StartTimer
        ' returns.
        _active = True

        Dim delayTimerThreadDelegate As New System.Threading.ThreadStart(AddressOf RunTimer)
        Dim delayTimerThread As New Thread(delayTimerThreadDelegate)
        delayTimerThread.Name = "Wizard navigator step change delay"
        delayTimerThread.Start()
    End Sub

    Private Sub RunTimer()
        Thread.Sleep(100)
        SyncLock Me
            _active = False
        End SyncLock
    End Sub

    Protected Friend ReadOnly Property IsActive() As Boolean
        Get
            SyncLock Me
                Return _active
            End SyncLock
        End Get
    End Property
End Class
