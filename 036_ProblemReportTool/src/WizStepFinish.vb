' Final wizard step: it lets the user save, preview or print the problem report, then shows the
' result on a message panel. The panel's Paint handler draws one of two layouts, picked by the
' inherited WizardInfoChanged flag. While that flag is set, only the not-saved instruction is
' drawn and the file name box is hidden. Otherwise the saved header, both instruction texts and
' the dialog's file name are shown. After every save attempt the step validates itself again, and
' it passes only when WizardInfoChanged is False.
Imports WizardNavigator

Friend Class WizStepFinish
    Inherits ProblemReportTool.WizStepBase

#Region " Codemember "

    Private _savedFileName As String
    Private _fontHeader As New Font(Font.FontFamily, CSng(12), FontStyle.Bold, GraphicsUnit.Point)
    Private _fontInstruction As New Font(Font.FontFamily, CSng(9), FontStyle.Regular, GraphicsUnit.Point)
    Private _bBlack As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Steel blue with its brightness scaled by 0.7, so the saved header is drawn in a darker blue.
    ''' </summary>
    Private _bBlue As New SolidBrush(ColorByHSLProvider.GetColorByHSLProgramatic(Color.SteelBlue.GetHue(), Color.SteelBlue.GetSaturation(), Color.SteelBlue.GetBrightness() * 0.7, True))

    Private Const MARGIN_SINGLE As Integer = 7
    Private Const MARGIN_DOUBLE As Integer = 14
    Private Const HEIGHT_HEADER As Integer = 20
    Private Const HEIGHT_INSTR_NOT_SAVED As Integer = 50
    Private Const HEIGHT_INSTR_SAVED_1 As Integer = 30
    Private Const HEIGHT_INSTR_SAVED_2 As Integer = 70

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitiateStep()
    End Sub

    Private Sub InitiateStep()
        SetMainGroupBox(_gbxFrame)
        _reportFileNameTextbox.Font = _fontInstruction
        SendInfo(Nothing)
        Me.Invalidate()
    End Sub

    Private Sub UpdateCompletionMessage(ByVal g As Graphics)
        Try
            With _finishMessagePanel
                ' Brightness times 1.15 gives the panel a slightly lighter shade of the step's own
                ' background, and the file name box below copies that shade.
                .BackColor = ColorByHSLProvider.GetColorByHSLProgramatic(Me.BackColor.GetHue, Me.BackColor.GetSaturation, Me.BackColor.GetBrightness * 1.15, True)
            End With
            _reportFileNameTextbox.BackColor = _finishMessagePanel.BackColor
            ' With panel width 400, the header is (7,7,393,20). The not-saved text starts at Y
            ' 7+20+14=41. Saved text 1 starts at 34 with height 30, and saved text 2 starts at
            ' 34+30+55=119, leaving room between them for the file name box.
            Dim MAIN_HEADER As New RectangleF(MARGIN_SINGLE, MARGIN_SINGLE, _finishMessagePanel.Width - MARGIN_SINGLE, HEIGHT_HEADER)
            Dim MESSAGE_INSTRUCTION_NOT_SAVED As New RectangleF(MARGIN_SINGLE, MAIN_HEADER.Y + MAIN_HEADER.Height + MARGIN_DOUBLE, _finishMessagePanel.Width - MARGIN_DOUBLE, HEIGHT_INSTR_NOT_SAVED)
            Dim MESSAGE_INSTRUCTION_SAVED_1 As New RectangleF(MARGIN_SINGLE, MAIN_HEADER.Y + MAIN_HEADER.Height + MARGIN_SINGLE, _finishMessagePanel.Width - MARGIN_DOUBLE, HEIGHT_INSTR_SAVED_1)
            Dim MESSAGE_INSTRUCTION_SAVED_2 As New RectangleF(MARGIN_SINGLE, MESSAGE_INSTRUCTION_SAVED_1.Y + MESSAGE_INSTRUCTION_SAVED_1.Height + 55, _finishMessagePanel.Width - MARGIN_DOUBLE, HEIGHT_INSTR_SAVED_2)
            ' Set visibility of file name
            _reportFileNameTextbox.Visible = Not WizardInfoChanged
            ' Draw header
            Dim oConf As ProblemReportShared.Configuration.ConfigItemsRow = ProblemReportShared.Utils.ConfigurationItems
            ' The not-saved text goes into a rectangle below the header area, and no header is
            ' drawn in this branch.
            If WizardInfoChanged Then
                ' Info not saved
                g.DrawString(oConf.FinishNotSavedText, _fontInstruction, _bBlack, MESSAGE_INSTRUCTION_NOT_SAVED)
            Else
                ' Info saved
                _reportFileNameTextbox.Text = _sfdSaveFileDialog.FileName
                g.DrawString(oConf.FinishSavedHeader, _fontHeader, _bBlue, MAIN_HEADER)
                g.DrawString(oConf.FinishSavedText1, _fontInstruction, _bBlack, MESSAGE_INSTRUCTION_SAVED_1)
                g.DrawString(oConf.FinishSavedText2, _fontInstruction, _bBlack, MESSAGE_INSTRUCTION_SAVED_2)
            End If
            oConf = Nothing
        Finally
            If Not g Is Nothing Then
                g = Nothing
            End If
        End Try
    End Sub

    Friend Overrides Sub TestAllControlsValid()
        ' There is one validation rule: the save button counts as valid only while
        ' WizardInfoChanged is False, and otherwise the base class gets the "Please save report"
        ' message.
        Dim validationPacks(0) As WizStepCtrlValidationPack
        ' Report file name
        validationPacks(0) = New WizStepCtrlValidationPack(_saveButton, (Not WizardInfoChanged), "Please save report")
        ' Send all these validationrules into base class for treatment
        ValidateInput(validationPacks)
    End Sub

    ''' <summary>
    ''' Empty because this step collects no input of its own to pass on.
    ''' </summary>
    Friend Overrides Sub SendLocalInfo()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        Try
            If Me.Visible Then
                ' Focus goes to save, the step's required action, each time the step becomes
                ' visible.
                _saveButton.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Text)
        End Try
    End Sub

#Region " Events "

    Private Sub _btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveButton.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim conf As String = ProblemReportShared.Utils.ConfigurationItems.ProblemReportFileExtension
            ' With an extension of "prt", the filter reads "ProblemReport file (*.prt)|*.prt".
            _sfdSaveFileDialog.Filter = "ProblemReport file (*." & conf & ")|*." & conf
            If _sfdSaveFileDialog.ShowDialog() = DialogResult.OK Then
                ' Store the filename
                _savedFileName = _sfdSaveFileDialog.FileName
                SaveInfo(_savedFileName)
            End If
            ' This runs even when the dialog is cancelled, so the validation state always reflects
            ' the current WizardInfoChanged value.
            TestAllControlsValid()
        Catch Ex As Exception
            ErrorOccured(Ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _previewButton.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The step is disabled while the preview runs, so further clicks can't start a second
            ' preview, and the Finally block enables it again.
            Me.Enabled = False
            ShowPreview()
        Catch Ex As Exception
            Me.Cursor = Cursors.Default
            ErrorOccured(Ex)
        Finally
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printButton.Click
        Try
            PrintInfo()
        Catch Ex As ApplicationException
            ErrorOccured(Ex)
        End Try
    End Sub

    Private Sub _pnlFinishMessage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _finishMessagePanel.Paint
        UpdateCompletionMessage(e.Graphics)
    End Sub

#End Region

End Class
