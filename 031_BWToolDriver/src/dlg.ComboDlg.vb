' Runs one wizard page that shows a checked list whose checks and per-item help texts live in
' DlgData. DoModal loads the bag, lays out the controls and blocks in ShowDialog until a button
' handler sets eRet_lc and DialogResult, then returns eRet_lc. Check changes go to DlgData as the
' user makes them, and every way of closing writes the state back to the bag. The list counts
' items from 0 and DlgData counts them from 1, so each call adds one. A shared default instance is
' recreated on demand once it has been disposed.
Option Strict Off
Option Explicit On

Imports System.ComponentModel

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Framework
Imports Solrato.ExceptionManagement
Imports Solrato.Data

Friend Class ComboDlg
    Inherits TooldriverBaseForm

#Region " Declarations "
    '** Wizard return value
    Private eRet_lc As WizardReturnValue

#End Region

    ''' <summary>
    ''' Both the result and eRet_lc start as Close, so a window closed from its title bar, or an
    ''' exception, returns Close.
    ''' </summary>
    Public Overrides Function DoModal() As WizardReturnValue
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            DoModal = WizardReturnValue.Close
            eRet_lc = WizardReturnValue.Close
            BagIO(BagIODirection.FromBag)
            Call InitializeControls()
            AlignButtons()
            [Global].wizardService_gb.SetWizardPosition(Me)
            ' Blocks until a button handler sets DialogResult or the window is closed; eRet_lc
            ' holds whichever button ended it.
            Me.ShowDialog(ControlSoftware.MainForm)
            DlgData = Nothing
            Close()
            DoModal = eRet_lc
        Catch exc As Exception
            Call ControlSoftware.ShowExceptionMessage(exc)
        End Try
    End Function

    Public Overrides Sub InitializeControls()
        Try
            ' With an empty list, setting index 0 throws, and the handler below shows the error.
            CBLst.SelectedIndex = 0
            HelpLbl.Text = DlgData.CbLbGetHelpText(1)
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' A failure is shown to the user and leaves the Boolean default, False.
    ''' </summary>
    Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean
        Try
            BagIO = DlgData.BagIO(direction)
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Function

    ''' <summary>
    ''' DlgData.VerifyAndBuild takes no arguments, so returnedErrorMessage and offendingControl keep
    ''' whatever the caller passed in. An exception returns False.
    ''' </summary>
    Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
        Try
            Return DlgData.VerifyAndBuild()
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Function

    Private Sub BackBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackBtn.Click
        Try
            ' The state is saved before DialogResult is set, because setting it ends ShowDialog in
            ' DoModal.
            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Back
            DialogResult = System.Windows.Forms.DialogResult.OK
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Sub

    Private Sub CBLst_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles CBLst.SelectedIndexChanged
        ' Errors are ignored; the guard covers events raised after DoModal has cleared DlgData.
        On Error Resume Next
        If Not DlgData Is Nothing Then
            ' The list is 0-based and DlgData is 1-based, so selected index 2 asks for help text
            ' 3.
            HelpLbl.Text = DlgData.CbLbGetHelpText(((CBLst.SelectedIndex) + 1))
        End If
    End Sub

    Private Sub CBLst_ItemCheck(ByVal eventSender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles CBLst.ItemCheck
        On Error Resume Next
        ' Only changes made while the form is visible are forwarded. ItemCheck fires before the
        ' check changes, so e.NewValue is the state being applied, not CBLst's current one.
        If Me.Visible Then
            DlgData.CbLbSetCheck((e.Index + 1), IIf((e.NewValue = CheckState.Checked), True, False))
        End If
    End Sub

    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click

        On Error Resume Next
        BagIO(BagIODirection.ToBag)
        eRet_lc = WizardReturnValue.Close
        ' Close ends the dialog through Cancel while Back and Next use OK; DoModal returns eRet_lc
        ' in every case.
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub ComboDlg_Closing(ByVal eventSender As Object, ByVal eventArgs As CancelEventArgs) Handles MyBase.Closing

        Try
            ' Every close path runs this handler, so the bag also receives the current values when
            ' the title bar closes the window.
            BagIO(BagIODirection.ToBag)
            Call [Global].wizardService_gb.SaveWizardPosition(Me)
            'Free the DefInstance reference if it was used.
            m_vb6FormDefInstance = Nothing
        Catch exc As Exception
            ExceptionManager.Instance.ShowDialog(Me, exc)
        End Try

    End Sub

    Private Sub HelpBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpBtn.Click
        Try
            DlgData.ShowHelp()
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Sub

    Private Sub NextBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextBtn.Click
        ' The message starts empty, so a failed check with no text shows no message box.
        Dim msg As String = ""
        Dim offendingControl As Control = Nothing

        Try
            ' A failed check returns early, which keeps the page open and leaves eRet_lc
            ' unchanged.
            If Not VerifyAndBuild(msg, offendingControl) Then
                If Not msg Is Nothing AndAlso msg <> "" Then
                    ControlSoftware.MessageBox(Me, msg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                If offendingControl IsNot Nothing Then
                    offendingControl.Focus()
                End If

                Return
            End If


            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Next
            DialogResult = System.Windows.Forms.DialogResult.OK
        Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Sub

#Region " Helper Functions "
    Public Sub AlignButtons()
        Dim i, maxwidth As Integer
        Try
            ' Converts DlgData.lWidth from twips (1440 per inch) to pixels and adds the border
            ' width. For example, 7200 twips at 96 DPI gives a 480-pixel client area.
            Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440) + (Width - ClientSize.Width)
            maxwidth = ClientRectangle.Width - 16
            ' top row
            TextLbl.Left = 8
            TextLbl.Top = 16
            TextLbl.Width = maxwidth
            [Global].AdjustLabelSize(TextLbl, maxwidth)

            ' list
            CBLst.Left = TextLbl.Left
            CBLst.Top = TextLbl.Top + TextLbl.Height + 7
            CBLst.Width = maxwidth

            ' Shows at most 10 rows plus one spare row at 15 pixels each: 3 items give 60 pixels,
            ' and 25 items give 165.
            CBLst.Height = (Math.Min(10, CBLst.Items.Count) + 1) * 15

            ' Line under list and command buttons
            HelpLine.Left = TextLbl.Left
            HelpLine.Top = CBLst.Top + CBLst.Height + 7
            HelpLine.Width = maxwidth
            HelpLine.Height = 2
            HelpLine.BackColor = SystemColors.ControlText

            ' Helptextlbl
            HelpLbl.Left = TextLbl.Left
            HelpLbl.Width = maxwidth
            HelpLbl.Top = HelpLine.Top + HelpLine.Height + 7
            HelpLbl.Height = HELP_LBL_HEIGHT_PX

            ' buttonsarea
            i = HelpLbl.Top + HelpLbl.Height + BTNS_PNL_HEIGHT_PX + MARG_HELP_BTN_TO_PNL_UP_PX
            ' Lays out the client height from the stacked controls and keeps it at least
            ' FORM_MIN_HEIGHT_PX, then adds the title bar and border height.
            Height = Math.Max(FORM_MIN_HEIGHT_PX, i) + (Height - ClientSize.Height)
            BtnsPnl.Left = 0
            BtnsPnl.Height = BTNS_PNL_HEIGHT_PX
            BtnsPnl.Width = ClientRectangle.Width
            ' Pins the panel to the bottom of the client area after the height has been set above.
            BtnsPnl.Top = ClientRectangle.Height - BtnsPnl.Height

            ' help button
            HelpBtn.Height = BTN_HEIGHT_PX
            HelpBtn.Width = BTN_WIDTH_PX
            HelpBtn.Top = 8
            HelpBtn.Left = 8

            ' close button
            CloseBtn.Height = BTN_HEIGHT_PX
            CloseBtn.Width = BTN_WIDTH_PX
            CloseBtn.Top = HelpBtn.Top
            ' Buttons are placed right to left: Close sits 8 pixels from the right edge, Next sits
            ' 7 pixels left of Close, and Back touches Next.
            CloseBtn.Left = BtnsPnl.Width - CloseBtn.Width - 8

            ' next button
            NextBtn.Height = BTN_HEIGHT_PX
            NextBtn.Width = BTN_WIDTH_PX
            NextBtn.Top = HelpBtn.Top
            NextBtn.Left = CloseBtn.Left - NextBtn.Width - 7

            ' back button
            BackBtn.Height = BTN_HEIGHT_PX
            BackBtn.Width = BTN_WIDTH_PX
            BackBtn.Top = HelpBtn.Top
            BackBtn.Left = NextBtn.Left - BackBtn.Width
         Catch exc As Exception
            ControlSoftware.ShowExceptionMessage(Me, exc)
        End Try
    End Sub

#End Region

#Region " Default Instance "
    Private Shared m_vb6FormDefInstance As ComboDlg
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Creates a new form if none exists or the last one was disposed, so callers always get a
    ''' usable instance.
    ''' </summary>
    Public Shared Property DefInstance() As ComboDlg
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New ComboDlg()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal value As ComboDlg)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Closing goes through the normal Closing handler, so the bag is written even on this path.
    ''' </summary>
    Public Shared Sub CloseIfOpen()

        If Not (m_vb6FormDefInstance Is Nothing) AndAlso Not (m_vb6FormDefInstance.IsDisposed) Then
            m_vb6FormDefInstance.Close()
        End If

    End Sub

#End Region
End Class
