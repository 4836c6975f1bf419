' Coordinates a user-triggered abort of an instrument run on the UI thread. Ctrl+Break, or a
' direct call to Abort, asks the instrument manager to abort. A small state machine driven by a
' 100 ms Windows Forms timer then waits for the instrument to recover and closes open dialog boxes
' one per tick. It then asks whether to wash and runs a countdown dialog that resets the
' instrument with or without washing. The Ctrl+Break trap is removed while an abort is in progress
' and reinstalled once the state returns to None or the instrument refuses the abort. Initialize
' must run first to wire the Ctrl+Break and instrument events.
#Region "Imports"
Imports log4net
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Windows.Forms

#End Region

Public NotInheritable Class AbortManager


#Region "Members"
    Private Shared _log As ILog
    ''' <summary>
    ''' Set to True by every State assignment other than None. WashQuestionAndPerformAbortCleanup
    ''' clears it before the wash question, so Aborting reads False while that question and the
    ''' countdown are shown.
    ''' </summary>
    Private Shared _aborting As Boolean = False

    'Timer for aborting - dirty, but necessary to let the dialogbox close
    'by user action end at the same time perform additional action.
    'Without this timer we are hit by a reentree problem and will never
    'run the additional action.
    Private Shared WithEvents _timer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Current step of the abort state machine. Tick restarts the timer only while this is
    ''' AbortingRecoverAfterAbort or RemoveAllDialogBoxes.
    ''' </summary>
    Private Shared _abortState As AbortState = AbortState.None
    ''' <summary>
    ''' Holds the user's answer to the wash question, which picks the countdown and the reset
    ''' callback.
    ''' </summary>
    Private Shared _washAfterAbort As Boolean ' False
#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting None ends the abort by hiding the abort status and reinstalling the Ctrl+Break trap,
    ''' so Abort can be triggered again. Any other value only marks the manager as aborting.
    ''' </summary>
    Private Shared Property State() As AbortState
        Get
            Return _abortState
        End Get
        Set(ByVal Value As AbortState)
            If Value = AbortState.None Then
                _aborting = False
                [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Abort)
                CtrlBreakTrap.Instance.InstallTrap()
            Else
                _aborting = True
            End If

            Log("New state: " & _abortState.ToString)

            _abortState = Value
        End Set
    End Property

    Public Shared ReadOnly Property Aborting() As Boolean
        Get
            Return _aborting
        End Get
    End Property

    ''' <summary>
    ''' Installs or removes the trap only when its current state differs, so setting the same value
    ''' twice has no effect.
    ''' </summary>
    Public Shared Property Enabled() As Boolean
        Get
            Return CtrlBreakTrap.Instance.IsTrapInstalled()
        End Get

        Set(ByVal value As Boolean)
            If value = True Then
                If CtrlBreakTrap.Instance.IsTrapInstalled = False Then
                    CtrlBreakTrap.Instance.InstallTrap()
                End If
            Else
                If CtrlBreakTrap.Instance.IsTrapInstalled Then
                    CtrlBreakTrap.Instance.RemoveTrap()
                End If
            End If
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Every member is shared, so the private constructor stops instances from being created.
    ''' </summary>
    Private Sub New()
    End Sub

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   Initialize()
    '- Purpose     :   To make necessary initializations.
    '-
    '---------------------------------------------------------------------------------
    Public Shared Sub Initialize()
        ' Each call to Initialize adds another handler, so calling it twice would make one
        ' Ctrl+Break run Abort twice.
        AddHandler CtrlBreakTrap.Instance.CtrlBreakPressed, AddressOf _ctrlBreakTrap_CtrlBreakPressed
        AddHandler InstrumentManager.Instance.AbortState, AddressOf _instrumentManager_AbortState
        CtrlBreakTrap.Instance.InstallTrap()
    End Sub

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   Abort
    '- Purpose     :   To abort
    '-
    '---------------------------------------------------------------------------------
    Public Shared Sub Abort()
        Try
            ' With the instrument offline, nothing happens: the trap stays installed and no status
            ' is shown.
            If InstrumentManager.Instance.InstrumentState.InstrumentOnline = False Then
                Return
            End If

            ' Removing the trap first keeps a second Ctrl+Break from starting another abort while
            ' this one runs.
            If CtrlBreakTrap.Instance.IsTrapInstalled() Then CtrlBreakTrap.Instance.RemoveTrap()

            [Global].mainForm_gb.StatusBar.ShowStatus(StatusItem.Abort, MainStatusMessages.Aborting)

            If InstrumentManager.Instance.Abort() Then
                ' Close wizard dialog
                [Global].controlSoftwareServices_gb.AbortWizard()

                ' When the instrument is still recovering, the machine polls that first. Otherwise
                ' it goes straight to closing dialogs.
                If InstrumentManager.Instance.RecoveringAfterAbort Then
                    State = AbortState.AbortingRecoverAfterAbort
                Else
                    State = AbortState.RemoveAllDialogBoxes
                End If

                _timer.Interval = 100
                ' The tick handler is called directly so the first step runs at once. Tick
                ' restarts the timer every 100 ms while a polling state remains.
                _timer_Tick(Nothing, New System.EventArgs)
            Else
                ' The instrument refused the abort, so the status is cleared and the trap restored
                ' by hand, because State was never changed.
                [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Abort)
                CtrlBreakTrap.Instance.InstallTrap()
            End If
        Catch ex As Exception
            Log("Exception:" & ex.ToString)
        End Try
    End Sub


    '---------------------------------------------------------------------------------
    '-
    '-   Name        :   Log
    '-
    '---------------------------------------------------------------------------------
    Public Shared Sub Log(ByVal logString As String)
        ' The logger is created lazily on first use and then reused.
        If _log Is Nothing Then _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

        _log.Debug(logString)
    End Sub

