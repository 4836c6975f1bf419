' Reports whether a 100 ms delay is running. Each StartTimer call raises a pending count under a
' lock on the instance and starts a thread that sleeps and then lowers it. IsActive stays true
' until the count reaches zero.
Imports System.Threading
Friend Class DelayTimer

    Private _active As Boolean
    Private _pending As Integer

    Friend Sub StartTimer()
        SyncLock Me
            _pending += 1
            _active = True
        End SyncLock

        Dim delayTimerThreadDelegate As New System.Threading.ThreadStart(AddressOf RunTimer)
        Dim delayTimerThread As New Thread(delayTimerThreadDelegate)
        delayTimerThread.Name = "Wizard navigator step change delay"
        delayTimerThread.Start()
    End Sub

    Private Sub RunTimer()
        Thread.Sleep(100)
        SyncLock Me
            _pending -= 1
            ' Overlapping starts extend activity: two starts 50 ms apart clear the flag about 100
            ' ms after the second one.
            If _pending = 0 Then
                _active = False
            End If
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
