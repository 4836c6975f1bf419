Partial Friend Class ClearPositionsDialogBox
  Inherits Solrato.Windows.Forms.CloseableBaseForm

  'Required by the Windows Form designer
  Private components As System.ComponentModel.IContainer

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private WithEvents Label1 As System.Windows.Forms.Label
  Private WithEvents _reagentRackCheckBox As System.Windows.Forms.CheckBox
  Private WithEvents _microplateCheckBox As System.Windows.Forms.CheckBox
  Private WithEvents _helpButton As System.Windows.Forms.Button
  Private WithEvents _okButton As System.Windows.Forms.Button
  Private WithEvents _cancelButton As System.Windows.Forms.Button


  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.Label1 = New System.Windows.Forms.Label
    Me._reagentRackCheckBox = New System.Windows.Forms.CheckBox
    Me._microplateCheckBox = New System.Windows.Forms.CheckBox
    Me._helpButton = New System.Windows.Forms.Button
    Me._okButton = New System.Windows.Forms.Button
    Me._cancelButton = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 8)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(220, 32)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "This will clear all sample positions in the selected racks."
    '
    '_reagentRackCheckBox
    '
    Me._reagentRackCheckBox.Checked = True
    Me._reagentRackCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
    Me._reagentRackCheckBox.Location = New System.Drawing.Point(20, 36)
    Me._reagentRackCheckBox.Name = "_reagentRackCheckBox"
    Me._reagentRackCheckBox.Size = New System.Drawing.Size(164, 24)
    Me._reagentRackCheckBox.TabIndex = 1
    Me._reagentRackCheckBox.Text = "&Reagent Rack"
    '
    '_microplateCheckBox
    '
    Me._microplateCheckBox.Checked = True
    Me._microplateCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
    Me._microplateCheckBox.Location = New System.Drawing.Point(20, 60)
    Me._microplateCheckBox.Name = "_microplateCheckBox"
    Me._microplateCheckBox.Size = New System.Drawing.Size(164, 24)
    Me._microplateCheckBox.TabIndex = 2
    Me._microplateCheckBox.Text = "&Microplate"
    '
    '_helpButton
    '
    Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me._helpButton.Location = New System.Drawing.Point(8, 96)
    Me._helpButton.Name = "_helpButton"
    Me._helpButton.TabIndex = 4
    Me._helpButton.Text = "&Help"
    '
    '_okButton
    '
    Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._okButton.Location = New System.Drawing.Point(96, 96)
    Me._okButton.Name = "_okButton"
    Me._okButton.TabIndex = 5
    Me._okButton.Text = "OK"
    '
    '_cancelButton
    '
    Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me._cancelButton.Location = New System.Drawing.Point(176, 96)
    Me._cancelButton.Name = "_cancelButton"
    Me._cancelButton.TabIndex = 6
    Me._cancelButton.Text = "Cancel"
    '
    'ClearPositionsDialogBox
    '
    Me.AcceptButton = Me._okButton
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me._cancelButton
    Me.ClientSize = New System.Drawing.Size(258, 127)
    Me.Controls.Add(Me._microplateCheckBox)
    Me.Controls.Add(Me._reagentRackCheckBox)
    Me.Controls.Add(Me._cancelButton)
    Me.Controls.Add(Me._okButton)
    Me.Controls.Add(Me._helpButton)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ClearPositionsDialogBox"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Clear Positions"
    Me.ResumeLayout(False)

  End Sub

End Class
