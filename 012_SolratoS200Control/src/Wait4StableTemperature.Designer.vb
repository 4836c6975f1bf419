Partial Class Wait4StableTemperature
	Inherits Solrato.Windows.Forms.CloseableBaseForm

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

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

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me._helpButton = New System.Windows.Forms.Button
		Me._ignoreButton = New System.Windows.Forms.Button
		Me._text1Label = New System.Windows.Forms.Label
		Me._text2Label = New System.Windows.Forms.Label
		Me._panel = New System.Windows.Forms.Panel
		Me._temperatureStableLabel = New System.Windows.Forms.Label
		Me._temperatureStableTitleLabel = New System.Windows.Forms.Label
		Me._actualTemperatureLabel = New System.Windows.Forms.Label
		Me._actualTemperatureTitleLabel = New System.Windows.Forms.Label
		Me._requestedTemperatureTitleLabel = New System.Windows.Forms.Label
		Me._requestedTemperatureLabel = New System.Windows.Forms.Label
		Me._panel.SuspendLayout()
		Me.SuspendLayout()
		'
		'_helpButton
		'
		Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._helpButton.Location = New System.Drawing.Point(8, 186)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.TabIndex = 1
		Me._helpButton.Text = "&Help"
		'
		'_ignoreButton
		'
		Me._ignoreButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._ignoreButton.Location = New System.Drawing.Point(274, 186)
		Me._ignoreButton.Name = "_ignoreButton"
		Me._ignoreButton.TabIndex = 2
		Me._ignoreButton.Text = "&Ignore"
		'
		'_text1Label
		'
		Me._text1Label.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._text1Label.Location = New System.Drawing.Point(8, 8)
		Me._text1Label.Name = "_text1Label"
		Me._text1Label.Size = New System.Drawing.Size(192, 16)
		Me._text1Label.TabIndex = 0
		Me._text1Label.Text = "Waiting for stable temperature."
		'
		'_text2Label
		'
		Me._text2Label.Location = New System.Drawing.Point(16, 32)
		Me._text2Label.Name = "_text2Label"
		Me._text2Label.Size = New System.Drawing.Size(272, 48)
		Me._text2Label.TabIndex = 1
		Me._text2Label.Text = "To obtain reliable results you should wait until the temperature is stable."
		'
		'_panel
		'
		Me._panel.BackColor = System.Drawing.SystemColors.Window
		Me._panel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me._panel.Controls.Add(Me._temperatureStableLabel)
		Me._panel.Controls.Add(Me._temperatureStableTitleLabel)
		Me._panel.Controls.Add(Me._actualTemperatureLabel)
		Me._panel.Controls.Add(Me._actualTemperatureTitleLabel)
		Me._panel.Controls.Add(Me._requestedTemperatureTitleLabel)
		Me._panel.Controls.Add(Me._requestedTemperatureLabel)
		Me._panel.Controls.Add(Me._text2Label)
		Me._panel.Controls.Add(Me._text1Label)
		Me._panel.Location = New System.Drawing.Point(8, 8)
		Me._panel.Name = "_panel"
		Me._panel.Size = New System.Drawing.Size(336, 168)
		Me._panel.TabIndex = 0
		'
		'_temperatureStableLabel
		'
		Me._temperatureStableLabel.Location = New System.Drawing.Point(152, 136)
		Me._temperatureStableLabel.Name = "_temperatureStableLabel"
		Me._temperatureStableLabel.Size = New System.Drawing.Size(152, 16)
		Me._temperatureStableLabel.TabIndex = 7
		'
		'_temperatureStableTitleLabel
		'
		Me._temperatureStableTitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._temperatureStableTitleLabel.Location = New System.Drawing.Point(8, 136)
		Me._temperatureStableTitleLabel.Name = "_temperatureStableTitleLabel"
		Me._temperatureStableTitleLabel.Size = New System.Drawing.Size(136, 16)
		Me._temperatureStableTitleLabel.TabIndex = 6
		Me._temperatureStableTitleLabel.Text = "Temperature stable:"
		'
		'_actualTemperatureLabel
		'
		Me._actualTemperatureLabel.Location = New System.Drawing.Point(152, 112)
		Me._actualTemperatureLabel.Name = "_actualTemperatureLabel"
		Me._actualTemperatureLabel.Size = New System.Drawing.Size(152, 16)
		Me._actualTemperatureLabel.TabIndex = 5
		'
		'_actualTemperatureTitleLabel
		'
		Me._actualTemperatureTitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._actualTemperatureTitleLabel.Location = New System.Drawing.Point(8, 112)
		Me._actualTemperatureTitleLabel.Name = "_actualTemperatureTitleLabel"
		Me._actualTemperatureTitleLabel.Size = New System.Drawing.Size(136, 16)
		Me._actualTemperatureTitleLabel.TabIndex = 4
		Me._actualTemperatureTitleLabel.Text = "Current temperature:"
		'
		'_requestedTemperatureTitleLabel
		'
		Me._requestedTemperatureTitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._requestedTemperatureTitleLabel.Location = New System.Drawing.Point(8, 88)
		Me._requestedTemperatureTitleLabel.Name = "_requestedTemperatureTitleLabel"
		Me._requestedTemperatureTitleLabel.Size = New System.Drawing.Size(136, 16)
		Me._requestedTemperatureTitleLabel.TabIndex = 2
		Me._requestedTemperatureTitleLabel.Text = "Set temperature:"
		'
		'_requestedTemperatureLabel
		'
		Me._requestedTemperatureLabel.Location = New System.Drawing.Point(152, 88)
		Me._requestedTemperatureLabel.Name = "_requestedTemperatureLabel"
		Me._requestedTemperatureLabel.Size = New System.Drawing.Size(152, 16)
		Me._requestedTemperatureLabel.TabIndex = 3
		'
		'Wait4StableTemperature
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.ClientSize = New System.Drawing.Size(354, 216)
		Me.Controls.Add(Me._panel)
		Me.Controls.Add(Me._ignoreButton)
		Me.Controls.Add(Me._helpButton)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Wait4StableTemperature"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Temperature Adjustment"
		Me._panel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Private WithEvents _helpButton As System.Windows.Forms.Button
	Private WithEvents _ignoreButton As System.Windows.Forms.Button
	Private WithEvents _requestedTemperatureLabel As System.Windows.Forms.Label
	Private WithEvents _actualTemperatureLabel As System.Windows.Forms.Label
	Private WithEvents _temperatureStableLabel As System.Windows.Forms.Label
	Private WithEvents _temperatureStableTitleLabel As System.Windows.Forms.Label
	Private WithEvents _actualTemperatureTitleLabel As System.Windows.Forms.Label
	Private WithEvents _requestedTemperatureTitleLabel As System.Windows.Forms.Label
	Private WithEvents _text1Label As System.Windows.Forms.Label
	Private WithEvents _text2Label As System.Windows.Forms.Label
	Private WithEvents _panel As System.Windows.Forms.Panel

End Class
