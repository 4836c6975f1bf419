<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class helpFrm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents okBtn As System.Windows.Forms.Button
	Public WithEvents helpRch As System.Windows.Forms.RichTextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(helpFrm))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.okBtn = New System.Windows.Forms.Button
		Me.helpRch = New System.Windows.Forms.RichTextBox
		Me.SuspendLayout()
		Me.ToolTip1.Active = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.ClientSize = New System.Drawing.Size(413, 362)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Icon = CType(resources.GetObject("helpFrm.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ControlBox = True
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "helpFrm"
		Me.okBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.CancelButton = Me.okBtn
		Me.okBtn.Text = "&OK"
		Me.AcceptButton = Me.okBtn
		Me.okBtn.Size = New System.Drawing.Size(69, 21)
		Me.okBtn.Location = New System.Drawing.Point(176, 328)
		Me.okBtn.TabIndex = 1
		Me.okBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.okBtn.BackColor = System.Drawing.SystemColors.Control
		Me.okBtn.CausesValidation = True
		Me.okBtn.Enabled = True
		Me.okBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.okBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.okBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.okBtn.TabStop = True
		Me.okBtn.Name = "okBtn"
		Me.helpRch.Size = New System.Drawing.Size(409, 313)
		Me.helpRch.Location = New System.Drawing.Point(0, 0)
		Me.helpRch.TabIndex = 0
		Me.helpRch.TabStop = False
		Me.helpRch.ReadOnly = True
		Me.helpRch.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
		Me.helpRch.Rtf = resources.GetString("helpRch.TextRTF")
		Me.helpRch.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.helpRch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.helpRch.Name = "helpRch"
		Me.Controls.Add(okBtn)
		Me.Controls.Add(helpRch)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
