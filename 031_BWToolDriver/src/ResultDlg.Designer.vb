Partial Class ResultDlg
	Inherits TooldriverBaseForm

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
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents AcceptChk As System.Windows.Forms.CheckBox
    Public WithEvents PrintBtn As System.Windows.Forms.Button
    Public WithEvents BackBtn As System.Windows.Forms.Button
    Public WithEvents NextBtn As System.Windows.Forms.Button
    Public WithEvents HelpBtn As System.Windows.Forms.Button
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Public WithEvents BtnsPnl As System.Windows.Forms.Panel
    Friend WithEvents _resultsRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _printRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _resultsTabControl As System.Windows.Forms.TabControl
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BtnsPnl = New System.Windows.Forms.Panel
        Me.AcceptChk = New System.Windows.Forms.CheckBox
        Me.PrintBtn = New System.Windows.Forms.Button
        Me.BackBtn = New System.Windows.Forms.Button
        Me.NextBtn = New System.Windows.Forms.Button
        Me.HelpBtn = New System.Windows.Forms.Button
        Me.CloseBtn = New System.Windows.Forms.Button
        Me._resultsRichTextBox = New System.Windows.Forms.RichTextBox
        Me._printRichTextBox = New System.Windows.Forms.RichTextBox
        Me._resultsTabControl = New System.Windows.Forms.TabControl
        Me.BtnsPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'BtnsPnl
        '
        Me.BtnsPnl.BackColor = System.Drawing.SystemColors.Control
        Me.BtnsPnl.Controls.Add(Me.AcceptChk)
        Me.BtnsPnl.Controls.Add(Me.PrintBtn)
        Me.BtnsPnl.Controls.Add(Me.BackBtn)
        Me.BtnsPnl.Controls.Add(Me.NextBtn)
        Me.BtnsPnl.Controls.Add(Me.HelpBtn)
        Me.BtnsPnl.Controls.Add(Me.CloseBtn)
        Me.BtnsPnl.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnsPnl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnsPnl.Location = New System.Drawing.Point(8, 464)
        Me.BtnsPnl.Name = "BtnsPnl"
        Me.BtnsPnl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnsPnl.Size = New System.Drawing.Size(665, 41)
        Me.BtnsPnl.TabIndex = 5
        Me.BtnsPnl.Text = "Frame1"
        '
        'AcceptChk
        '
        Me.AcceptChk.BackColor = System.Drawing.SystemColors.Control
        Me.AcceptChk.Cursor = System.Windows.Forms.Cursors.Default
        Me.AcceptChk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AcceptChk.Location = New System.Drawing.Point(200, 8)
        Me.AcceptChk.Name = "AcceptChk"
        Me.AcceptChk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AcceptChk.Size = New System.Drawing.Size(113, 17)
        Me.AcceptChk.TabIndex = 8
        Me.AcceptChk.Text = "&Accept parameters"
        '
        'PrintBtn
        '
        Me.PrintBtn.BackColor = System.Drawing.SystemColors.Control
        Me.PrintBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintBtn.Location = New System.Drawing.Point(112, 8)
        Me.PrintBtn.Name = "PrintBtn"
        Me.PrintBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintBtn.Size = New System.Drawing.Size(73, 25)
        Me.PrintBtn.TabIndex = 7
        Me.PrintBtn.Text = "&Print..."
        '
        'BackBtn
        '
        Me.BackBtn.BackColor = System.Drawing.SystemColors.Control
        Me.BackBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.BackBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BackBtn.Location = New System.Drawing.Point(312, 8)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BackBtn.Size = New System.Drawing.Size(89, 25)
        Me.BackBtn.TabIndex = 9
        Me.BackBtn.Text = "< &Back"
        '
        'NextBtn
        '
        Me.NextBtn.BackColor = System.Drawing.SystemColors.Control
        Me.NextBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.NextBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NextBtn.Location = New System.Drawing.Point(400, 8)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NextBtn.Size = New System.Drawing.Size(113, 25)
        Me.NextBtn.TabIndex = 0
        Me.NextBtn.Text = "&Next >"
        '
        'HelpBtn
        '
        Me.HelpBtn.BackColor = System.Drawing.SystemColors.Control
        Me.HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpBtn.Location = New System.Drawing.Point(8, 8)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpBtn.Size = New System.Drawing.Size(97, 25)
        Me.HelpBtn.TabIndex = 6
        Me.HelpBtn.Text = "&Help"
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(536, 8)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(113, 25)
        Me.CloseBtn.TabIndex = 1
        Me.CloseBtn.Text = "&Close"
        '
        '_resultsRichTextBox
        '
        Me._resultsRichTextBox.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._resultsRichTextBox.Location = New System.Drawing.Point(20, 320)
        Me._resultsRichTextBox.Name = "_resultsRichTextBox"
        Me._resultsRichTextBox.ReadOnly = True
        Me._resultsRichTextBox.Size = New System.Drawing.Size(632, 124)
        Me._resultsRichTextBox.TabIndex = 6
        Me._resultsRichTextBox.Text = "_resultsRichTextBox"
        '
        '_printRichTextBox
        '
        Me._printRichTextBox.Location = New System.Drawing.Point(440, 364)
        Me._printRichTextBox.Name = "_printRichTextBox"
        Me._printRichTextBox.Size = New System.Drawing.Size(140, 104)
        Me._printRichTextBox.TabIndex = 7
        Me._printRichTextBox.Text = "_printRichTextBox"
        Me._printRichTextBox.Visible = False
        '
        '_resultsTabControl
        '
        Me._resultsTabControl.Location = New System.Drawing.Point(8, 8)
        Me._resultsTabControl.Name = "_resultsTabControl"
        Me._resultsTabControl.SelectedIndex = 0
        Me._resultsTabControl.Size = New System.Drawing.Size(640, 300)
        Me._resultsTabControl.TabIndex = 8
        '
        'ResultDlg
        '
        Me.AcceptButton = Me.NextBtn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(680, 511)
        Me.Controls.Add(Me._resultsTabControl)
        Me.Controls.Add(Me._printRichTextBox)
        Me.Controls.Add(Me._resultsRichTextBox)
        Me.Controls.Add(Me.BtnsPnl)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Name = "ResultDlg"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Form1"
        Me.BtnsPnl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 

End Class
