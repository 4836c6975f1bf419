Option Strict Off
Option Explicit On

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.ExceptionManagement

Friend Class PowerDlg
    Inherits TooldriverBaseForm
    ''' <summary>
    ''' This is an OA date (days as a Double), so it can be compared with Now.ToOADate and with
    ''' offsets from TimeValue.
    ''' </summary>
    Private rLastLifeSign_Time_lc As Double 'Time of last life sign from instrument
    Private bDisableClose_lc As Boolean 'Disable the "close" dialog box icon
    Private eRet_lc As Solrato.S200.Control.ApplicationManagement.WizardReturnValue
    Private bAbort_lc As Boolean 'Cancel button was pushed

    Public Sub New()
        MyBase.New()

        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " Upgrade Support "
    Private Shared m_vb6FormDefInstance As PowerDlg
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As PowerDlg
        Get
            ' The flag tells the constructor to register this new instance as the default one.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New PowerDlg
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As PowerDlg)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ' Closes the default instance of the form if it is open.
    Public Shared Sub CloseIfOpen()
        If Not (m_vb6FormDefInstance Is Nothing) Then
            If Not m_vb6FormDefInstance.IsDisposed Then
                m_vb6FormDefInstance.Close()
            End If
        End If
    End Sub

#End Region

    '
    '*******************************************************************************
    'Function:
    '
    ' This function will initialize, show the form, hide the form as a modal
    ' dialog box, and return an indication of whether or not an error occured.
    '
    ' Input Parameters:
    '
    '  None
    '
    ' Output Parameters:
    '
    '  None
    '
    ' Possible Error:
    '
    '*******************************************************************************
    Public Overloads Overrides Function DoModal() As Solrato.S200.Control.ApplicationManagement.WizardReturnValue
        ' If an exception occurs, DoModal returns 0.
        Try
            DoModal = 0
            eRet_lc = 0
            bAbort_lc = False

            BagIO(BagIODirection.FromBag)
            InitializeControls()
            AlignButtons()
            [Global].wizardService_gb.SetWizardPosition(Me)
            Me.ShowDialog(ControlSoftware.MainForm)
            ' The data object is released once the modal dialog has returned.
            DlgData = Nothing
            Me.Close()
            ' eRet_lc stays 0 if the dialog closes without Back, Next or Close having set it.
            DoModal = eRet_lc

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    '
    '*******************************************************************************
    'Procedure:
    '
    ' This function will initialize controls that cannot (don't work) be
    ' initialized in the Form_Load event procedure.
    '
    ' Input Parameters:
    '
    '  None
    '
    ' Output Parameters:
    '
    '  None
    '
    ' Possible Error:
    '
    '*******************************************************************************
    Public Overrides Sub InitializeControls()
        Try
            NextBtn.Enabled = False
            ' This timer starts the power wait. ShowDialog is called after InitializeControls, so
            ' the first tick comes only once the dialog is on screen.
            Wait4OfflineTmr.Interval = 1000
            Wait4OfflineTmr.Enabled = True

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '
    '*******************************************************************************
    'Function:
    '
    ' Transfer data to/from a dialog box.
    '
    ' Input Parameters:
    '
    '  direction      Direction of data transfer
    '
    ' Output Parameters:
    '
    '
    ' Return Value:
    '
    '  True
    '
    ' Possible Error:
    '
    '*******************************************************************************
    Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean

        ' Nothing to do for this dialog box
        BagIO = True

    End Function

    '
    '*******************************************************************************
    'Function:
    '
    ' Verify the user input and build the XmlData object.
    '
    ' When OK is pushed on this dialog, this function is called. It is here
    ' that the contents of the Form controls are used to create
    ' the data object.
    '
    ' Input Parameters:
    '
    '  None
    '
    ' Output Parameters:
    ' 
    '  returnedErrorMessage               Holds NULL or an error message to
    '                                     display upon function return
    '  offendingControl                   Holds NULL or a reference to the 
    '                                     control that will receive focus
    '
    '
    ' Return Value:
    '
    '  True       if everything checks out and the XmlData object is created
    '  False      if invalid data is encountered
    '
    ' Possible Error:
    '
    '*******************************************************************************
    Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
        Try
            ' If an exception occurs, the result stays False, so Next does not proceed.
            VerifyAndBuild = DlgData.VerifyAndBuild
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Function

    Public Sub Wait4ConnectionLost()
        Try
            bDisableClose_lc = True
            ' A ComPort of 0 means the link has not been opened yet, so the port is assigned only
            ' once.
            If MonitorHL.ComPort = 0 Then   ' Not already initialized?
                MonitorHL.Priority = True ' Wait for instrument initialization
                MonitorHL.ComPort = ControlSoftware.ComPort
                [Global].wizardService_gb.DoEventsAndSleep()
            End If
            If MonitorHL.ConnectionState > AxBCOMLNKLib.lnkConnection.lnkOff Then
                ' Losing the connection is the expected outcome here, so the usual connection-lost
                ' message is suppressed until the wait ends.
                ControlSoftware.DisableConnectionLostMessage = True
                StatusLbl.Text = Resources.GetString(StringResourceId.SwitchOffInstrumentPrompt)
                StatusLbl.Refresh()

                ' This starts the 4-second life sign window from now.
                rLastLifeSign_Time_lc = Now.ToOADate
                ' MonitorHL_Exitcode queues the same command again if the process ends without a
                ' shutdown.
                MonitorHL.QueueSpawn = "REFLECT u"
                ' Wait up to 4 seconds after the last life sign. MonitorHL_Stdout and
                ' MonitorHL_Exitcode keep resetting rLastLifeSign_Time_lc, so the window starts
                ' again each time the instrument produces output. In OA date units 4 seconds is
                ' 4/86400 of a day, about 0.0000463. The loop also ends when the link drops to
                ' offline or the operator presses Back or Close.
                While (Now < Date.FromOADate(rLastLifeSign_Time_lc + TimeValue("00:00:04").ToOADate)) And (MonitorHL.ConnectionState > AxBCOMLNKLib.lnkConnection.lnkOff) And Not bAbort_lc
                    [Global].wizardService_gb.DoEventsAndSleep()
                End While
                If Not bAbort_lc Then
                    Dim rStartShutdown As Double = Now.ToOADate
                    ' The deadline is 20 seconds after the shutdown phase starts, stored as a
                    ' fraction of a day (20/86400) like the other OA date values.
                    Dim rShutdownTimeout As Double = rStartShutdown + TimeValue("00:00:20").ToOADate
                    'Check if instrument is shutting down
                    BackBtn.Enabled = False
                    DlgData.bBack = False
                    While (MonitorHL.ConnectionState > AxBCOMLNKLib.lnkConnection.lnkOff) And Not bAbort_lc
                        ' This is the remaining time as a fraction of a day. Once the deadline
                        ' passes the value turns negative and the timeout text is shown, but the
                        ' loop keeps waiting until the link is offline or the dialog is aborted.
                        Dim rTimeLeft As Double = rShutdownTimeout - Now.ToOADate
                        If rTimeLeft < 0 Then
                            StatusLbl.Text = Resources.GetString(StringResourceId.ShuttingDownCountdownTimeout)
                        Else
                            ' Converting the fraction back to a Date gives a time of day on the OA
                            ' base date, so Minute and Second read out the remaining time. For
                            ' example, 15/86400 shows "0:15".
                            Dim TimeShowValue As Date = Date.FromOADate(rTimeLeft)
                            StatusLbl.Text = Resources.GetString(OneParameterStringResourceId.ShuttingDownCountdownTime, Minute(TimeShowValue).ToString("0") & ":" & Second(TimeShowValue).ToString("00"))
                        End If
                        StatusLbl.Refresh()
                        [Global].wizardService_gb.DoEventsAndSleep()
                        ' The extra half second keeps the countdown label from being rewritten on
                        ' every pass of the loop.
                        System.Threading.Thread.Sleep(500)
                    End While
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        Finally
            bDisableClose_lc = False
            ControlSoftware.DisableConnectionLostMessage = False
        End Try
    End Sub

    Public Function Wait4Connection() As Boolean
        Try
            Wait4Connection = False
            bDisableClose_lc = True
            If MonitorHL.ComPort = 0 Then   ' Not already initialized?
                MonitorHL.Priority = True ' Wait for instrument initialization
                MonitorHL.ComPort = ControlSoftware.ComPort
                [Global].wizardService_gb.DoEventsAndSleep()
            End If

            StatusLbl.Text = Resources.GetString(StringResourceId.WaitForOnline)
            StatusLbl.Refresh()
            ' This wait has no timeout. Only a connection state at or above InstrumentFirstUse, or
            ' an abort from Back or Close, ends it.
            While (MonitorHL.ConnectionState < AxBCOMLNKLib.lnkConnection.lnkOn) And Not bAbort_lc
                [Global].wizardService_gb.DoEventsAndSleep()
            End While
            If Not bAbort_lc Then
                BackBtn.Enabled = False 'after connection is established back button should be disabled
                DlgData.bBack = False

                ' This test depends on the order of the eConnectionState values. A state at or
                ' beyond Starting is reported as a restart failure, and the standby wait below is
                ' skipped.
                If MonitorHL.ConnectionState >= AxBCOMLNKLib.lnkConnection.lnkFailed Then
                    Resources.MessageBox(MessageResourceId.InstrumentRestartFailure, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    Dim eCurrentState As State
                    ' Poll every half second until the instrument reports Standby (success) or
                    ' ShuttingDown (startup failure), or until the dialog is aborted. There is no
                    ' time limit.
                    While True
                        eCurrentState = ControlSoftware.GetCurrentState(StateToFetch.InstrumentState)
                        If eCurrentState = State.InitializationFailed Then
                            Resources.MessageBox(MessageResourceId.InstrumentStartupFailure, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit While
                        ElseIf eCurrentState = State.Ready Then
                            Wait4Connection = True
                            Exit While
                        End If
                        [Global].wizardService_gb.DoEventsAndSleep()
                        System.Threading.Thread.Sleep(500)
                        If bAbort_lc Then Exit While
                    End While
                End If
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        Finally
            bDisableClose_lc = False
        End Try
    End Function

    '
    '*******************************************************************************
    'Procedure:
    '
    ' Process a click on the Back button by storing the necessary data to the data
    ' object and the setting the return value to a back button value.
    '
    ' Input Parameters:
    '
    '  eventSender    The Button control object
    '
    '  eventArgs      Ignored
    '
    ' Output Parameters:
    '
    '  None
    '
    '*******************************************************************************
    Private Sub BackBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackBtn.Click

        Try
            ' Save data to data object
            BagIO(BagIODirection.ToBag)

            ' Set the return value and method termination
            eRet_lc = WizardReturnValue.Back
            ' This lets any running wait loop see the abort and return.
            bAbort_lc = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '
    '*******************************************************************************
    'Procedure:
    '
    ' Process a click on the Help button by calling the necessary function in the
    ' data object.
    '
    ' Input Parameters:
    '
    '  eventSender    The Button control object
    '
    '  eventArgs      Ignored
    '
    ' Output Parameters:
    '
    '  None
    '
    '*******************************************************************************
    Private Sub HelpBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpBtn.Click

        Try
            DlgData.ShowHelp()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '
    '*******************************************************************************
    'Procedure:
    '
    ' Process a click on the Next button by verifying/building the new data object,
    ' and displaying an error message if things do not check out.
    '
    ' Input Parameters:
    '
    '  eventSender   The Button control object
    '
    '  eventArgs     Ignored
    '
    ' Output Parameters:
    '
    '  None
    '
    '*******************************************************************************
    Private Sub NextBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextBtn.Click
        Dim sMessage As String = Nothing
        Dim offendingControl As Control = Nothing

        Try
            ' Verify data and build new data object
            If Not VerifyAndBuild(sMessage, offendingControl) Then
                ' The data object may fail without a message. In that case nothing is shown.
                If Not sMessage Is Nothing AndAlso sMessage <> "" Then
                    ControlSoftware.MessageBox(Me, sMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                If Not offendingControl Is Nothing Then offendingControl.Focus()
                Exit Sub
            End If

            ' Save data to data object
            BagIO(BagIODirection.ToBag)

            ' Set the return value and method termination
            eRet_lc = WizardReturnValue.Next
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '
    '*******************************************************************************
    'Procedure:
    '
    ' Process a click on the Cancel button by storing the necessary data to the data
    ' object and the setting the return value to a cancel button value.
    '
    ' Input Parameters:
    '
    '  eventSender    The Button control object
    '
    '  eventArgs      Ignored
    '
    ' Output Parameters:
    '
    '  None
    '
    '*******************************************************************************
    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click
        Try
            ' Save data to data object
            BagIO(BagIODirection.ToBag)

            ' Set the return value and method termination
            eRet_lc = WizardReturnValue.Close
            ' This lets any running wait loop see the abort and return.
            bAbort_lc = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub PowerDlg_Closing(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try

            ' Back and Next set DialogResult to OK and Close sets it to Abort. Cancel is left only
            ' when the window's close icon is used, so that is refused while a wait is running.
            If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel _
            AndAlso bDisableClose_lc Then
                'Disallow clicking the "close" icon!
                Beep()
                eventArgs.Cancel = True
            End If
            [Global].wizardService_gb.SaveWizardPosition(Me)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub MonitorHL_Exitcode(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles MonitorHL.Exitcode
        Try
            ' If the process ends without the shutdown flag, it is requeued. The life sign time is
            ' also reset, so the wait loop does not end early.
            If Not eventArgs.bShutdown Then
                ' Process terminated -- restart
                rLastLifeSign_Time_lc = Now.ToOADate
                MonitorHL.QueueSpawn = "REFLECT u"
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub MonitorHL_Stdout(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles MonitorHL.Stdout
        Try
            ' Any output from the instrument link counts as a life sign.
            rLastLifeSign_Time_lc = Now.ToOADate
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub Wait4OfflineTmr_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Wait4OfflineTmr.Tick
        Try
            ' The timer is switched off first so it fires only once. If events are processed
            ' during the long waits below, a timer that was still enabled could re-enter this
            ' handler.
            Wait4OfflineTmr.Enabled = False

            If DlgData.eType = DlgCls.eDlgType.ePowerOff Then
                Wait4ConnectionLost()
                StatusLbl.Text = Resources.GetString(StringResourceId.PowerIsOff)
            Else
                Wait4Connection()
                StatusLbl.Text = Resources.GetString(StringResourceId.PowerIsOn)
            End If
            ' Next is enabled whatever the wait ended with: success, failure message or abort.
            NextBtn.Enabled = True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Public Sub AlignButtons()
        Try
            ' lWidth is in twips. At 96 DPI there are 15 twips per pixel, so 7500 twips becomes a
            ' 500-pixel form.
            Me.Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440)
            ' This leaves an 8-pixel margin on each side of the client area.
            Dim iClientWidth As Integer = ClientRectangle.Width - 16
            Dim nRequiredFormHeight As Integer

            ' The application message
            TextLbl.Left = 8
            TextLbl.Top = 16
            TextLbl.Width = iClientWidth
            AdjustLabelSize(TextLbl, iClientWidth)

            Line1.Left = TextLbl.Left
            Line1.Width = iClientWidth
            Line1.Top = TextLbl.Top + TextLbl.Height + 7
            Line1.Height = 1
            Line1.BackColor = System.Drawing.SystemColors.ControlText

            StatusLbl.Left = TextLbl.Left
            StatusLbl.Width = iClientWidth
            StatusLbl.Top = Line1.Top + 7
            StatusLbl.AutoSize = True

            ' The height is the status label bottom plus the 37-pixel button panel, an 8-pixel gap
            ' and the window border. For example, Top 150, Height 13 and a 30-pixel border give
            ' 238. The form is never made shorter than 160.
            nRequiredFormHeight = StatusLbl.Top + StatusLbl.Height + BTNS_PNL_HEIGHT_PX + 8 + (Me.Height - Me.ClientSize.Height)
            Me.Height = Math.Max(FORM_MIN_HEIGHT_PX, nRequiredFormHeight)

            BtnsPnl.Left = 0
            BtnsPnl.Height = BTNS_PNL_HEIGHT_PX
            BtnsPnl.Width = ClientRectangle.Width
            ' The button panel is pinned to the bottom of the resized client area, so it must be
            ' placed after Me.Height is set.
            BtnsPnl.Top = ClientRectangle.Height - BtnsPnl.Height

            HelpBtn.Height = BTN_HEIGHT_PX
            HelpBtn.Width = BTN_WIDTH_PX
            HelpBtn.Top = 8
            HelpBtn.Left = 8

            CloseBtn.Height = BTN_HEIGHT_PX
            CloseBtn.Width = BTN_WIDTH_PX
            CloseBtn.Top = HelpBtn.Top
            CloseBtn.Left = BtnsPnl.Width - CloseBtn.Width - 8

            NextBtn.Height = BTN_HEIGHT_PX
            NextBtn.Width = BTN_WIDTH_PX
            NextBtn.Top = HelpBtn.Top
            NextBtn.Left = CloseBtn.Left - NextBtn.Width - 7

            BackBtn.Height = BTN_HEIGHT_PX
            BackBtn.Width = BTN_WIDTH_PX
            BackBtn.Top = HelpBtn.Top
            BackBtn.Left = NextBtn.Left - BackBtn.Width
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub
End Class
