' Shows a modal dialog, centred on a parent form, that runs a worker procedure on the UI thread
' while showing an animated countdown to its estimated finish. The shared DoModal builds and
' initialises an instance, then the instance DoModal shows it. OnLoad starts the work and
' animation timers, and the first work tick runs the worker and closes the dialog with OK, or with
' Abort if it threw. A thrown exception is parked in the shared _lastException and rethrown,
' wrapped, after the dialog closes. The countdown timing is saved or discarded according to the
' result.
Option Explicit On 
Option Strict On

Imports System.Windows.Forms


''' <summary>This class supports the DoModal method.  This allows clients access to a function 
''' via a window procedure.
''' </summary>
Friend Class CountdownDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Private _workerProcedure As WorkerProcedure
    Private _countdownTimerData As CountdownTimerData
    ''' <summary>
    ''' Shared across all instances, so the shared DoModal clears it before each run; only the work
    ''' tick sets it.
    ''' </summary>
    Private Shared _lastException As Exception

    Public Shared Function DoModal(ByVal parentForm As Form, _
                            ByVal countdownId As TimeLogIds, _
                            ByVal workerProcedure As WorkerProcedure) As Boolean
        Using dlg As CountdownDialogBox = New CountdownDialogBox()

        _lastException = Nothing
        dlg.InitializeDialog(countdownId, workerProcedure)

        ' Blocks until the dialog closes. The result is False only for Abort, which the work tick
        ' sets exactly when the worker threw, so the check below then throws instead of returning.
        Dim ret As Boolean = dlg.DoModal(parentForm)
        If _lastException IsNot Nothing Then
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.WorkerProcedureError, _lastException)
        End If

        Return ret
        End Using
    End Function

    Private Sub InitializeDialog(ByVal countdownId As TimeLogIds, _
                            ByVal workerProcedure As WorkerProcedure)
        _workerProcedure = workerProcedure
        _countdownTimerData = New CountdownTimerData(countdownId)

        Me.Text = "Solrato S200 Control Software"
        _countdownLabel.Text = _countdownTimerData.GetCountdownTimerText() & "..."

        ' Sizes the client area so the label, measured while it holds the longer "..." text, has
        ' equal left and right margins. For example, Left 12 and Width 200 give 224, which is kept
        ' only if it is wider than the current width.
        Dim clientSize As System.Drawing.Size = New System.Drawing.Size( _
                _countdownLabel.Width + _countdownLabel.Left * 2, _
                MyBase.ClientSize.Height)
        clientSize.Width = System.Math.Max(clientSize.Width, MyBase.ClientSize.Width)
        MyBase.ClientSize = clientSize
        _countdownTimer.Start()
        _countdownLabel.Text = _countdownTimerData.GetCountdownTimerText()
    End Sub

    Private Function DoModal(ByVal parentForm As Form) As Boolean
        Dim loc As System.Drawing.Point
        ' Integer division centres the dialog on the parent. For example, parent Left 100 and
        ' Width 800 with dialog Width 300 give X = 100 + 400 - 150 = 350.
        loc.X = parentForm.Left + parentForm.Width \ 2 - Me.Width \ 2
        loc.Y = parentForm.Top + parentForm.Height \ 2 - Me.Height \ 2
        MyBase.StartPosition = FormStartPosition.Manual
        MyBase.Location = loc

        Dim dlgResult As DialogResult = MyBase.ShowDialog(parentForm)

        ' Abort means the worker failed, so its timing is dropped. Any other result, including a
        ' close the work tick did not make, saves it.
        If (dlgResult = DialogResult.Abort) Then
            _countdownTimerData.StopAndDiscard()
        Else
            _countdownTimerData.StopAndSave()
        End If

        Return (dlgResult <> DialogResult.Abort)
    End Function

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        _workTimer.Start()
        _animationTimer.Start()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        _workTimer.Stop()
        _animationTimer.Stop()
        _countdownTimer.Stop()
        MyBase.OnClosed(e)
    End Sub

    Private Sub _workTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _workTimer.Tick
        Try
            ' The timer is stopped before the worker runs so that the worker is invoked only once.
            _workTimer.Stop()
            _workerProcedure.Invoke()
            ' Setting DialogResult on a modal form closes it, which ends ShowDialog in the
            ' instance DoModal.
            MyBase.DialogResult = DialogResult.OK
        Catch ex As Exception
            _lastException = ex
            MyBase.DialogResult = DialogResult.Abort
        End Try
    End Sub

    Private Sub _countdownTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _countdownTimer.Tick
        Try
            _countdownLabel.Text = _countdownTimerData.GetCountdownTimerText()
        Catch ex As Exception
            ' Static locals in an instance method are kept per dialog, and this flag is never
            ' reset. Only the first failure is reported, and later ticks, during or after that
            ' report, return quietly.
            Static showingExceptionDialog As Boolean = False
            If showingExceptionDialog Then
                Return
            End If
            showingExceptionDialog = True
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _animationTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _animationTimer.Tick
        Try
            ' The index steps 1, 2, 3 and then back to 0, so the frames cycle 1-2-3 on successive
            ' ticks.
            Static imageIndex As Integer = 0
            imageIndex += 1
            Select Case imageIndex
                Case 1
                    _animationPictureBox.Image = _frame1PictureBox.Image
                Case 2
                    _animationPictureBox.Image = _frame2PictureBox.Image
                Case Else
                    _animationPictureBox.Image = _frame3PictureBox.Image
                    imageIndex = 0
            End Select
        Catch ex As Exception
            Static showingExceptionDialog As Boolean = False
            If showingExceptionDialog Then
                Return
            End If
            showingExceptionDialog = True
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
