Imports Solrato.Windows.Forms

Partial Class SetTemperatureDialogBox
	Inherits CloseableBaseForm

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
	Friend WithEvents _temperatureTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents _okButton As System.Windows.Forms.Button
	Friend WithEvents _cancelButton As System.Windows.Forms.Button
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents _rackTemperatureTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents _helpButton As System.Windows.Forms.Button

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label
		Me._temperatureTextBox = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me._okButton = New System.Windows.Forms.Button
		Me._cancelButton = New System.Windows.Forms.Button
		Me.Label3 = New System.Windows.Forms.Label
		Me._rackTemperatureTextBox = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me._helpButton = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(124, 20)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Analysis &temperature:"
		'
		'_temperatureTextBox
		'
		Me._temperatureTextBox.Location = New System.Drawing.Point(184, 8)
		Me._temperatureTextBox.MaxLength = 5
		Me._temperatureTextBox.Name = "_temperatureTextBox"
		Me._temperatureTextBox.Size = New System.Drawing.Size(32, 20)
		Me._temperatureTextBox.TabIndex = 1
		Me._temperatureTextBox.Text = ""
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(220, 12)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(36, 16)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "(° C)"
		'
		'_okButton
		'
		Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._okButton.Location = New System.Drawing.Point(96, 71)
		Me._okButton.Name = "_okButton"
		Me._okButton.TabIndex = 6
		Me._okButton.Text = "OK"
		'
		'_cancelButton
		'
		Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(176, 71)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.TabIndex = 7
		Me._cancelButton.Text = "Cancel"
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 40)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(180, 20)
		Me.Label3.TabIndex = 3
		Me.Label3.Text = "&Sample compartment temperature:"
		'
		'_rackTemperatureTextBox
		'
		Me._rackTemperatureTextBox.Location = New System.Drawing.Point(184, 36)
		Me._rackTemperatureTextBox.Name = "_rackTemperatureTextBox"
		Me._rackTemperatureTextBox.Size = New System.Drawing.Size(32, 20)
		Me._rackTemperatureTextBox.TabIndex = 4
		Me._rackTemperatureTextBox.Text = ""
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(220, 40)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(36, 16)
		Me.Label4.TabIndex = 5
		Me.Label4.Text = "(° C)"
		'
		'_helpButton
		'
		Me._helpButton.Location = New System.Drawing.Point(8, 71)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.TabIndex = 8
		Me._helpButton.Text = "&Help"
		'
		'SetTemperatureDialogBox
		'
		Me.AcceptButton = Me._okButton
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me._cancelButton
		Me.ClientSize = New System.Drawing.Size(258, 100)
		Me.Controls.Add(Me._helpButton)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me._rackTemperatureTextBox)
		Me.Controls.Add(Me._temperatureTextBox)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me._cancelButton)
		Me.Controls.Add(Me._okButton)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "SetTemperatureDialogBox"
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Set Temperature"
		Me.ResumeLayout(False)

	End Sub

End Class