#End Region

#Region "Private Method"

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   RemoveAllDialogBoxes()
    '- Purpose     :   To remove all dialog boxes
    '-
    '---------------------------------------------------------------------------------
    Private Shared Function RemoveAllDialogBoxes() As Boolean
        Try
            ' True tells the state machine that no dialogs remain and it may move on to the wash
            ' question.
            If Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.Count <= 0 Then Return True
            ' Only the top dialog is closed per call. The returned False makes the machine wait
            ' for the next tick, which lets that dialog finish closing before the next one is
            ' handled.
            Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.GetTopForm.CloseDialog()
            Return False
        Catch ex As Exception
            Log("Exception: " & ex.ToString)
            ' An exception also counts as done, so the machine cannot stay stuck in
            ' RemoveAllDialogBoxes.
            Return True
        End Try
    End Function

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   HandleUnsavedResults
    '- Purpose     :   To make necessary things (save results, save ...) after a run
    '-
    '---------------------------------------------------------------------------------
    Private Shared Sub HandleUnsavedResults()
        Try
            Dim resultFile As Solrato.Data.ControlDataManagement.DataManager
            resultFile = [Global].mainForm_gb.GetResultFile

            If resultFile Is Nothing Then
                Return
            End If

            ' A final save runs only when one has not already been done for the current result
            ' file.
            If resultFile.FinalSaveHasBeenPerformed = False Then
                [Global].controlSoftwareServices_gb.FinalSaveAfterRun()
            End If

        Catch ex As Exception
            Log("Exception: " & ex.ToString)
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   WashQuestionAndPerformAbortCleanup
    '- Purpose     :   To finish an aborting
    '-
    '---------------------------------------------------------------------------------
    Private Shared Sub WashQuestionAndPerformAbortCleanup()
        Try
            ' The user interface stays disabled while the question and the countdown are shown.
            ' The Finally block re-enables it even when an exception occurs.
            StateManager.Instance.EnableUserInterface(False)
            _aborting = False

            If MyMessageBox.Show(MessageResourceId.WashAfterAbort, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                _washAfterAbort = True
            Else
                _washAfterAbort = False
            End If

            ' The state returns to None before the countdown, so the trap is reinstalled and the
            ' status cleared while the reset runs.
            State = AbortState.None

            If _washAfterAbort Then
                CountdownDialogBox.DoModal([Global].mainForm_gb, TimeLogIds.AbortWashing, AddressOf AbortResetWithWash)
            Else
                CountdownDialogBox.DoModal([Global].mainForm_gb, TimeLogIds.AbortNoWashing, AddressOf AbortResetWithoutWash)
            End If

        Catch ex As Exception
            Log("Exception: " & ex.ToString)
        Finally
            [Global].mainForm_gb.StatusBar.AbandonCountdown()
            StateManager.Instance.EnableUserInterface(True)

            ' Unsaved results are handled after every cleanup, including one that failed with an
            ' exception.
            HandleUnsavedResults()
        End Try
    End Sub

    Private Shared Sub AbortResetWithWash()
        InstrumentManager.Instance.AbortReset(True)
    End Sub

    Private Shared Sub AbortResetWithoutWash()
        InstrumentManager.Instance.AbortReset(False)
    End Sub

    Private Shared Sub OnAbortTimer()
        Log("->OnAbortTimer - State = " & _abortState.ToString)

        ' The loop moves through as many states as possible in one tick. Example: when recovery
        ' has finished and no dialogs are open, one tick goes from AbortingRecoverAfterAbort to
        ' RemoveAllDialogBoxes to WashQuestion and runs the cleanup.
        While True
            Select Case _abortState
                Case AbortState.AbortingRecoverAfterAbort
                    If InstrumentManager.Instance.RecoveringAfterAbort = False Then
                        State = AbortState.RemoveAllDialogBoxes
                    Else
                        Exit While
                    End If
                Case AbortState.RemoveAllDialogBoxes
                    If RemoveAllDialogBoxes() = False Then
                        Exit While
                    Else
                        State = AbortState.WashQuestion
                    End If
                Case AbortState.WashQuestion
                    WashQuestionAndPerformAbortCleanup()
                    Exit While
                Case Else
                    Log("--OnAbortTimer - Wrong State! Goto none")
                    ' _abortState is assigned directly here, so the setter's trap reinstall and
                    ' status hide do not run.
                    _abortState = AbortState.None
                    Exit While
            End Select
            Log("--OnAbortTimer - State = " & _abortState.ToString)
        End While
        Log("<-OnAbortTimer - State = " & _abortState.ToString)
    End Sub

#End Region

#Region "Event handlers for AbortManager object"

    '--------------------------------------------------------------------------------------
    '-
    '- Name        :   _timer_Tick()
    '- Purpose     :   To handle when timer event occures.
    '-
    '---------------------------------------------------------------------------------
    Private Shared Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        ' The timer is stopped first so a long step, such as the modal wash question, cannot be
        ' re-entered by further ticks.
        _timer.Stop()

        Try
            OnAbortTimer()
        Catch ex As Exception
            Log("Exception:" & ex.ToString)
        Finally
            If _abortState = AbortState.RemoveAllDialogBoxes OrElse _
               _abortState = AbortState.AbortingRecoverAfterAbort Then
                _timer.Start()
            End If
        End Try
    End Sub

#End Region

#Region "Event handlers for CtrlBreakTrap object"

    Private Shared Sub _ctrlBreakTrap_CtrlBreakPressed(ByVal sender As Object, ByVal e As System.EventArgs)
        Abort()
    End Sub

#End Region

#Region "Event handlers for InstrumentManager object"
    Private Shared Sub _instrumentManager_AbortState(ByVal sender As Object, ByVal e As AbortStateEventArgs)
        Select Case e.AbortState
            Case InstrumentManagement.AbortState.Abort
                Log("AbortState.Abort")
            Case InstrumentManagement.AbortState.Reset
                ' Of the instrument's abort notifications, only Reset changes the display; the
                ' others are just logged.
                [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Abort)
                Log("AbortState.Reset")
            Case InstrumentManagement.AbortState.Restart
                Log("AbortState.Restart")
            Case InstrumentManagement.AbortState.Wash
                Log("AbortState.Wash")
            Case InstrumentManagement.AbortState.Finished
                Log("AbortState.Finished")
        End Select
    End Sub
#End Region

End Class
