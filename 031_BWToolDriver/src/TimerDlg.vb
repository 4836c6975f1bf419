' Shows a modeless countdown of the tool's remaining run time and holds the countdown while the
' global flag bTimer_gb is off. A shared default instance is created on demand by DefInstance and
' released by CloseIfOpen. The expected path is DoModeless (owner, Init, layout, position, show),
' then StartTimer, which reads the run time from MyTool_gb and enables a 200 ms tick. Each tick
' works out the seconds left from _startTime, moving _startTime forward by any time spent paused.
' OnClosed sets _disposed so that ticks still arriving afterwards stop the timer.
Option Explicit On 

Imports Solrato.S200.Control.ApplicationManagement
Imports System.IO
Partial Friend Class TimerDlg
	Inherits TooldriverBaseForm

    '12.01.2005 Class Support Code Begin
    Private Shared m_vb6FormDefInstance As TimerDlg
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Sentinel for "no pause recorded"; compared against _pauseStartTime on every tick.
    ''' </summary>
    Private ReadOnly _NOTIME As DateTime = DateTime.MinValue
	Private lRunTime_lc As Integer
    Private _runTime As TimeSpan
    Private _startTime As DateTime
    ''' <summary>
    ''' Set on the first tick after bTimer_gb turns off, and cleared once the paused span has been
    ''' added to _startTime.
    ''' </summary>
    Private _pauseStartTime As DateTime = _NOTIME
    ''' <summary>
    ''' Set by OnClosed and reset by Init; TickTmr_Tick checks it before touching the form.
    ''' </summary>
    Private _disposed As Boolean = False

    ''' <summary>
    ''' This form becomes the default instance only if none exists yet, and then only when
    ''' DefInstance is building it or TimerDlg is the entry point's declaring type; any exception
    ''' from that check, such as a missing entry point, is ignored.
    ''' </summary>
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

    ''' <summary>
    ''' The flag set around New makes the constructor register the new form, so a missing or
    ''' disposed default is rebuilt transparently.
    ''' </summary>
    Public Shared Property DefInstance() As TimerDlg
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New TimerDlg
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As TimerDlg)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Clearing the reference makes the next DefInstance call build a fresh form.
    ''' </summary>
    Public Shared Sub CloseIfOpen()
        If m_vb6FormDefInstance IsNot Nothing AndAlso Not m_vb6FormDefInstance.IsDisposed Then
            m_vb6FormDefInstance.Close()
            m_vb6FormDefInstance = Nothing
        End If
    End Sub

	''' <summary>
	''' Init runs before AlignButtons and positioning so that the form shows the preparing text and
	''' the reset pause state; errors are shown rather than rethrown.
	''' </summary>
	Public Sub DoModeless()
		Try
            Me.Owner = ControlSoftware.MainForm
			Init()
			AlignButtons()
            wizardService_gb.SetWizardPosition(Me)
			Me.Show()
		Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Sub


	Private Sub Init()
		Try
            _disposed = False
            Me.TickTmr.Interval = 200
			' The countdown stays off until StartTimer finds a positive run time.
			TickTmr.Enabled = False
            TimeLbl.Text = Resources.GetString(StringResourceId.Preparing)
            Me._pauseStartTime = Me._NOTIME
			Dim szAviFile As String = Path.Combine(ControlSoftware.PathToSystem, "CogWheels.avi")
			If File.Exists(szAviFile) Then
            End If
		Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
	End Sub
	
	''' <summary>
	''' The run time is taken as seconds; zero or less shows the unknown-time text and leaves the
	''' tick disabled.
	''' </summary>
	Public Sub StartTimer()
		Try
			lRunTime_lc = MyTool_gb.GetRunTime()
            _runTime = TimeSpan.FromSeconds(MyTool_gb.GetRunTime)
            If _runTime.TotalSeconds <= 0 Then
				TimeLbl.Text = Resources.GetString(StringResourceId.UnknownTimeLeft)
			Else
                _startTime = Now
				TickTmr.Enabled = True
			End If
		Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try
	End Sub
	
	Private Sub TickTmr_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TickTmr.Tick
        Try
            ' The check is needed, the timer still elapses when the driver dialogues are disposed at the end of a run.
            If _disposed Then
                TickTmr.Stop()
                Exit Sub
            End If
            Dim szTime As String
            If bTimer_gb Then
                ' Shifts the start by the paused span so that the pause does not count. Example:
                ' start 10:00:00, pause seen 10:01:00, resumed 10:01:30, so the start becomes
                ' 10:00:30.
                If Me._pauseStartTime <> Me._NOTIME Then
                    Me._startTime = Me._startTime.Add(Now.Subtract(Me._pauseStartTime))
                    Me._pauseStartTime = Me._NOTIME
                End If


                ' Remaining time equals run time minus elapsed time, with CInt rounding to the
                ' nearest second.
                Dim totalSecondsLeft As Integer = CInt(Me._runTime.Subtract(Now.Subtract(Me._startTime)).TotalSeconds)
                ' A negative result stops the tick and shows the timeout text; exactly zero is
                ' still shown as 00:00:00.
                If totalSecondsLeft < 0 Then
                    TickTmr.Enabled = False
                    szTime = Resources.GetString(StringResourceId.CountdownTimeoutTimeValue)
                Else
                    ' Hours are left unpadded while minutes and seconds get two digits. Example:
                    ' 3725 s gives 1, then 125\60=2 becomes "02", then 3725 Mod 60=5 becomes "05",
                    ' so the result is "1:02:05".
                    If totalSecondsLeft \ 3600 > 0 Then
                        szTime = CStr(totalSecondsLeft \ 3600) & ":"
                    Else
                        szTime = "00:"
                    End If

                    If (totalSecondsLeft Mod 3600) \ 60 < 10 Then
                        szTime = szTime & "0" & CStr((totalSecondsLeft Mod 3600) \ 60) & ":"
                    Else
                        szTime = szTime & CStr((totalSecondsLeft Mod 3600) \ 60) & ":"
                    End If

                    If totalSecondsLeft Mod 60 < 10 Then
                        szTime = szTime & "0" & CStr(totalSecondsLeft Mod 60)
                    Else
                        szTime = szTime & CStr(totalSecondsLeft Mod 60)
                    End If
                End If

                TimeLbl.Text = Resources.GetString(OneParameterStringResourceId.CountdownTimerText, szTime)
            Else
                ' Only the first tick of a pause records its start, so the whole paused span is
                ' measured.
                If Me._pauseStartTime = Me._NOTIME Then
                    Me._pauseStartTime = Now
                End If
                TimeLbl.Text = szTimerMsg_gb
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub
	
	''' <summary>
	''' Lays the controls out top to bottom, each placed from the final size of the one above it.
	''' </summary>
	Public Sub AlignButtons()
		Dim lPanelHeight, lPanelWidth As Integer
		
		Try
            'It is really unclear as to why this window is using a local twips dimension constant.
            Me.Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440)

			' Leaves an 8 px margin on each side.
			lPanelWidth = Me.ClientRectangle.Width - 16

            TextLbl.Left = 8
            TextLbl.Width = lPanelWidth
            TextLbl.Top = 16
            AdjustLabelSize(TextLbl, lPanelWidth)

            Me.Line1.Left = TextLbl.Left
            Line1.Width = lPanelWidth
            ' Placed under TextLbl's height as AdjustLabelSize left it.
            Line1.Top = TextLbl.Top + TextLbl.Height + 7
            Line1.Height = 1
            Line1.BackColor = System.Drawing.SystemColors.ControlText

            TimeLbl.Left = 63 + TextLbl.Left
            TimeLbl.Top = Line1.Top + 7
            TimeLbl.Width = Me.ClientRectangle.Width - 8 - TimeLbl.Left
            TimeLbl.AutoSize = True

            ' Adds the non-client height (border and caption) plus an 8 px bottom margin, then
            ' applies the FORM_MIN_HEIGHT_PX minimum.
            lPanelHeight = TimeLbl.Top + TimeLbl.Height + (Me.Height - Me.ClientSize.Height) + 8
            Me.Height = Math.Max(FORM_MIN_HEIGHT_PX, lPanelHeight)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This dialog has no bag data or inputs, so these overrides accept everything, and only
    ''' modeless display is allowed.
    ''' </summary>
    Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean
        Return True
    End Function

    Public Overrides Function DoModal() As WizardReturnValue
        Throw New ToolDriverException(ToolDriverExceptionType.DoModalIsNotSupported)
    End Function

    Public Overrides Sub InitializeControls()
    End Sub

    Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The owner is still read before being cleared at the end, so the order of these steps
    ''' matters.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            ' Actions have to be taken here that
            ' happen not matter what reason for closing.
            ' Otherwise we are having problems with the boxes
            ' waiting for a reply to the question and making the user
            ' think the dialog has not been closed.

            ' This will end any attempt to restart the tick timer.
            Me._disposed = True
            Me.TickTmr.Stop()

            'Have to do this to remove when viewing the Z-Order of the application.
            If System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
                ' Brings the owner forward only while the application has an active form.
                Me.Owner.Activate()
            End If
            Me.Owner.RemoveOwnedForm(Me)
            Me.Owner = Nothing
            MyBase.OnClosed(e)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

End Class
