<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")> Partial Class OptionDlg
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
		If Not components Is Nothing Then
			components.Dispose()
		End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
   Public ToolTip1 As System.Windows.Forms.ToolTip
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
   	Public WithEvents OptLst As System.Windows.Forms.ListBox
	Public WithEvents CloseBtn As System.Windows.Forms.Button
	Public WithEvents NextBtn As System.Windows.Forms.Button
	Public WithEvents BackBtn As System.Windows.Forms.Button
	Public WithEvents HelpBtn As System.Windows.Forms.Button
   	Public WithEvents BtnsPnl As System.Windows.Forms.Panel
	Public WithEvents HelpLbl As System.Windows.Forms.Label
	Public WithEvents HelpLine As System.Windows.Forms.Label
	Public WithEvents TextLbl As System.Windows.Forms.Label
   '
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
Me.OptLst = New System.Windows.Forms.ListBox
Me.BtnsPnl = New System.Windows.Forms.Panel
Me.CloseBtn = New System.Windows.Forms.Button
Me.NextBtn = New System.Windows.Forms.Button
Me.BackBtn = New System.Windows.Forms.Button
Me.HelpBtn = New System.Windows.Forms.Button
Me.HelpLbl = New System.Windows.Forms.Label
Me.HelpLine = New System.Windows.Forms.Label
Me.TextLbl = New System.Windows.Forms.Label
Me.BtnsPnl.SuspendLayout()
Me.SuspendLayout()
'
'OptLst
'
Me.OptLst.BackColor = System.Drawing.SystemColors.Window
Me.OptLst.Cursor = System.Windows.Forms.Cursors.Default
Me.OptLst.ForeColor = System.Drawing.SystemColors.WindowText
Me.OptLst.ItemHeight = 14
Me.OptLst.Location = New System.Drawing.Point(8, 56)
Me.OptLst.Name = "OptLst"
Me.OptLst.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.OptLst.Size = New System.Drawing.Size(297, 32)
Me.OptLst.TabIndex = 1
'
'BtnsPnl
'
Me.BtnsPnl.BackColor = System.Drawing.SystemColors.Control
Me.BtnsPnl.Controls.Add(Me.CloseBtn)
Me.BtnsPnl.Controls.Add(Me.NextBtn)
Me.BtnsPnl.Controls.Add(Me.BackBtn)
Me.BtnsPnl.Controls.Add(Me.HelpBtn)
Me.BtnsPnl.Cursor = System.Windows.Forms.Cursors.Default
Me.BtnsPnl.ForeColor = System.Drawing.SystemColors.ControlText
Me.BtnsPnl.Location = New System.Drawing.Point(0, 160)
Me.BtnsPnl.Name = "BtnsPnl"
Me.BtnsPnl.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.BtnsPnl.Size = New System.Drawing.Size(305, 49)
Me.BtnsPnl.TabIndex = 3
'
'CloseBtn
'
Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
Me.CloseBtn.Location = New System.Drawing.Point(232, 16)
Me.CloseBtn.Name = "CloseBtn"
Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CloseBtn.Size = New System.Drawing.Size(65, 25)
Me.CloseBtn.TabIndex = 7
Me.CloseBtn.Text = "&Close"
'
'NextBtn
'
Me.NextBtn.BackColor = System.Drawing.SystemColors.Control
Me.NextBtn.Cursor = System.Windows.Forms.Cursors.Default
Me.NextBtn.ForeColor = System.Drawing.SystemColors.ControlText
Me.NextBtn.Location = New System.Drawing.Point(160, 16)
Me.NextBtn.Name = "NextBtn"
Me.NextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.NextBtn.Size = New System.Drawing.Size(65, 25)
Me.NextBtn.TabIndex = 6
Me.NextBtn.Text = "&Next >"
'
'BackBtn
'
Me.BackBtn.BackColor = System.Drawing.SystemColors.Control
Me.BackBtn.Cursor = System.Windows.Forms.Cursors.Default
Me.BackBtn.ForeColor = System.Drawing.SystemColors.ControlText
Me.BackBtn.Location = New System.Drawing.Point(80, 16)
Me.BackBtn.Name = "BackBtn"
Me.BackBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.BackBtn.Size = New System.Drawing.Size(65, 25)
Me.BackBtn.TabIndex = 5
Me.BackBtn.Text = "< &Back"
'
'HelpBtn
'
Me.HelpBtn.BackColor = System.Drawing.SystemColors.Control
Me.HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
Me.HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
Me.HelpBtn.Location = New System.Drawing.Point(8, 16)
Me.HelpBtn.Name = "HelpBtn"
Me.HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.HelpBtn.Size = New System.Drawing.Size(57, 25)
Me.HelpBtn.TabIndex = 4
Me.HelpBtn.Text = "&Help"
'
'HelpLbl
'
Me.HelpLbl.BackColor = System.Drawing.SystemColors.Control
Me.HelpLbl.Cursor = System.Windows.Forms.Cursors.Default
Me.HelpLbl.ForeColor = System.Drawing.SystemColors.ControlText
Me.HelpLbl.Location = New System.Drawing.Point(8, 104)
Me.HelpLbl.Name = "HelpLbl"
Me.HelpLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.HelpLbl.Size = New System.Drawing.Size(297, 49)
Me.HelpLbl.TabIndex = 2
'
'HelpLine
'
Me.HelpLine.BackColor = System.Drawing.SystemColors.WindowText
Me.HelpLine.Location = New System.Drawing.Point(8, 96)
Me.HelpLine.Name = "HelpLine"
Me.HelpLine.Size = New System.Drawing.Size(296, 1)
Me.HelpLine.TabIndex = 4
'
'TextLbl
'
Me.TextLbl.BackColor = System.Drawing.SystemColors.Control
Me.TextLbl.Cursor = System.Windows.Forms.Cursors.Default
Me.TextLbl.ForeColor = System.Drawing.SystemColors.ControlText
Me.TextLbl.Location = New System.Drawing.Point(8, 8)
Me.TextLbl.Name = "TextLbl"
Me.TextLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.TextLbl.Size = New System.Drawing.Size(297, 41)
Me.TextLbl.TabIndex = 0
'
'OptionDlg
'
Me.AcceptButton = Me.NextBtn
Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
Me.BackColor = System.Drawing.SystemColors.Control
ClientSize = New System.Drawing.Size(312, 213)
Me.Controls.Add(Me.OptLst)
Me.Controls.Add(Me.BtnsPnl)
Me.Controls.Add(Me.HelpLbl)
Me.Controls.Add(Me.HelpLine)
Me.Controls.Add(Me.TextLbl)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.Location = New System.Drawing.Point(3, 22)
Me.Name = "OptionDlg"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
Text = "Form1"
Me.BtnsPnl.ResumeLayout(False)
Me.ResumeLayout(False)

End Sub

#End Region 
End Class
