Partial Public Class NewCycleDialogBox

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents _cancelButton As System.Windows.Forms.Button
  Friend WithEvents _okButton As System.Windows.Forms.Button
  Friend WithEvents _flowGroupBox As System.Windows.Forms.GroupBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents _flowTextBox As System.Windows.Forms.TextBox
  Friend WithEvents _flowpathAndDetectionUserControl As Solrato.S200.Control.ManualRun.FlowpathAndDetectionUserControl
  Friend WithEvents _helpButton As System.Windows.Forms.Button

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewCycleDialogBox))
    Me._cancelButton = New System.Windows.Forms.Button
    Me._okButton = New System.Windows.Forms.Button
    Me._flowGroupBox = New System.Windows.Forms.GroupBox
    Me.Label1 = New System.Windows.Forms.Label
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.Label2 = New System.Windows.Forms.Label
    Me._flowTextBox = New System.Windows.Forms.TextBox
    Me._flowpathAndDetectionUserControl = New Solrato.S200.Control.ManualRun.FlowpathAndDetectionUserControl
    Me._helpButton = New System.Windows.Forms.Button
    Me._flowGroupBox.SuspendLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    '_cancelButton
    '
    Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me._cancelButton.Location = New System.Drawing.Point(430, 36)
    Me._cancelButton.Name = "_cancelButton"
    Me._cancelButton.Size = New System.Drawing.Size(75, 23)
    Me._cancelButton.TabIndex = 3
    Me._cancelButton.Text = "Cancel"
    '
    '_okButton
    '
    Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._okButton.Location = New System.Drawing.Point(430, 8)
    Me._okButton.Name = "_okButton"
    Me._okButton.Size = New System.Drawing.Size(75, 23)
    Me._okButton.TabIndex = 2
    Me._okButton.Text = "OK"
    '
    '_flowGroupBox
    '
    Me._flowGroupBox.Controls.Add(Me.Label1)
    Me._flowGroupBox.Controls.Add(Me.PictureBox1)
    Me._flowGroupBox.Controls.Add(Me.Label2)
    Me._flowGroupBox.Controls.Add(Me._flowTextBox)
    Me._flowGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
    Me._flowGroupBox.Location = New System.Drawing.Point(8, 4)
    Me._flowGroupBox.Name = "_flowGroupBox"
    Me._flowGroupBox.Size = New System.Drawing.Size(416, 76)
    Me._flowGroupBox.TabIndex = 0
    Me._flowGroupBox.TabStop = False
    Me._flowGroupBox.Text = "Flow"
    '
    'Label1
    '
    Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
    Me.Label1.Location = New System.Drawing.Point(152, 36)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(48, 16)
    Me.Label1.TabIndex = 2
    Me.Label1.Text = "(µl/min)"
    '
    'PictureBox1
    '
    Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(12, 28)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(36, 32)
    Me.PictureBox1.TabIndex = 2
    Me.PictureBox1.TabStop = False
    '
    'Label2
    '
    Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
    Me.Label2.Location = New System.Drawing.Point(56, 36)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(60, 16)
    Me.Label2.TabIndex = 0
    Me.Label2.Text = "&Flow rate:"
    '
    '_flowTextBox
    '
    Me._flowTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
    Me._flowTextBox.Location = New System.Drawing.Point(116, 32)
    Me._flowTextBox.MaxLength = 4
    Me._flowTextBox.Name = "_flowTextBox"
    Me._flowTextBox.Size = New System.Drawing.Size(36, 20)
    Me._flowTextBox.TabIndex = 1
    Me._flowTextBox.Text = "30"
    '
    '_flowpathAndDetectionUserControl
    '
    Me._flowpathAndDetectionUserControl.DetectionMode = ""
    Me._flowpathAndDetectionUserControl.EditDetectionMode = True
    Me._flowpathAndDetectionUserControl.FlowPath = ""
    Me._flowpathAndDetectionUserControl.Location = New System.Drawing.Point(8, 88)
    Me._flowpathAndDetectionUserControl.Name = "_flowpathAndDetectionUserControl"
    Me._flowpathAndDetectionUserControl.Size = New System.Drawing.Size(420, 200)
    Me._flowpathAndDetectionUserControl.TabIndex = 1
    '
    '_helpButton
    '
    Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._helpButton.Location = New System.Drawing.Point(430, 72)
    Me._helpButton.Name = "_helpButton"
    Me._helpButton.Size = New System.Drawing.Size(75, 23)
    Me._helpButton.TabIndex = 4
    Me._helpButton.Text = "&Help"
    '
    'NewCycleDialogBox
    '
    Me.AcceptButton = Me._okButton
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me._cancelButton
    Me.ClientSize = New System.Drawing.Size(510, 299)
    Me.Controls.Add(Me._helpButton)
    Me.Controls.Add(Me._flowGroupBox)
    Me.Controls.Add(Me._flowpathAndDetectionUserControl)
    Me.Controls.Add(Me._cancelButton)
    Me.Controls.Add(Me._okButton)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "NewCycleDialogBox"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "New Cycle"
    Me._flowGroupBox.ResumeLayout(False)
    Me._flowGroupBox.PerformLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
