' Implements a modal wizard step that shows one text label with Help, Back, Next and Close
' buttons, reached through a shared default instance created on demand. DoModal prepares the
' controls, loads data from the bag, sizes the form around the label and shows it. Each button
' handler writes data back to the bag, stores a WizardReturnValue in eRet_lc and sets
' DialogResult, which ends the modal loop. DoModal then clears DlgData and returns that value.
' AlignButtons, Next and Help all read DlgData, so it must be assigned before each DoModal call.
Imports System.Runtime.InteropServices
Imports Solrato.S200.Control.ApplicationManagement

Friend Class TextDlg

#Region "Class Specific"


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds a new form when none exists or the last one was disposed. The flag is set around
    ''' construction so the constructor registers that very object as the default instance.
    ''' </summary>
    Public Shared Property DefInstance() As TextDlg
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New TextDlg()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As TextDlg)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Closes only the shared default instance, and only when it is still alive. Other TextDlg
    ''' objects are left open.
    ''' </summary>
    Public Shared Sub CloseIfOpen()
        If Not m_vb6FormDefInstance Is Nothing AndAlso Not m_vb6FormDefInstance.IsDisposed Then
            m_vb6FormDefInstance.Close()
        End If
    End Sub



    ''' <summary>
    ''' Shared by all TextDlg objects. It is replaced whenever the getter finds it missing or
    ''' disposed.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As TextDlg
    Private Shared m_InitializingDefInstance As Boolean
#End Region

    ''' <summary>
    ''' Holds the button choice for the current DoModal call. It is reset to 0 so that closing the
    ''' window without a button returns 0.
    ''' </summary>
    Private eRet_lc As WizardReturnValue

    ''' <summary>
    ''' When no default instance exists, the object built by DefInstance becomes the default.
    ''' Otherwise the first object becomes the default only if this form's type declares the program
    ''' entry point.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'UPGRADE_WARNING: Couldn't resolve default property of object m_vb6FormDefInstance. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                'UPGRADE_WARNING: Couldn't resolve default property of object m_vb6FormDefInstance. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                m_vb6FormDefInstance = Me
            Else
                ' Any failure during the entry-point lookup is swallowed, leaving the default
                ' instance unset.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object m_vb6FormDefInstance. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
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
    ''' The order matters: data is loaded from the bag before AlignButtons reads DlgData.lWidth to
    ''' size the form. If an exception occurs, the result stays 0.
    ''' </summary>
    Public Overrides Function DoModal() As WizardReturnValue
        Try
            DoModal = 0
            eRet_lc = 0
            InitializeControls()
            BagIO(BagIODirection.FromBag)            'move the current data to the screen
            AlignButtons()

            ' Set the window position
            wizardService_gb.SetWizardPosition(Me)

            ShowDialog(ControlSoftware.MainForm)

            ' DlgData is cleared after every showing, so the caller must assign it again before
            ' the next DoModal call.
            DlgData = Nothing

            DoModal = eRet_lc

        Catch e As Exception
            Call ControlSoftware.ShowExceptionMessage(e)
        End Try
    End Function

    Public Overrides Sub InitializeControls()
    End Sub

    Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The out parameters are left untouched. When DlgData.VerifyAndBuild throws, the exception is
    ''' shown and the function falls through to its default value, False.
    ''' </summary>
    Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
        Try
            Return DlgData.VerifyAndBuild()
        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(Me, e)
        End Try
    End Function

    ''' <summary>
    ''' The bag is written before DialogResult is set. Setting DialogResult closes the modal form,
    ''' and because it is not Cancel, the Closing handler does not write the bag a second time.
    ''' </summary>
    Private Sub BackBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackBtn.Click
        Try
            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Back

            DialogResult = Windows.Forms.DialogResult.OK ' use OK to mark try again

        Catch e As Exception

            ControlSoftware.ShowExceptionMessage(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Abort rather than Cancel is used, so the Closing handler skips its own bag write.
    ''' </summary>
    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click
        Try
            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Close

            'cancel button is always understood as NOK
            DialogResult = Windows.Forms.DialogResult.Abort

        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(Me, e)

        End Try
    End Sub


    Private Sub TextDlg_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' ShowDialog reports Cancel when the window is closed by the title bar or from code
            ' without a button. In that case the screen data is still saved to the bag.
            If DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                'if we reach this point, the user has cancelled the dialog (or some function has called this).
                BagIO(BagIODirection.ToBag)
            End If

            ' The window position is saved on every close path, including closes made by the
            ' buttons.
            wizardService_gb.SaveWizardPosition(Me)
        Catch e As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, e)
        End Try
    End Sub

    Private Sub HelpBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpBtn.Click
        Try
            DlgData.ShowHelp()

        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(Me, e)
        End Try
    End Sub

    Private Sub NextBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextBtn.Click
        Dim ErrorMessage As String = Nothing
        Dim ErrorControl As Windows.Forms.Control = Nothing

        Try
            ' If verification fails, the dialog stays open. A message appears only when it is
            ' non-null and non-empty, and focus moves to the offending control when one was
            ' returned.
            If Not VerifyAndBuild(ErrorMessage, ErrorControl) Then
                If Not ErrorMessage Is Nothing Then
                    If ErrorMessage <> "" Then ControlSoftware.MessageBox(Me, ErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If

                If Not ErrorControl Is Nothing Then
                    ErrorControl.Focus()
                End If

                Return
            End If

            ' The bag is written only after verification succeeds.
            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Next
            DialogResult = Windows.Forms.DialogResult.OK

        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(Me, e)
        End Try

    End Sub


    Public Sub AlignButtons()
        ' total window placement
        Try
            ' lWidth is treated as 1/1440-inch units. For example, 7200 at 96 DPI gives 7200 × 96
            ' / 1440 = 480 px.
            Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440)

            ' Start movin' ==============================================================
            Const iMargin As Integer = 8

            Dim lRequiredFormHeight As Integer
            ' This is read after Width is set, so the label fits the new client width.
            Dim lClientRight As Integer = ClientRectangle.Width - (iMargin * 2)

            'MAIN TEXT
            TextLbl.Left = iMargin
            TextLbl.Top = iMargin * 2
            TextLbl.Width = lClientRight
            AdjustLabelSize(TextLbl, lClientRight)

            ' total window placement
            lRequiredFormHeight = iMargin * 2 + TextLbl.Height + BTNS_PNL_HEIGHT_PX + (Height - ClientSize.Height) + iMargin
            ' The required height is the label's top margin (16) + label height + panel height +
            ' border and caption height + 8. For example, a 40 px label with 39 px of borders
            ' needs 103 px plus the panel height. The result never drops below FORM_MIN_HEIGHT_PX.
            Height = Math.Max(FORM_MIN_HEIGHT_PX, lRequiredFormHeight)


            'CONTINUE / CANCEL + CLOSE + FURTHER / HELP
            BtnsPnl.Left = 0
            BtnsPnl.Height = BTNS_PNL_HEIGHT_PX
            BtnsPnl.Width = ClientRectangle.Width
            ' The panel is placed after Height is set, which keeps it at the bottom of the resized
            ' client area.
            BtnsPnl.Top = ClientRectangle.Height - BtnsPnl.Height

            HelpBtn.Height = BTN_HEIGHT_PX
            HelpBtn.Width = BTN_WIDTH_PX
            HelpBtn.Top = iMargin
            HelpBtn.Left = iMargin

            CloseBtn.Height = BTN_HEIGHT_PX
            CloseBtn.Width = BTN_WIDTH_PX
            CloseBtn.Top = HelpBtn.Top
            CloseBtn.Left = BtnsPnl.Width - CloseBtn.Width - iMargin

            NextBtn.Height = BTN_HEIGHT_PX
            NextBtn.Width = BTN_WIDTH_PX
            NextBtn.Top = HelpBtn.Top
            ' Next sits 7 px to the left of Close.
            NextBtn.Left = CloseBtn.Left - NextBtn.Width - 7

            BackBtn.Height = BTN_HEIGHT_PX
            BackBtn.Width = BTN_WIDTH_PX
            BackBtn.Top = HelpBtn.Top
            ' Buttons are laid out from the right. With a 400 px panel, Close is at 317, Next at
            ' 235 and Back at 160, right against Next.
            BackBtn.Left = NextBtn.Left - BackBtn.Width
        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(Me, e)
        End Try
    End Sub

#End Region

End Class
