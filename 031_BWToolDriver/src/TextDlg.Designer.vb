Partial Class TextDlg
    Inherits TooldriverBaseForm

    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'UPGRADE_NOTE: Dispose method was modified To remove a call To Dispose. Click For more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A198B4F2-31E7-45B6-8FE4-D0B421E0DF05"'
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Public WithEvents NextBtn As System.Windows.Forms.Button
    Public WithEvents BackBtn As System.Windows.Forms.Button
    Public WithEvents HelpBtn As System.Windows.Forms.Button
    Public WithEvents BtnsPnl As System.Windows.Forms.Panel
    Public WithEvents TextLbl As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnsPnl = New System.Windows.Forms.Panel
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.NextBtn = New System.Windows.Forms.Button
        Me.BackBtn = New System.Windows.Forms.Button
        Me.HelpBtn = New System.Windows.Forms.Button
        Me.TextLbl = New System.Windows.Forms.Label
        Me.BtnsPnl.SuspendLayout()
        Me.SuspendLayout()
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
        Me.BtnsPnl.Location = New System.Drawing.Point(8, 136)
        Me.BtnsPnl.Name = "BtnsPnl"
        Me.BtnsPnl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnsPnl.Size = New System.Drawing.Size(385, 73)
        Me.BtnsPnl.TabIndex = 3
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(284, 32)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(81, 25)
        Me.CloseBtn.TabIndex = 1
        Me.CloseBtn.Text = "&Close"
        Me.CloseBtn.UseVisualStyleBackColor = False
        '
        'NextBtn
        '
        Me.NextBtn.BackColor = System.Drawing.SystemColors.Control
        Me.NextBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.NextBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NextBtn.Location = New System.Drawing.Point(186, 32)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NextBtn.Size = New System.Drawing.Size(73, 25)
        Me.NextBtn.TabIndex = 0
        Me.NextBtn.Text = "&Next >"
        Me.NextBtn.UseVisualStyleBackColor = False
        '
        'BackBtn
        '
        Me.BackBtn.BackColor = System.Drawing.SystemColors.Control
        Me.BackBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.BackBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BackBtn.Location = New System.Drawing.Point(107, 32)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BackBtn.Size = New System.Drawing.Size(73, 25)
        Me.BackBtn.TabIndex = 5
        Me.BackBtn.Text = "< &Back"
        Me.BackBtn.UseVisualStyleBackColor = False
        '
        'HelpBtn
        '
        Me.HelpBtn.BackColor = System.Drawing.SystemColors.Control
        Me.HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpBtn.Location = New System.Drawing.Point(8, 32)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpBtn.Size = New System.Drawing.Size(81, 25)
        Me.HelpBtn.TabIndex = 4
        Me.HelpBtn.Text = "&Help"
        Me.HelpBtn.UseVisualStyleBackColor = False
        '
        'TextLbl
        '
        Me.TextLbl.BackColor = System.Drawing.SystemColors.Control
        Me.TextLbl.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TextLbl.Location = New System.Drawing.Point(8, 8)
        Me.TextLbl.Name = "TextLbl"
        Me.TextLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLbl.Size = New System.Drawing.Size(385, 73)
        Me.TextLbl.TabIndex = 2
        '
        'TextDlg
        '
        Me.AcceptButton = Me.NextBtn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(401, 213)
        Me.Controls.Add(Me.BtnsPnl)
        Me.Controls.Add(Me.TextLbl)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Name = "TextDlg"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Form1"
        Me.BtnsPnl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
