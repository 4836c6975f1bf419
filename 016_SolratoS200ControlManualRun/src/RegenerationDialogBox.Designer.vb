Partial Class RegenerationDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _vialPicker As VialPicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _highViscousityCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _requiredVolumeLabel As System.Windows.Forms.Label
    Friend WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _helpButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me._vialPicker = New VialPicker
        Me.Label2 = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._requiredVolumeLabel = New System.Windows.Forms.Label
        Me._highViscousityCheckBox = New System.Windows.Forms.CheckBox
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Vial/well &position:"
        '
        '_vialPicker
        '
        Me._vialPicker.Location = New System.Drawing.Point(104, 8)
        Me._vialPicker.Name = "_vialPicker"
        Me._vialPicker.Size = New System.Drawing.Size(64, 20)
        Me._vialPicker.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Contact time:"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Location = New System.Drawing.Point(104, 40)
        Me._contactTimeTextBox.MaxLength = 6
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(64, 20)
        Me._contactTimeTextBox.TabIndex = 3
        Me._contactTimeTextBox.Text = "20"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(172, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "(s)"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(248, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 7
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(248, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 8
        Me._cancelButton.Text = "Cancel"
        '
        '_requiredVolumeLabel
        '
        Me._requiredVolumeLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._requiredVolumeLabel.Location = New System.Drawing.Point(8, 104)
        Me._requiredVolumeLabel.Name = "_requiredVolumeLabel"
        Me._requiredVolumeLabel.Size = New System.Drawing.Size(340, 17)
        Me._requiredVolumeLabel.TabIndex = 6
        Me._requiredVolumeLabel.Text = "Minimum required volume in vial/well for this injection: #V (µl)"
        '
        '_highViscousityCheckBox
        '
        Me._highViscousityCheckBox.Location = New System.Drawing.Point(8, 76)
        Me._highViscousityCheckBox.Name = "_highViscousityCheckBox"
        Me._highViscousityCheckBox.Size = New System.Drawing.Size(140, 17)
        Me._highViscousityCheckBox.TabIndex = 5
        Me._highViscousityCheckBox.Text = "High &viscosity solution"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(248, 68)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 9
        Me._helpButton.Text = "&Help"
        '
        'RegenerationDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(330, 123)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._highViscousityCheckBox)
        Me.Controls.Add(Me._requiredVolumeLabel)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me._contactTimeTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._vialPicker)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegenerationDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Regeneration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
