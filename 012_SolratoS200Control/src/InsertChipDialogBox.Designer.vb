Partial Class InsertChipDialogBox
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _chipIdTextBox As System.Windows.Forms.TextBox
    Private WithEvents _lotNrTextBox As System.Windows.Forms.TextBox
    Private WithEvents _dockChipButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _newChipGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _newChipRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _reuseChipComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _reusedChipLotNrLabel As System.Windows.Forms.Label
    Private WithEvents _reusedChipIdLabel As System.Windows.Forms.Label
    Private WithEvents _reusedChipTypeLabel As System.Windows.Forms.Label
    Private WithEvents _reusedChipDetailsButton As System.Windows.Forms.Button
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents _reuseChipGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _reuseChipRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents _chipTypeComboBox As System.Windows.Forms.ComboBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._reuseChipRadioButton = New System.Windows.Forms.RadioButton
		Me._newChipRadioButton = New System.Windows.Forms.RadioButton
		Me._lotNrTextBox = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me._chipIdTextBox = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me._dockChipButton = New System.Windows.Forms.Button
		Me._cancelButton = New System.Windows.Forms.Button
		Me._helpButton = New System.Windows.Forms.Button
		Me._newChipGroupBox = New System.Windows.Forms.GroupBox
		Me._chipTypeComboBox = New System.Windows.Forms.ComboBox
		Me.Label1 = New System.Windows.Forms.Label
		Me._reuseChipGroupBox = New System.Windows.Forms.GroupBox
		Me._reusedChipDetailsButton = New System.Windows.Forms.Button
		Me._reusedChipLotNrLabel = New System.Windows.Forms.Label
		Me._reusedChipIdLabel = New System.Windows.Forms.Label
		Me._reusedChipTypeLabel = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label7 = New System.Windows.Forms.Label
		Me._reuseChipComboBox = New System.Windows.Forms.ComboBox
		Me.Label4 = New System.Windows.Forms.Label
		Me._newChipGroupBox.SuspendLayout()
		Me._reuseChipGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'_reuseChipRadioButton
		'
		Me._reuseChipRadioButton.Location = New System.Drawing.Point(148, 8)
		Me._reuseChipRadioButton.Name = "_reuseChipRadioButton"
		Me._reuseChipRadioButton.Size = New System.Drawing.Size(96, 16)
		Me._reuseChipRadioButton.TabIndex = 1
		Me._reuseChipRadioButton.Text = "&Reuse chip"
		'
		'_newChipRadioButton
		'
		Me._newChipRadioButton.Location = New System.Drawing.Point(12, 8)
		Me._newChipRadioButton.Name = "_newChipRadioButton"
		Me._newChipRadioButton.Size = New System.Drawing.Size(96, 16)
		Me._newChipRadioButton.TabIndex = 0
		Me._newChipRadioButton.Text = "&New chip"
		'
		'_lotNrTextBox
		'
		Me._lotNrTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lotNrTextBox.Location = New System.Drawing.Point(120, 89)
		Me._lotNrTextBox.MaxLength = 30
		Me._lotNrTextBox.Name = "_lotNrTextBox"
		Me._lotNrTextBox.Size = New System.Drawing.Size(244, 20)
		Me._lotNrTextBox.TabIndex = 5
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 92)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(132, 20)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "Chi&p lot no: (optional)"
		'
		'_chipIdTextBox
		'
		Me._chipIdTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._chipIdTextBox.Location = New System.Drawing.Point(68, 56)
		Me._chipIdTextBox.MaxLength = 25
		Me._chipIdTextBox.Name = "_chipIdTextBox"
		Me._chipIdTextBox.Size = New System.Drawing.Size(296, 20)
		Me._chipIdTextBox.TabIndex = 3
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 59)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(68, 20)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Chip &id:"
		'
		'_dockChipButton
		'
		Me._dockChipButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._dockChipButton.Location = New System.Drawing.Point(226, 209)
		Me._dockChipButton.Name = "_dockChipButton"
		Me._dockChipButton.Size = New System.Drawing.Size(75, 23)
		Me._dockChipButton.TabIndex = 5
		Me._dockChipButton.Text = "&Dock Chip"
		'
		'_cancelButton
		'
		Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(306, 209)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.Size = New System.Drawing.Size(75, 23)
		Me._cancelButton.TabIndex = 6
		Me._cancelButton.Text = "Cancel"
		'
		'_helpButton
		'
		Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._helpButton.Location = New System.Drawing.Point(8, 209)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.Size = New System.Drawing.Size(75, 23)
		Me._helpButton.TabIndex = 4
		Me._helpButton.Text = "&Help"
		'
		'_newChipGroupBox
		'
		Me._newChipGroupBox.Controls.Add(Me._chipTypeComboBox)
		Me._newChipGroupBox.Controls.Add(Me.Label1)
		Me._newChipGroupBox.Controls.Add(Me._lotNrTextBox)
		Me._newChipGroupBox.Controls.Add(Me._chipIdTextBox)
		Me._newChipGroupBox.Controls.Add(Me.Label2)
		Me._newChipGroupBox.Controls.Add(Me.Label3)
		Me._newChipGroupBox.Location = New System.Drawing.Point(8, 36)
		Me._newChipGroupBox.Name = "_newChipGroupBox"
		Me._newChipGroupBox.Size = New System.Drawing.Size(372, 164)
		Me._newChipGroupBox.TabIndex = 3
		Me._newChipGroupBox.TabStop = False
		Me._newChipGroupBox.Text = "New chip"
		'
		'_chipTypeComboBox
		'
		Me._chipTypeComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._chipTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._chipTypeComboBox.Location = New System.Drawing.Point(68, 22)
		Me._chipTypeComboBox.Name = "_chipTypeComboBox"
		Me._chipTypeComboBox.Size = New System.Drawing.Size(297, 21)
		Me._chipTypeComboBox.TabIndex = 1
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 25)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(72, 20)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "&Chip type:"
		'
		'_reuseChipGroupBox
		'
		Me._reuseChipGroupBox.Controls.Add(Me._reusedChipDetailsButton)
		Me._reuseChipGroupBox.Controls.Add(Me._reusedChipLotNrLabel)
		Me._reuseChipGroupBox.Controls.Add(Me._reusedChipIdLabel)
		Me._reuseChipGroupBox.Controls.Add(Me._reusedChipTypeLabel)
		Me._reuseChipGroupBox.Controls.Add(Me.Label5)
		Me._reuseChipGroupBox.Controls.Add(Me.Label6)
		Me._reuseChipGroupBox.Controls.Add(Me.Label7)
		Me._reuseChipGroupBox.Controls.Add(Me._reuseChipComboBox)
		Me._reuseChipGroupBox.Controls.Add(Me.Label4)
		Me._reuseChipGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
		Me._reuseChipGroupBox.Location = New System.Drawing.Point(8, 36)
		Me._reuseChipGroupBox.Name = "_reuseChipGroupBox"
		Me._reuseChipGroupBox.Size = New System.Drawing.Size(372, 164)
		Me._reuseChipGroupBox.TabIndex = 2
		Me._reuseChipGroupBox.TabStop = False
		Me._reuseChipGroupBox.Text = "Reuse chip"
		'
		'_reusedChipDetailsButton
		'
		Me._reusedChipDetailsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._reusedChipDetailsButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._reusedChipDetailsButton.Location = New System.Drawing.Point(288, 130)
		Me._reusedChipDetailsButton.Name = "_reusedChipDetailsButton"
		Me._reusedChipDetailsButton.Size = New System.Drawing.Size(75, 23)
		Me._reusedChipDetailsButton.TabIndex = 8
		Me._reusedChipDetailsButton.Text = "De&tails..."
		'
		'_reusedChipLotNrLabel
		'
		Me._reusedChipLotNrLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._reusedChipLotNrLabel.Location = New System.Drawing.Point(88, 100)
		Me._reusedChipLotNrLabel.Name = "_reusedChipLotNrLabel"
		Me._reusedChipLotNrLabel.Size = New System.Drawing.Size(272, 20)
		Me._reusedChipLotNrLabel.TabIndex = 7
		'
		'_reusedChipIdLabel
		'
		Me._reusedChipIdLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._reusedChipIdLabel.Location = New System.Drawing.Point(88, 76)
		Me._reusedChipIdLabel.Name = "_reusedChipIdLabel"
		Me._reusedChipIdLabel.Size = New System.Drawing.Size(272, 20)
		Me._reusedChipIdLabel.TabIndex = 5
		'
		'_reusedChipTypeLabel
		'
		Me._reusedChipTypeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._reusedChipTypeLabel.Location = New System.Drawing.Point(88, 52)
		Me._reusedChipTypeLabel.Name = "_reusedChipTypeLabel"
		Me._reusedChipTypeLabel.Size = New System.Drawing.Size(272, 20)
		Me._reusedChipTypeLabel.TabIndex = 3
		'
		'Label5
		'
		Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label5.Location = New System.Drawing.Point(24, 52)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(56, 20)
		Me.Label5.TabIndex = 2
		Me.Label5.Text = "Chip type:"
		'
		'Label6
		'
		Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label6.Location = New System.Drawing.Point(24, 76)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(56, 20)
		Me.Label6.TabIndex = 4
		Me.Label6.Text = "Chip id:"
		'
		'Label7
		'
		Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label7.Location = New System.Drawing.Point(24, 100)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(64, 20)
		Me.Label7.TabIndex = 6
		Me.Label7.Text = "Chip lot no:"
		'
		'_reuseChipComboBox
		'
		Me._reuseChipComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me._reuseChipComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me._reuseChipComboBox.Location = New System.Drawing.Point(68, 22)
		Me._reuseChipComboBox.Name = "_reuseChipComboBox"
		Me._reuseChipComboBox.Size = New System.Drawing.Size(297, 21)
		Me._reuseChipComboBox.TabIndex = 1
		'
		'Label4
		'
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
		Me.Label4.Location = New System.Drawing.Point(8, 25)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(52, 20)
		Me.Label4.TabIndex = 0
		Me.Label4.Text = "R&euse:"
		'
		'InsertChipDialogBox
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(388, 240)
		Me.Controls.Add(Me._helpButton)
		Me.Controls.Add(Me._cancelButton)
		Me.Controls.Add(Me._dockChipButton)
		Me.Controls.Add(Me._reuseChipRadioButton)
		Me.Controls.Add(Me._newChipRadioButton)
		Me.Controls.Add(Me._reuseChipGroupBox)
		Me.Controls.Add(Me._newChipGroupBox)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "InsertChipDialogBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Insert Chip"
		Me._newChipGroupBox.ResumeLayout(False)
		Me._newChipGroupBox.PerformLayout()
		Me._reuseChipGroupBox.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

#End Region
End Class
