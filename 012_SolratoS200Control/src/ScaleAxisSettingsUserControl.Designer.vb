Partial Class ScaleAxisSettingsUserControl
	Inherits System.Windows.Forms.UserControl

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

	Friend WithEvents _autoScaleCheckBox As System.Windows.Forms.CheckBox
	Friend WithEvents _scaleModeGroupBox As System.Windows.Forms.GroupBox
	Friend WithEvents _autoScaleRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents _methodScaleRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents _manualScaleRadioButton As System.Windows.Forms.RadioButton
	Friend WithEvents _mainGroupBox As System.Windows.Forms.GroupBox
	Friend WithEvents _maxTextBox As System.Windows.Forms.TextBox
	Friend WithEvents _minLabel As System.Windows.Forms.Label
	Friend WithEvents _minTextBox As System.Windows.Forms.TextBox
	Friend WithEvents _maxLabel As System.Windows.Forms.Label
	Friend WithEvents _valuesPanel As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._mainGroupBox = New System.Windows.Forms.GroupBox
		Me._scaleModeGroupBox = New System.Windows.Forms.GroupBox
		Me._autoScaleRadioButton = New System.Windows.Forms.RadioButton
		Me._methodScaleRadioButton = New System.Windows.Forms.RadioButton
		Me._manualScaleRadioButton = New System.Windows.Forms.RadioButton
		Me._autoScaleCheckBox = New System.Windows.Forms.CheckBox
		Me._valuesPanel = New System.Windows.Forms.Panel
		Me._maxTextBox = New System.Windows.Forms.TextBox
		Me._minLabel = New System.Windows.Forms.Label
		Me._minTextBox = New System.Windows.Forms.TextBox
		Me._maxLabel = New System.Windows.Forms.Label
		Me._mainGroupBox.SuspendLayout()
		Me._scaleModeGroupBox.SuspendLayout()
		Me._valuesPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'_mainGroupBox
		'
		Me._mainGroupBox.Controls.Add(Me._scaleModeGroupBox)
		Me._mainGroupBox.Controls.Add(Me._autoScaleCheckBox)
		Me._mainGroupBox.Controls.Add(Me._valuesPanel)
		Me._mainGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
		Me._mainGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
		Me._mainGroupBox.Location = New System.Drawing.Point(0, 0)
		Me._mainGroupBox.Name = "_mainGroupBox"
		Me._mainGroupBox.Size = New System.Drawing.Size(156, 208)
		Me._mainGroupBox.TabIndex = 1
		Me._mainGroupBox.TabStop = False
		Me._mainGroupBox.Text = "Text"
		'
		'_scaleModeGroupBox
		'
		Me._scaleModeGroupBox.Controls.Add(Me._autoScaleRadioButton)
		Me._scaleModeGroupBox.Controls.Add(Me._methodScaleRadioButton)
		Me._scaleModeGroupBox.Controls.Add(Me._manualScaleRadioButton)
		Me._scaleModeGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
		Me._scaleModeGroupBox.Location = New System.Drawing.Point(4, 44)
		Me._scaleModeGroupBox.Name = "_scaleModeGroupBox"
		Me._scaleModeGroupBox.Size = New System.Drawing.Size(148, 96)
		Me._scaleModeGroupBox.TabIndex = 1
		Me._scaleModeGroupBox.TabStop = False
		Me._scaleModeGroupBox.Text = "Scale Mode"
		'
		'_autoScaleRadioButton
		'
		Me._autoScaleRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me._autoScaleRadioButton.Location = New System.Drawing.Point(12, 68)
		Me._autoScaleRadioButton.Name = "_autoScaleRadioButton"
		Me._autoScaleRadioButton.Size = New System.Drawing.Size(132, 20)
		Me._autoScaleRadioButton.TabIndex = 2
		Me._autoScaleRadioButton.Text = "Auto scale"
		'
		'_methodScaleRadioButton
		'
		Me._methodScaleRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me._methodScaleRadioButton.Location = New System.Drawing.Point(12, 44)
		Me._methodScaleRadioButton.Name = "_methodScaleRadioButton"
		Me._methodScaleRadioButton.Size = New System.Drawing.Size(132, 24)
		Me._methodScaleRadioButton.TabIndex = 1
		Me._methodScaleRadioButton.Text = "Method defined scale"
		'
		'_manualScaleRadioButton
		'
		Me._manualScaleRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me._manualScaleRadioButton.Location = New System.Drawing.Point(12, 20)
		Me._manualScaleRadioButton.Name = "_manualScaleRadioButton"
		Me._manualScaleRadioButton.Size = New System.Drawing.Size(132, 24)
		Me._manualScaleRadioButton.TabIndex = 0
		Me._manualScaleRadioButton.Text = "Manual scale"
		'
		'_autoScaleCheckBox
		'
		Me._autoScaleCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._autoScaleCheckBox.Location = New System.Drawing.Point(12, 20)
		Me._autoScaleCheckBox.Name = "_autoScaleCheckBox"
		Me._autoScaleCheckBox.Size = New System.Drawing.Size(100, 20)
		Me._autoScaleCheckBox.TabIndex = 0
		Me._autoScaleCheckBox.Text = "Auto scale"
		'
		'_valuesPanel
		'
		Me._valuesPanel.Controls.Add(Me._maxTextBox)
		Me._valuesPanel.Controls.Add(Me._minLabel)
		Me._valuesPanel.Controls.Add(Me._minTextBox)
		Me._valuesPanel.Controls.Add(Me._maxLabel)
		Me._valuesPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._valuesPanel.ForeColor = System.Drawing.SystemColors.ControlText
		Me._valuesPanel.Location = New System.Drawing.Point(4, 144)
		Me._valuesPanel.Name = "_valuesPanel"
		Me._valuesPanel.Size = New System.Drawing.Size(108, 56)
		Me._valuesPanel.TabIndex = 7
		'
		'_maxTextBox
		'
		Me._maxTextBox.Location = New System.Drawing.Point(41, 32)
		Me._maxTextBox.Name = "_maxTextBox"
		Me._maxTextBox.Size = New System.Drawing.Size(56, 20)
		Me._maxTextBox.TabIndex = 9
		'
		'_minLabel
		'
		Me._minLabel.Location = New System.Drawing.Point(9, 8)
		Me._minLabel.Name = "_minLabel"
		Me._minLabel.Size = New System.Drawing.Size(32, 16)
		Me._minLabel.TabIndex = 6
		Me._minLabel.Text = "Min:"
		'
		'_minTextBox
		'
		Me._minTextBox.Location = New System.Drawing.Point(41, 4)
		Me._minTextBox.Name = "_minTextBox"
		Me._minTextBox.Size = New System.Drawing.Size(56, 20)
		Me._minTextBox.TabIndex = 7
		'
		'_maxLabel
		'
		Me._maxLabel.Location = New System.Drawing.Point(9, 36)
		Me._maxLabel.Name = "_maxLabel"
		Me._maxLabel.Size = New System.Drawing.Size(32, 18)
		Me._maxLabel.TabIndex = 8
		Me._maxLabel.Text = "Max:"
		'
		'ScaleAxisSettingsUserControl
		'
		Me.Controls.Add(Me._mainGroupBox)
		Me.Name = "ScaleAxisSettingsUserControl"
		Me.Size = New System.Drawing.Size(156, 208)
		Me._mainGroupBox.ResumeLayout(False)
		Me._scaleModeGroupBox.ResumeLayout(False)
		Me._valuesPanel.ResumeLayout(False)
		Me._valuesPanel.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

End Class
