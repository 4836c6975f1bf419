Partial Class SystemPreparationWizardStep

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
	Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Private WithEvents Label1 As System.Windows.Forms.Label
	Private WithEvents Label2 As System.Windows.Forms.Label
	Private WithEvents Label3 As System.Windows.Forms.Label
	Private WithEvents Label4 As System.Windows.Forms.Label
	Private WithEvents _rackTemperatureTextBox As System.Windows.Forms.TextBox
	Private WithEvents _analysisTemperatureTextBox As System.Windows.Forms.TextBox
	Private WithEvents _normalizeCheckBox As System.Windows.Forms.CheckBox
	Private WithEvents _nextButton As System.Windows.Forms.Button
	Private WithEvents _backButton As System.Windows.Forms.Button
	Private WithEvents _helpButton As System.Windows.Forms.Button
	Private WithEvents _primeCheckBox As System.Windows.Forms.CheckBox
	Private WithEvents _temperaturesGroupBox As System.Windows.Forms.GroupBox
	Private WithEvents _closeButton As System.Windows.Forms.Button
	Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
	Private WithEvents _showCycleRunListButton As System.Windows.Forms.Button

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me._primeCheckBox = New System.Windows.Forms.CheckBox
		Me._normalizeCheckBox = New System.Windows.Forms.CheckBox
		Me._showCycleRunListButton = New System.Windows.Forms.Button
		Me._temperaturesGroupBox = New System.Windows.Forms.GroupBox
		Me.Label4 = New System.Windows.Forms.Label
		Me._rackTemperatureTextBox = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me._analysisTemperatureTextBox = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me._buttonsPanel = New System.Windows.Forms.Panel
		Me._closeButton = New System.Windows.Forms.Button
		Me._nextButton = New System.Windows.Forms.Button
		Me._backButton = New System.Windows.Forms.Button
		Me._helpButton = New System.Windows.Forms.Button
		Me.GroupBox1.SuspendLayout()
		Me._temperaturesGroupBox.SuspendLayout()
		Me._buttonsPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me._primeCheckBox)
		Me.GroupBox1.Controls.Add(Me._normalizeCheckBox)
		Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(446, 76)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		'
		'_primeCheckBox
		'
		Me._primeCheckBox.Location = New System.Drawing.Point(12, 16)
		Me._primeCheckBox.Name = "_primeCheckBox"
		Me._primeCheckBox.Size = New System.Drawing.Size(136, 24)
		Me._primeCheckBox.TabIndex = 0
		Me._primeCheckBox.Text = "&Prime before run"
		'
		'_normalizeCheckBox
		'
		Me._normalizeCheckBox.Location = New System.Drawing.Point(12, 44)
		Me._normalizeCheckBox.Name = "_normalizeCheckBox"
		Me._normalizeCheckBox.Size = New System.Drawing.Size(184, 24)
		Me._normalizeCheckBox.TabIndex = 1
		Me._normalizeCheckBox.Text = "Nor&malize detector"
		'
		'_showCycleRunListButton
		'
		Me._showCycleRunListButton.Location = New System.Drawing.Point(93, 12)
		Me._showCycleRunListButton.Name = "_showCycleRunListButton"
		Me._showCycleRunListButton.Size = New System.Drawing.Size(92, 23)
		Me._showCycleRunListButton.TabIndex = 1
		Me._showCycleRunListButton.Text = "Cycle Run &List..."
		'
		'_temperaturesGroupBox
		'
		Me._temperaturesGroupBox.Controls.Add(Me.Label4)
		Me._temperaturesGroupBox.Controls.Add(Me._rackTemperatureTextBox)
		Me._temperaturesGroupBox.Controls.Add(Me.Label3)
		Me._temperaturesGroupBox.Controls.Add(Me.Label2)
		Me._temperaturesGroupBox.Controls.Add(Me._analysisTemperatureTextBox)
		Me._temperaturesGroupBox.Controls.Add(Me.Label1)
		Me._temperaturesGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
		Me._temperaturesGroupBox.Location = New System.Drawing.Point(8, 92)
		Me._temperaturesGroupBox.Name = "_temperaturesGroupBox"
		Me._temperaturesGroupBox.Size = New System.Drawing.Size(446, 80)
		Me._temperaturesGroupBox.TabIndex = 1
		Me._temperaturesGroupBox.TabStop = False
		Me._temperaturesGroupBox.Text = "Temperature settings"
		'
		'Label4
		'
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label4.Location = New System.Drawing.Point(256, 52)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(32, 16)
		Me.Label4.TabIndex = 5
		Me.Label4.Text = "(°C)"
		'
		'_rackTemperatureTextBox
		'
		Me._rackTemperatureTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._rackTemperatureTextBox.Location = New System.Drawing.Point(220, 48)
		Me._rackTemperatureTextBox.Name = "_rackTemperatureTextBox"
		Me._rackTemperatureTextBox.Size = New System.Drawing.Size(32, 20)
		Me._rackTemperatureTextBox.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label3.Location = New System.Drawing.Point(12, 52)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(184, 16)
		Me.Label3.TabIndex = 3
		Me.Label3.Text = "&Sample compartment temperature:"
		'
		'Label2
		'
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label2.Location = New System.Drawing.Point(256, 24)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(32, 16)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "(°C)"
		'
		'_analysisTemperatureTextBox
		'
		Me._analysisTemperatureTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._analysisTemperatureTextBox.Location = New System.Drawing.Point(220, 20)
		Me._analysisTemperatureTextBox.Name = "_analysisTemperatureTextBox"
		Me._analysisTemperatureTextBox.Size = New System.Drawing.Size(32, 20)
		Me._analysisTemperatureTextBox.TabIndex = 1
		'
		'Label1
		'
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label1.Location = New System.Drawing.Point(12, 24)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(184, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "&Analysis temperature:"
		'
		'_buttonsPanel
		'
		Me._buttonsPanel.Controls.Add(Me._showCycleRunListButton)
		Me._buttonsPanel.Controls.Add(Me._closeButton)
		Me._buttonsPanel.Controls.Add(Me._nextButton)
		Me._buttonsPanel.Controls.Add(Me._backButton)
		Me._buttonsPanel.Controls.Add(Me._helpButton)
		Me._buttonsPanel.Location = New System.Drawing.Point(0, 180)
		Me._buttonsPanel.Name = "_buttonsPanel"
		Me._buttonsPanel.Size = New System.Drawing.Size(463, 44)
		Me._buttonsPanel.TabIndex = 2
		'
		'_closeButton
		'
		Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._closeButton.Location = New System.Drawing.Point(379, 12)
		Me._closeButton.Name = "_closeButton"
		Me._closeButton.Size = New System.Drawing.Size(75, 23)
		Me._closeButton.TabIndex = 4
		Me._closeButton.Text = "&Close"
		'
		'_nextButton
		'
		Me._nextButton.Location = New System.Drawing.Point(295, 12)
		Me._nextButton.Name = "_nextButton"
		Me._nextButton.Size = New System.Drawing.Size(75, 23)
		Me._nextButton.TabIndex = 3
		Me._nextButton.Text = "&Next >"
		'
		'_backButton
		'
		Me._backButton.Location = New System.Drawing.Point(219, 12)
		Me._backButton.Name = "_backButton"
		Me._backButton.Size = New System.Drawing.Size(75, 23)
		Me._backButton.TabIndex = 2
		Me._backButton.Text = "< &Back"
		'
		'_helpButton
		'
		Me._helpButton.Location = New System.Drawing.Point(12, 12)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.Size = New System.Drawing.Size(75, 23)
		Me._helpButton.TabIndex = 0
		Me._helpButton.Text = "&Help"
		'
		'SystemPreparationWizardStep
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(466, 223)
		Me.Controls.Add(Me._buttonsPanel)
		Me.Controls.Add(Me._temperaturesGroupBox)
		Me.Controls.Add(Me.GroupBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "SystemPreparationWizardStep"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "System Preparations"
		Me.GroupBox1.ResumeLayout(False)
		Me._temperaturesGroupBox.ResumeLayout(False)
		Me._temperaturesGroupBox.PerformLayout()
		Me._buttonsPanel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
