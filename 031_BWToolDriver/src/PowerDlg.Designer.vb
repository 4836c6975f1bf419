Partial Friend Class PowerDlg

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents MonitorHL As AxBCOMLNKLib.AxBComLnk
    Public WithEvents Wait4OfflineTmr As System.Windows.Forms.Timer
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Public WithEvents NextBtn As System.Windows.Forms.Button
    Public WithEvents BackBtn As System.Windows.Forms.Button
    Public WithEvents HelpBtn As System.Windows.Forms.Button
    Public WithEvents BtnsPnl As System.Windows.Forms.Panel
    Public WithEvents StatusLbl As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents TextLbl As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PowerDlg))
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.ToolTip1.Active = True
        Me.MonitorHL = New AxBCOMLNKLib.AxBComLnk
        Me.Wait4OfflineTmr = New System.Windows.Forms.Timer(components)
        Me.BtnsPnl = New System.Windows.Forms.Panel
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.NextBtn = New System.Windows.Forms.Button
        Me.BackBtn = New System.Windows.Forms.Button
        Me.HelpBtn = New System.Windows.Forms.Button
        Me.StatusLbl = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.TextLbl = New System.Windows.Forms.Label
        CType(Me.MonitorHL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "Form1"
        Me.ClientSize = New System.Drawing.Size(577, 375)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "PowerDlg"
        Me.MonitorHL.OcxState = CType(resources.GetObject("MonitorHL.OcxState"), System.Windows.Forms.AxHost.State)
        Me.MonitorHL.Location = New System.Drawing.Point(200, 248)
        Me.MonitorHL.Name = "MonitorHL"
        Me.Wait4OfflineTmr.Enabled = False
        Me.Wait4OfflineTmr.Interval = 1
        Me.BtnsPnl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtnsPnl.Text = "Frame1"
        Me.BtnsPnl.Size = New System.Drawing.Size(577, 49)
        Me.BtnsPnl.Location = New System.Drawing.Point(0, 320)
        Me.BtnsPnl.TabIndex = 4
        Me.BtnsPnl.BackColor = System.Drawing.SystemColors.Control
        Me.BtnsPnl.Enabled = True
        Me.BtnsPnl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnsPnl.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnsPnl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnsPnl.Visible = True
        Me.BtnsPnl.Name = "BtnsPnl"
        Me.CloseBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CloseBtn.Text = "&Close"
        Me.CloseBtn.Size = New System.Drawing.Size(113, 25)
        Me.CloseBtn.Location = New System.Drawing.Point(432, 16)
        Me.CloseBtn.TabIndex = 1
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.CausesValidation = True
        Me.CloseBtn.Enabled = True
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.TabStop = True
        Me.CloseBtn.Name = "CloseBtn"
        Me.NextBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.NextBtn.Text = "&Next >"
        Me.AcceptButton = Me.NextBtn
        Me.NextBtn.Size = New System.Drawing.Size(97, 25)
        Me.NextBtn.Location = New System.Drawing.Point(240, 16)
        Me.NextBtn.TabIndex = 0
        Me.NextBtn.BackColor = System.Drawing.SystemColors.Control
        Me.NextBtn.CausesValidation = True
        Me.NextBtn.Enabled = True
        Me.NextBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NextBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.NextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NextBtn.TabStop = True
        Me.NextBtn.Name = "NextBtn"
        Me.BackBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.BackBtn.Text = "< &Back"
        Me.BackBtn.Size = New System.Drawing.Size(89, 25)
        Me.BackBtn.Location = New System.Drawing.Point(128, 16)
        Me.BackBtn.TabIndex = 6
        Me.BackBtn.BackColor = System.Drawing.SystemColors.Control
        Me.BackBtn.CausesValidation = True
        Me.BackBtn.Enabled = True
        Me.BackBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BackBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.BackBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BackBtn.TabStop = True
        Me.BackBtn.Name = "BackBtn"
        Me.HelpBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.HelpBtn.Text = "&Help"
        Me.HelpBtn.Size = New System.Drawing.Size(73, 25)
        Me.HelpBtn.Location = New System.Drawing.Point(16, 16)
        Me.HelpBtn.TabIndex = 5
        Me.HelpBtn.BackColor = System.Drawing.SystemColors.Control
        Me.HelpBtn.CausesValidation = True
        Me.HelpBtn.Enabled = True
        Me.HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpBtn.TabStop = True
        Me.HelpBtn.Name = "HelpBtn"
        Me.StatusLbl.Size = New System.Drawing.Size(537, 89)
        Me.StatusLbl.Location = New System.Drawing.Point(8, 144)
        Me.StatusLbl.TabIndex = 3
        Me.StatusLbl.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.StatusLbl.BackColor = System.Drawing.SystemColors.Control
        Me.StatusLbl.Enabled = True
        Me.StatusLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatusLbl.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatusLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusLbl.UseMnemonic = True
        Me.StatusLbl.Visible = True
        Me.StatusLbl.AutoSize = False
        Me.StatusLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StatusLbl.Name = "StatusLbl"
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Visible = True
        Me.Line1.Location = New System.Drawing.Point(8, 128)
        Me.Line1.Width = 544
        Me.Line1.Height = 1
        Me.Line1.Name = "Line1"
        Me.TextLbl.Size = New System.Drawing.Size(553, 97)
        Me.TextLbl.Location = New System.Drawing.Point(8, 8)
        Me.TextLbl.TabIndex = 2
        Me.TextLbl.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.TextLbl.BackColor = System.Drawing.SystemColors.Control
        Me.TextLbl.Enabled = True
        Me.TextLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TextLbl.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLbl.UseMnemonic = True
        Me.TextLbl.Visible = True
        Me.TextLbl.AutoSize = False
        Me.TextLbl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextLbl.Name = "TextLbl"
        Me.Controls.Add(MonitorHL)
        Me.Controls.Add(BtnsPnl)
        Me.Controls.Add(StatusLbl)
        Me.Controls.Add(Line1)
        Me.Controls.Add(TextLbl)
        Me.BtnsPnl.Controls.Add(CloseBtn)
        Me.BtnsPnl.Controls.Add(NextBtn)
        Me.BtnsPnl.Controls.Add(BackBtn)
        Me.BtnsPnl.Controls.Add(HelpBtn)
        CType(Me.MonitorHL, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

#End Region

End Class
