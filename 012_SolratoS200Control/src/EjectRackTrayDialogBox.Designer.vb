<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EjectRackTrayDialogBox
	Inherits Solrato.Windows.Forms.CloseableBaseForm

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents _helpButton As System.Windows.Forms.Button
	Friend WithEvents _okButton As System.Windows.Forms.Button
	Friend WithEvents _statusPanel As System.Windows.Forms.Panel
	Friend WithEvents _countdownTimer As System.Windows.Forms.Timer
	Friend WithEvents _countdownLabel As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container
           Me.GroupBox1 = New System.Windows.Forms.GroupBox
           Me.Label1 = New System.Windows.Forms.Label
           Me._helpButton = New System.Windows.Forms.Button
           Me._okButton = New System.Windows.Forms.Button
           Me._statusPanel = New System.Windows.Forms.Panel
           Me._countdownLabel = New System.Windows.Forms.Label
           Me._countdownTimer = New System.Windows.Forms.Timer(Me.components)
           Me.GroupBox1.SuspendLayout()
           Me._statusPanel.SuspendLayout()
           Me.SuspendLayout()
           '
           'GroupBox1
           '
           Me.GroupBox1.Controls.Add(Me.Label1)
           Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
           Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
           Me.GroupBox1.Name = "GroupBox1"
           Me.GroupBox1.Size = New System.Drawing.Size(248, 64)
           Me.GroupBox1.TabIndex = 1
           Me.GroupBox1.TabStop = False
           Me.GroupBox1.Text = "Rack Tray Ejected"
           '
           'Label1
           '
           Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
           Me.Label1.Location = New System.Drawing.Point(12, 20)
           Me.Label1.Name = "Label1"
           Me.Label1.Size = New System.Drawing.Size(228, 36)
           Me.Label1.TabIndex = 0
           Me.Label1.Text = "Click OK to return the rack tray to the sample compartment."
           '
           '_helpButton
           '
           Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
           Me._helpButton.Location = New System.Drawing.Point(8, 80)
           Me._helpButton.Name = "_helpButton"
           Me._helpButton.Size = New System.Drawing.Size(75, 23)
           Me._helpButton.TabIndex = 2
           Me._helpButton.Text = "&Help"
           '
           '_okButton
           '
           Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
           Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
           Me._okButton.Location = New System.Drawing.Point(180, 80)
           Me._okButton.Name = "_okButton"
           Me._okButton.Size = New System.Drawing.Size(75, 23)
           Me._okButton.TabIndex = 0
           Me._okButton.Text = "OK"
           '
           '_statusPanel
           '
           Me._statusPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
           Me._statusPanel.Controls.Add(Me._countdownLabel)
           Me._statusPanel.Dock = System.Windows.Forms.DockStyle.Bottom
           Me._statusPanel.Location = New System.Drawing.Point(0, 111)
           Me._statusPanel.Name = "_statusPanel"
           Me._statusPanel.Padding = New System.Windows.Forms.Padding(4)
           Me._statusPanel.Size = New System.Drawing.Size(262, 24)
           Me._statusPanel.TabIndex = 3
           '
           '_countdownLabel
           '
           Me._countdownLabel.Location = New System.Drawing.Point(4, 4)
           Me._countdownLabel.Name = "_countdownLabel"
           Me._countdownLabel.Size = New System.Drawing.Size(244, 16)
           Me._countdownLabel.TabIndex = 0
           Me._countdownLabel.Text = "Time to auto close: {0}"
           '
           '_countdownTimer
           '
           '
           'EjectRackTrayDialogBox
           '
           Me.AcceptButton = Me._okButton
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(262, 135)
           Me.Controls.Add(Me._statusPanel)
           Me.Controls.Add(Me._okButton)
           Me.Controls.Add(Me._helpButton)
           Me.Controls.Add(Me.GroupBox1)
           Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
           Me.MaximizeBox = False
           Me.MinimizeBox = False
           Me.Name = "EjectRackTrayDialogBox"
           Me.ShowInTaskbar = False
           Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
           Me.Text = "Eject Rack Tray"
           Me.GroupBox1.ResumeLayout(False)
           Me._statusPanel.ResumeLayout(False)
           Me.ResumeLayout(False)

       End Sub

End Class
