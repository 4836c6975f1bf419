' Modal wizard page that shows a list of options with a help text and Back, Next, Close and Help
' buttons, and hands the data work to DlgData. DoModal loads the bag state, lays out the controls
' and blocks in ShowDialog. A button handler then saves the state to the bag, stores a return code
' in eRet_lc and sets DialogResult, and DoModal returns that code. A shared default instance gives
' callers one form, which is rebuilt once the old one is closed or disposed.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Solrato.S200.Control.ApplicationManagement

Partial Friend Class OptionDlg
    Inherits TooldriverBaseForm

   ''' <summary>
   ''' Registers itself as the default instance only when DefInstance is building it, or when this
   ''' form type declares the assembly's entry point. In a library assembly EntryPoint is Nothing,
   ''' so that check throws and the exception is ignored.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      If m_vb6FormDefInstance Is Nothing Then
         If m_InitializingDefInstance Then
            m_vb6FormDefInstance = Me
         Else
            Try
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

   Public Shared Property DefInstance() As OptionDlg
      Get
         ' A disposed form cannot be shown again, so a new one is built, and the flag tells the
         ' constructor to register it.
         If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
            m_InitializingDefInstance = True
            m_vb6FormDefInstance = New OptionDlg()
            m_InitializingDefInstance = False
         End If
         DefInstance = m_vb6FormDefInstance
      End Get
      Set(ByVal Value As OptionDlg)
         m_vb6FormDefInstance = Value
      End Set
   End Property

   Public Shared Sub CloseIfOpen()
      If Not m_vb6FormDefInstance Is Nothing AndAlso Not m_vb6FormDefInstance.IsDisposed Then
         m_vb6FormDefInstance.Close()
      End If
   End Sub

   Private Shared m_vb6FormDefInstance As OptionDlg
   Private Shared m_InitializingDefInstance As Boolean

   Private eRet_lc As WizardReturnValue

   Public Overrides Function DoModal() As WizardReturnValue
      Try
         ' Both start at 0, the same code the Close button gives, so an exception, or closing the
         ' window without a button, also returns 0.
         DoModal = CType(0, WizardReturnValue)
         eRet_lc = CType(0, WizardReturnValue)
         InitializeControls()
         BagIO(BagIODirection.FromBag)
         AlignButtons()
         wizardService_gb.SetWizardPosition(Me) 'asked by control software
         Me.ShowDialog(ControlSoftware.MainForm)

         'memory cleanup
         Me.DlgData = Nothing
         Me.Close()

         DoModal = eRet_lc
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(ex)
      End Try
   End Function

   Public Overrides Sub InitializeControls()
   End Sub

   Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean
      Try
         BagIO = DlgData.BagIO(direction)
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Function

   Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
      Try
         VerifyAndBuild = DlgData.VerifyAndBuild()
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Function

   Private Sub BackBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BackBtn.Click
      Try
         BagIO(BagIODirection.ToBag)
         ' Back reports -1, Close reports 0 and Next reports WizardReturnValue.Next.
         eRet_lc = CType(-1, WizardReturnValue)
         Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Sub

   Private Sub OptLst_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OptLst.SelectedIndexChanged
      On Error Resume Next 'no error handling inside

      ' Changes raised while the form is hidden are ignored. DlgData gets a 1-based index: row 0
      ' becomes 1, and no selection (-1) becomes 0.
      If Me.Visible Then
         DlgData.OptLbChange(OptLst.SelectedIndex + 1)
         Me.HelpLbl.Text = DlgData.OptLbGetHelpText
      End If
   End Sub

   Private Sub CloseBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles CloseBtn.Click
      Try
         BagIO(BagIODirection.ToBag)
         eRet_lc = CType(0, WizardReturnValue)
         Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Sub

    Private Sub OptionDlg_Closing(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            Me.BagIO(BagIODirection.ToBag)
            wizardService_gb.SaveWizardPosition(Me) 'asked by control software
            ' Clearing the shared field makes the next DefInstance call build a fresh form instead
            ' of returning this closing one.
            m_vb6FormDefInstance = Nothing
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

   Private Sub HelpBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles HelpBtn.Click
      Try
         DlgData.ShowHelp()
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Sub

   Private Sub NextBtn_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles NextBtn.Click

      Dim strErrorText As String = ""
      Dim offendingcontrol As System.Windows.Forms.Control = Nothing

      Try

         ' On failure the dialog stays open. A message appears only if a non-empty one came back,
         ' and focus moves only if a control was named.
         If VerifyAndBuild(strErrorText, offendingcontrol) = False Then
            If Not strErrorText Is Nothing AndAlso strErrorText <> "" Then
               ControlSoftware.MessageBox(Me, strErrorText, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End If
            If Not offendingcontrol Is Nothing Then
               offendingcontrol.Focus()
            End If

            Exit Sub

         End If

         BagIO(BagIODirection.ToBag)
         eRet_lc = WizardReturnValue.Next
         Me.DialogResult = System.Windows.Forms.DialogResult.OK

      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me, ex)
      End Try
   End Sub

   Public Sub AlignButtons()
      Dim WidthOfClientArea As Integer
      Dim iMinHeightNecessary As Integer
      Try
         ' DlgData.lWidth is in twips, 1440 per inch, so it is scaled by the horizontal DPI; for
         ' example, 6000 twips at 96 DPI gives 400 pixels.
         Me.Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440)
         WidthOfClientArea = Me.ClientRectangle.Width - 16 'distance of left edge and widht of right edge of client area

         'headline label
         TextLbl.Left = 8
         TextLbl.Top = 16
         TextLbl.Width = WidthOfClientArea
         AdjustLabelSize(TextLbl, WidthOfClientArea)

         'listbox
         OptLst.Left = TextLbl.Left
         ' The list is placed after AdjustLabelSize, so it starts below the label's final height.
         OptLst.Top = TextLbl.Top + TextLbl.Height + 7
         OptLst.Width = WidthOfClientArea
         ' The list gets 13 pixels per item plus one spare row, counting at most ten items: 3
         ' items give 52 pixels, and 15 items give 143.
         OptLst.Height = (Math.Min(10, OptLst.Items.Count) + 1) * 13 'size changes over changing nr of listitems

         'help line
         HelpLine.Left = TextLbl.Left
         HelpLine.Width = WidthOfClientArea
         HelpLine.Top = OptLst.Top + OptLst.Height + 7
         HelpLine.Height = 1
         HelpLine.BackColor = System.Drawing.SystemColors.ControlText

         'help label
         HelpLbl.Left = TextLbl.Left
         HelpLbl.Width = WidthOfClientArea
         HelpLbl.Top = HelpLine.Top + 7
         HelpLbl.Height = HELP_LBL_HEIGHT_PX

         ' Adds the window's non-client height (border and title bar) to the client space that the
         ' help label, margin and button panel need, which gives a full window height.
         iMinHeightNecessary = HelpLbl.Top + HelpLbl.Height + BTNS_PNL_HEIGHT_PX + MARG_HELP_BTN_TO_PNL_UP_PX + (Me.Size.Height - Me.ClientSize.Height)

         'Form size is nevertheless not smaller than 160
         Me.Height = Math.Max(FORM_MIN_HEIGHT_PX, iMinHeightNecessary)

         'button panel depends on client area
         BtnsPnl.Left = 0
         BtnsPnl.Height = BTNS_PNL_HEIGHT_PX
         BtnsPnl.Width = Me.ClientRectangle.Width
         BtnsPnl.Top = Me.ClientRectangle.Height - BtnsPnl.Height

         'size and align buttons

         HelpBtn.Height = BTN_HEIGHT_PX
         HelpBtn.Width = BTN_WIDTH_PX
         HelpBtn.Top = 8
         HelpBtn.Left = 8

         CloseBtn.Height = BTN_HEIGHT_PX
         CloseBtn.Width = BTN_WIDTH_PX
         CloseBtn.Top = HelpBtn.Top
         ' Close sits 8 pixels from the panel's right edge, Next sits 7 pixels to its left, and
         ' Back touches Next with no gap.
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
