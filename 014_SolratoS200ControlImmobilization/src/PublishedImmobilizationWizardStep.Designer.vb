Partial Class PublishedImmobilizationWizardStep
	Inherits System.Windows.Forms.Form

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents _immobModeTextLabel As System.Windows.Forms.Label
	Friend WithEvents _immobModelLabel As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._buttonsPanel = New System.Windows.Forms.Panel
		Me._closeButton = New System.Windows.Forms.Button
		Me._nextButton = New System.Windows.Forms.Button
		Me._backButton = New System.Windows.Forms.Button
		Me._helpButton = New System.Windows.Forms.Button
		Me._singularLabel = New System.Windows.Forms.Label
		Me._flowcellComboBox = New System.Windows.Forms.ComboBox
		Me._pluralLabel = New System.Windows.Forms.Label
		Me._immobModeTextLabel = New System.Windows.Forms.Label
		Me._immobModelLabel = New System.Windows.Forms.Label
		Me._buttonsPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'_buttonsPanel
		'
		Me._buttonsPanel.Controls.Add(Me._closeButton)
		Me._buttonsPanel.Controls.Add(Me._nextButton)
		Me._buttonsPanel.Controls.Add(Me._backButton)
		Me._buttonsPanel.Controls.Add(Me._helpButton)
		Me._buttonsPanel.Location = New System.Drawing.Point(4, 104)
		Me._buttonsPanel.Name = "_buttonsPanel"
		Me._buttonsPanel.Size = New System.Drawing.Size(353, 40)
		Me._buttonsPanel.TabIndex = 2
		'
		'_closeButton
		'
		Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._closeButton.Location = New System.Drawing.Point(268, 8)
		Me._closeButton.Name = "_closeButton"
		Me._closeButton.Size = New System.Drawing.Size(75, 23)
		Me._closeButton.TabIndex = 3
		Me._closeButton.Text = "&Close"
		'
		'_nextButton
		'
		Me._nextButton.Location = New System.Drawing.Point(176, 8)
		Me._nextButton.Name = "_nextButton"
		Me._nextButton.Size = New System.Drawing.Size(75, 23)
		Me._nextButton.TabIndex = 2
		Me._nextButton.Text = "&Next>"
		'
		'_backButton
		'
		Me._backButton.Enabled = False
		Me._backButton.Location = New System.Drawing.Point(100, 8)
		Me._backButton.Name = "_backButton"
		Me._backButton.Size = New System.Drawing.Size(75, 23)
		Me._backButton.TabIndex = 1
		Me._backButton.Text = "<&Back"
		'
		'_helpButton
		'
		Me._helpButton.Location = New System.Drawing.Point(12, 8)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.Size = New System.Drawing.Size(75, 23)
		Me._helpButton.TabIndex = 0
		Me._helpButton.Text = "&Help"
		'
		'_singularLabel
		'
		Me._singularLabel.Location = New System.Drawing.Point(18, 52)
		Me._singularLabel.Name = "_singularLabel"
		Me._singularLabel.Size = New System.Drawing.Size(124, 20)
		Me._singularLabel.TabIndex = 9
		Me._singularLabel.Text = "Immobilize flow cell:"
		'
		'_flowcellComboBox
		'
		Me._flowcellComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me._flowcellComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._flowcellComboBox.ItemHeight = 28
		Me._flowcellComboBox.Location = New System.Drawing.Point(142, 44)
		Me._flowcellComboBox.Name = "_flowcellComboBox"
		Me._flowcellComboBox.Size = New System.Drawing.Size(204, 34)
		Me._flowcellComboBox.TabIndex = 1
		'
		'_pluralLabel
		'
		Me._pluralLabel.Location = New System.Drawing.Point(18, 52)
		Me._pluralLabel.Name = "_pluralLabel"
		Me._pluralLabel.Size = New System.Drawing.Size(120, 16)
		Me._pluralLabel.TabIndex = 0
		Me._pluralLabel.Text = "Immobilize &flow cells:"
		'
		'_immobModeTextLabel
		'
		Me._immobModeTextLabel.Location = New System.Drawing.Point(18, 19)
		Me._immobModeTextLabel.Name = "_immobModeTextLabel"
		Me._immobModeTextLabel.Size = New System.Drawing.Size(109, 23)
		Me._immobModeTextLabel.TabIndex = 10
		Me._immobModeTextLabel.Text = "Flow cells per cycle:"
		'
		'_immobModelLabel
		'
		Me._immobModelLabel.Location = New System.Drawing.Point(139, 18)
		Me._immobModelLabel.Name = "_immobModelLabel"
		Me._immobModelLabel.Size = New System.Drawing.Size(109, 23)
		Me._immobModelLabel.TabIndex = 11
		Me._immobModelLabel.Text = "X"
		'
		'PublishedImmobilizationWizardStep
		'
		Me.AcceptButton = Me._nextButton
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(358, 144)
		Me.Controls.Add(Me._immobModelLabel)
		Me.Controls.Add(Me._immobModeTextLabel)
		Me.Controls.Add(Me._pluralLabel)
		Me.Controls.Add(Me._flowcellComboBox)
		Me.Controls.Add(Me._singularLabel)
		Me.Controls.Add(Me._buttonsPanel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "PublishedImmobilizationWizardStep"
		Me.ShowInTaskbar = False
		Me.Text = "Immobilization"
		Me._buttonsPanel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

	Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
	Private WithEvents _closeButton As System.Windows.Forms.Button
	Private WithEvents _nextButton As System.Windows.Forms.Button
	Private WithEvents _backButton As System.Windows.Forms.Button
	Private WithEvents _helpButton As System.Windows.Forms.Button
	Private WithEvents _singularLabel As System.Windows.Forms.Label
	Private WithEvents _flowcellComboBox As System.Windows.Forms.ComboBox
	Private WithEvents _pluralLabel As System.Windows.Forms.Label

End Class
