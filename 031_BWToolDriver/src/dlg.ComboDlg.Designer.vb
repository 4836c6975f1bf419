Partial Class ComboDlg
#Region "Windows Form Designer generated code "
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
	'Form overrides dispose to clean up the component list.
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
	Public WithEvents CBLst As System.Windows.Forms.CheckedListBox
	Public WithEvents CloseBtn As System.Windows.Forms.Button
	Public WithEvents NextBtn As System.Windows.Forms.Button
	Public WithEvents BackBtn As System.Windows.Forms.Button
	Public WithEvents HelpBtn As System.Windows.Forms.Button
	Public WithEvents BtnsPnl As System.Windows.Forms.Panel
	Public WithEvents HelpLine As System.Windows.Forms.Label
	Public WithEvents HelpLbl As System.Windows.Forms.Label
	Public WithEvents TextLbl As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CBLst = New System.Windows.Forms.CheckedListBox
		Me.BtnsPnl = New System.Windows.Forms.Panel
		Me.CloseBtn = New System.Windows.Forms.Button
		Me.NextBtn = New System.Windows.Forms.Button
		Me.BackBtn = New System.Windows.Forms.Button
		Me.HelpBtn = New System.Windows.Forms.Button
		Me.HelpLine = New System.Windows.Forms.Label
		Me.HelpLbl = New System.Windows.Forms.Label
		Me.TextLbl = New System.Windows.Forms.Label
		Me.BtnsPnl.SuspendLayout()
		Me.SuspendLayout()
		CBLst.BackColor = System.Drawing.SystemColors.Window
		CBLst.CheckOnClick = True
		CBLst.Cursor = System.Windows.Forms.Cursors.Default
		CBLst.ForeColor = System.Drawing.SystemColors.WindowText
		CBLst.Items.AddRange(New Object(){"CBLst"})
		CBLst.Location = New System.Drawing.Point(8, 40)
		CBLst.Name = "CBLst"
		CBLst.RightToLeft = System.Windows.Forms.RightToLeft.No
		CBLst.Size = New System.Drawing.Size(521, 49)
		CBLst.TabIndex = 1
		BtnsPnl.BackColor = System.Drawing.SystemColors.Control
		BtnsPnl.Controls.Add(CloseBtn)
		BtnsPnl.Controls.Add(NextBtn)
		BtnsPnl.Controls.Add(BackBtn)
		BtnsPnl.Controls.Add(HelpBtn)
		BtnsPnl.Cursor = System.Windows.Forms.Cursors.Default
		BtnsPnl.ForeColor = System.Drawing.SystemColors.ControlText
		BtnsPnl.Location = New System.Drawing.Point(8, 168)
		BtnsPnl.Name = "BtnsPnl"
		BtnsPnl.RightToLeft = System.Windows.Forms.RightToLeft.No
		BtnsPnl.Size = New System.Drawing.Size(521, 41)
		BtnsPnl.TabIndex = 3
		CloseBtn.BackColor = System.Drawing.SystemColors.Control
		CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
		CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
		CloseBtn.Location = New System.Drawing.Point(424, 8)
		CloseBtn.Name = "CloseBtn"
		CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		CloseBtn.Size = New System.Drawing.Size(89, 25)
		CloseBtn.TabIndex = 7
		CloseBtn.Text = "&Close"
		NextBtn.BackColor = System.Drawing.SystemColors.Control
		NextBtn.Cursor = System.Windows.Forms.Cursors.Default
		NextBtn.ForeColor = System.Drawing.SystemColors.ControlText
		NextBtn.Location = New System.Drawing.Point(312, 8)
		NextBtn.Name = "NextBtn"
		NextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		NextBtn.Size = New System.Drawing.Size(97, 25)
		NextBtn.TabIndex = 6
		NextBtn.Text = "&Next >"
		BackBtn.BackColor = System.Drawing.SystemColors.Control
		BackBtn.Cursor = System.Windows.Forms.Cursors.Default
		BackBtn.ForeColor = System.Drawing.SystemColors.ControlText
		BackBtn.Location = New System.Drawing.Point(208, 8)
		BackBtn.Name = "BackBtn"
		BackBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		BackBtn.Size = New System.Drawing.Size(81, 25)
		BackBtn.TabIndex = 5
		BackBtn.Text = "< &Back"
		HelpBtn.BackColor = System.Drawing.SystemColors.Control
		HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
		HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
		HelpBtn.Location = New System.Drawing.Point(16, 0)
		HelpBtn.Name = "HelpBtn"
		HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		HelpBtn.Size = New System.Drawing.Size(65, 25)
		HelpBtn.TabIndex = 4
		HelpBtn.Text = "&Help"
		HelpLine.BackColor = System.Drawing.SystemColors.WindowText
		HelpLine.Location = New System.Drawing.Point(8, 96)
		HelpLine.Name = "HelpLine"
		HelpLine.Size = New System.Drawing.Size(520, 1)
		HelpLine.TabIndex = 4
		HelpLbl.BackColor = System.Drawing.SystemColors.Control
		HelpLbl.Cursor = System.Windows.Forms.Cursors.Default
		HelpLbl.ForeColor = System.Drawing.SystemColors.ControlText
		HelpLbl.Location = New System.Drawing.Point(16, 112)
		HelpLbl.Name = "HelpLbl"
		HelpLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		HelpLbl.Size = New System.Drawing.Size(521, 25)
		HelpLbl.TabIndex = 2
		TextLbl.BackColor = System.Drawing.SystemColors.Control
		TextLbl.Cursor = System.Windows.Forms.Cursors.Default
		TextLbl.ForeColor = System.Drawing.SystemColors.ControlText
		TextLbl.Location = New System.Drawing.Point(16, 8)
		TextLbl.Name = "TextLbl"
		TextLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		TextLbl.Size = New System.Drawing.Size(521, 25)
		TextLbl.TabIndex = 0
		Me.AcceptButton = Me.NextBtn
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(541, 213)
		Me.Controls.Add(Me.CBLst)
		Me.Controls.Add(Me.BtnsPnl)
		Me.Controls.Add(Me.HelpLine)
		Me.Controls.Add(Me.HelpLbl)
		Me.Controls.Add(Me.TextLbl)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Name = "ComboDlg"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "ComboDlg"
		Me.BtnsPnl.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class
