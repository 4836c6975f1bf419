Partial Class InjectDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
		Me.Label1 = New System.Windows.Forms.Label
		Me._solutionTextBox = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me._contactTimeTextBox = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me._flowRateTextBox = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me._addButton = New System.Windows.Forms.Button
		Me._buttonsPanel = New System.Windows.Forms.Panel
		Me._okButton = New System.Windows.Forms.Button
		Me._cancelButton = New System.Windows.Forms.Button
		Me._helpButton = New System.Windows.Forms.Button
		Me._buttonsPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(56, 20)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "&Solution:"
		'
		'_solutionTextBox
		'
		Me._solutionTextBox.Location = New System.Drawing.Point(80, 8)
		Me._solutionTextBox.Name = "_solutionTextBox"
		Me._solutionTextBox.Size = New System.Drawing.Size(176, 20)
		Me._solutionTextBox.TabIndex = 1
		Me._solutionTextBox.Text = ""
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 40)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(76, 20)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Contact &time:"
		'
		'_contactTimeTextBox
		'
		Me._contactTimeTextBox.Location = New System.Drawing.Point(80, 36)
		Me._contactTimeTextBox.Name = "_contactTimeTextBox"
		Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
		Me._contactTimeTextBox.TabIndex = 3
		Me._contactTimeTextBox.Text = "180"
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(120, 40)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(24, 20)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "(s)"
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(8, 68)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(60, 20)
		Me.Label4.TabIndex = 5
		Me.Label4.Text = "&Flow rate:"
		'
		'_flowRateTextBox
		'
		Me._flowRateTextBox.Location = New System.Drawing.Point(80, 64)
		Me._flowRateTextBox.Name = "_flowRateTextBox"
		Me._flowRateTextBox.Size = New System.Drawing.Size(40, 20)
		Me._flowRateTextBox.TabIndex = 6
		Me._flowRateTextBox.Text = "30"
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(120, 68)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(48, 20)
		Me.Label5.TabIndex = 7
		Me.Label5.Text = "(µl/min)"
		'
		'_addButton
		'
		Me._addButton.Location = New System.Drawing.Point(0, 8)
		Me._addButton.Name = "_addButton"
		Me._addButton.TabIndex = 0
		Me._addButton.Text = "&Add"
		'
		'_buttonsPanel
		'
		Me._buttonsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._buttonsPanel.Controls.Add(Me._okButton)
		Me._buttonsPanel.Controls.Add(Me._cancelButton)
		Me._buttonsPanel.Controls.Add(Me._helpButton)
		Me._buttonsPanel.Controls.Add(Me._addButton)
		Me._buttonsPanel.Location = New System.Drawing.Point(264, 0)
		Me._buttonsPanel.Name = "_buttonsPanel"
		Me._buttonsPanel.Size = New System.Drawing.Size(84, 100)
		Me._buttonsPanel.TabIndex = 8
		'
		'_okButton
		'
		Me._okButton.Location = New System.Drawing.Point(0, 8)
		Me._okButton.Name = "_okButton"
		Me._okButton.TabIndex = 1
		Me._okButton.Text = "OK"
		'
		'_cancelButton
		'
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(0, 36)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.TabIndex = 2
		Me._cancelButton.Text = "Cancel"
		'
		'_helpButton
		'
		Me._helpButton.Location = New System.Drawing.Point(0, 68)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.TabIndex = 3
		Me._helpButton.Text = "&Help"
		'
		'InjectDialogBox
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me._cancelButton
		Me.ClientSize = New System.Drawing.Size(346, 100)
		Me.Controls.Add(Me._buttonsPanel)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me._flowRateTextBox)
		Me.Controls.Add(Me._contactTimeTextBox)
		Me.Controls.Add(Me._solutionTextBox)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "InjectDialogBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Inject"
		Me._buttonsPanel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Private WithEvents Label1 As System.Windows.Forms.Label
	Private WithEvents _solutionTextBox As System.Windows.Forms.TextBox
	Private WithEvents Label2 As System.Windows.Forms.Label
	Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
	Private WithEvents Label3 As System.Windows.Forms.Label
	Private WithEvents Label4 As System.Windows.Forms.Label
	Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
	Private WithEvents Label5 As System.Windows.Forms.Label
	Private WithEvents _addButton As System.Windows.Forms.Button
	Private WithEvents _okButton As System.Windows.Forms.Button
	Private WithEvents _cancelButton As System.Windows.Forms.Button
	Private WithEvents _helpButton As System.Windows.Forms.Button
	Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
End Class
