Partial Class ExceptionDialogBox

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

    Friend WithEvents _iconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _headlineLabel As System.Windows.Forms.Label
    Friend WithEvents _breakButton As System.Windows.Forms.Button
    Friend WithEvents _saveButton As System.Windows.Forms.Button
    Friend WithEvents _copyButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Friend WithEvents _exceptionTextBox As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._iconPictureBox = New System.Windows.Forms.PictureBox
        Me._headlineLabel = New System.Windows.Forms.Label
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._closeButton = New System.Windows.Forms.Button
        Me._copyButton = New System.Windows.Forms.Button
        Me._saveButton = New System.Windows.Forms.Button
        Me._breakButton = New System.Windows.Forms.Button
        Me._exceptionTextBox = New System.Windows.Forms.TextBox
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_iconPictureBox
        '
        Me._iconPictureBox.Location = New System.Drawing.Point(12, 16)
        Me._iconPictureBox.Name = "_iconPictureBox"
        Me._iconPictureBox.Size = New System.Drawing.Size(40, 36)
        Me._iconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._iconPictureBox.TabIndex = 0
        Me._iconPictureBox.TabStop = False
        '
        '_headlineLabel
        '
        Me._headlineLabel.Location = New System.Drawing.Point(60, 16)
        Me._headlineLabel.Name = "_headlineLabel"
        Me._headlineLabel.Size = New System.Drawing.Size(260, 20)
        Me._headlineLabel.TabIndex = 0
        Me._headlineLabel.Text = "The following unhandled exception has occured:"
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._copyButton)
        Me._buttonsPanel.Controls.Add(Me._saveButton)
        Me._buttonsPanel.Controls.Add(Me._breakButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 96)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(344, 44)
        Me._buttonsPanel.TabIndex = 2
        '
        '_closeButton
        '
        Me._closeButton.Location = New System.Drawing.Point(256, 12)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.TabIndex = 3
        Me._closeButton.Text = "&Close"
        '
        '_copyButton
        '
        Me._copyButton.Location = New System.Drawing.Point(176, 12)
        Me._copyButton.Name = "_copyButton"
        Me._copyButton.TabIndex = 2
        Me._copyButton.Text = "C&opy"
        '
        '_saveButton
        '
        Me._saveButton.Location = New System.Drawing.Point(96, 12)
        Me._saveButton.Name = "_saveButton"
        Me._saveButton.TabIndex = 1
        Me._saveButton.Text = "&Save"
        '
        '_breakButton
        '
        Me._breakButton.Location = New System.Drawing.Point(16, 12)
        Me._breakButton.Name = "_breakButton"
        Me._breakButton.TabIndex = 0
        Me._breakButton.Text = "&Break"
        '
        '_exceptionTextBox
        '
        Me._exceptionTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._exceptionTextBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me._exceptionTextBox.Location = New System.Drawing.Point(60, 36)
        Me._exceptionTextBox.Multiline = True
        Me._exceptionTextBox.Name = "_exceptionTextBox"
        Me._exceptionTextBox.ReadOnly = True
        Me._exceptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._exceptionTextBox.Size = New System.Drawing.Size(252, 48)
        Me._exceptionTextBox.TabIndex = 1
        Me._exceptionTextBox.Text = "_exceptionTextBox"
        Me._exceptionTextBox.WordWrap = False
        '
        'ExceptionDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(342, 143)
        Me.Controls.Add(Me._exceptionTextBox)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._headlineLabel)
        Me.Controls.Add(Me._iconPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExceptionDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Unhandled Exception"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
