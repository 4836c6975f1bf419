Partial Public Class EditReminderDialogBox

	'Form overrides dispose to clean up the component list.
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

	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents _nameTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents _intervalTextBox As System.Windows.Forms.TextBox
	Friend WithEvents _intervalComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents _promptTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents _variableComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents _insertButton As System.Windows.Forms.Button
	Friend WithEvents _testButton As System.Windows.Forms.Button
	Friend WithEvents _okButton As System.Windows.Forms.Button
	Friend WithEvents _cancelButton As System.Windows.Forms.Button
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents _promptIntervalNumericUpDown As System.Windows.Forms.NumericUpDown

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label
		Me._nameTextBox = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me._intervalTextBox = New System.Windows.Forms.TextBox
		Me._intervalComboBox = New System.Windows.Forms.ComboBox
		Me.Label3 = New System.Windows.Forms.Label
		Me._promptTextBox = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me._variableComboBox = New System.Windows.Forms.ComboBox
		Me._insertButton = New System.Windows.Forms.Button
		Me._testButton = New System.Windows.Forms.Button
		Me._okButton = New System.Windows.Forms.Button
		Me._cancelButton = New System.Windows.Forms.Button
		Me.Label5 = New System.Windows.Forms.Label
		Me._promptIntervalNumericUpDown = New System.Windows.Forms.NumericUpDown
		Me.Label6 = New System.Windows.Forms.Label
		CType(Me._promptIntervalNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(48, 20)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "&Name:"
		'
		'_nameTextBox
		'
		Me._nameTextBox.Location = New System.Drawing.Point(56, 8)
		Me._nameTextBox.Name = "_nameTextBox"
		Me._nameTextBox.Size = New System.Drawing.Size(152, 20)
		Me._nameTextBox.TabIndex = 1
		Me._nameTextBox.Text = "_nameTextBox"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 40)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(52, 20)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Inter&val:"
		'
		'_intervalTextBox
		'
		Me._intervalTextBox.Location = New System.Drawing.Point(56, 36)
		Me._intervalTextBox.Name = "_intervalTextBox"
		Me._intervalTextBox.Size = New System.Drawing.Size(48, 20)
		Me._intervalTextBox.TabIndex = 3
		Me._intervalTextBox.Text = "_intervalTextBox"
		'
		'_intervalComboBox
		'
		Me._intervalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._intervalComboBox.Location = New System.Drawing.Point(108, 36)
		Me._intervalComboBox.Name = "_intervalComboBox"
		Me._intervalComboBox.Size = New System.Drawing.Size(100, 21)
		Me._intervalComboBox.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 100)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(60, 20)
		Me.Label3.TabIndex = 8
		Me.Label3.Text = "&Prompt:"
		'
		'_promptTextBox
		'
		Me._promptTextBox.HideSelection = False
		Me._promptTextBox.Location = New System.Drawing.Point(8, 120)
		Me._promptTextBox.MaxLength = 4096
		Me._promptTextBox.Multiline = True
		Me._promptTextBox.Name = "_promptTextBox"
		Me._promptTextBox.Size = New System.Drawing.Size(324, 144)
		Me._promptTextBox.TabIndex = 9
		Me._promptTextBox.Text = "_promptTextBox"
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(112, 100)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(56, 20)
		Me.Label4.TabIndex = 10
		Me.Label4.Text = "&Variable:"
		'
		'_variableComboBox
		'
		Me._variableComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._variableComboBox.Location = New System.Drawing.Point(168, 96)
		Me._variableComboBox.Name = "_variableComboBox"
		Me._variableComboBox.Size = New System.Drawing.Size(96, 21)
		Me._variableComboBox.TabIndex = 11
		'
		'_insertButton
		'
		Me._insertButton.Location = New System.Drawing.Point(272, 96)
		Me._insertButton.Name = "_insertButton"
		Me._insertButton.Size = New System.Drawing.Size(60, 20)
		Me._insertButton.TabIndex = 12
		Me._insertButton.Text = "&Insert"
		'
		'_testButton
		'
		Me._testButton.Location = New System.Drawing.Point(12, 272)
		Me._testButton.Name = "_testButton"
		Me._testButton.TabIndex = 13
		Me._testButton.Text = "&Test..."
		'
		'_okButton
		'
		Me._okButton.Location = New System.Drawing.Point(176, 272)
		Me._okButton.Name = "_okButton"
		Me._okButton.TabIndex = 14
		Me._okButton.Text = "OK"
		'
		'_cancelButton
		'
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(256, 272)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.TabIndex = 15
		Me._cancelButton.Text = "Cancel"
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(8, 68)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(168, 20)
		Me.Label5.TabIndex = 5
		Me.Label5.Text = "Prompt interval when &dismissed:"
		'
		'_promptIntervalNumericUpDown
		'
		Me._promptIntervalNumericUpDown.Location = New System.Drawing.Point(168, 66)
		Me._promptIntervalNumericUpDown.Maximum = New Decimal(New Integer() {14, 0, 0, 0})
		Me._promptIntervalNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me._promptIntervalNumericUpDown.Name = "_promptIntervalNumericUpDown"
		Me._promptIntervalNumericUpDown.Size = New System.Drawing.Size(40, 20)
		Me._promptIntervalNumericUpDown.TabIndex = 6
		Me._promptIntervalNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(208, 68)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(44, 16)
		Me.Label6.TabIndex = 7
		Me.Label6.Text = "(days)"
		'
		'EditReminderDialogBox
		'
		Me.AcceptButton = Me._okButton
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me._cancelButton
		Me.ClientSize = New System.Drawing.Size(342, 303)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me._promptIntervalNumericUpDown)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me._cancelButton)
		Me.Controls.Add(Me._okButton)
		Me.Controls.Add(Me._testButton)
		Me.Controls.Add(Me._insertButton)
		Me.Controls.Add(Me._variableComboBox)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me._promptTextBox)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me._intervalComboBox)
		Me.Controls.Add(Me._intervalTextBox)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me._nameTextBox)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "EditReminderDialogBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Add/Edit Reminder"
		CType(Me._promptIntervalNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
