Partial Friend Class DeleteReportPointDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _applyToAllCurvesCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _headerLabel As System.Windows.Forms.Label
    Private WithEvents _helpButton As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components Is Nothing)) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._applyToAllCurvesCheckBox = New System.Windows.Forms.CheckBox
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._headerLabel = New System.Windows.Forms.Label
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_applyToAllCurvesCheckBox
        '
        Me._applyToAllCurvesCheckBox.Checked = True
        Me._applyToAllCurvesCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me._applyToAllCurvesCheckBox.Location = New System.Drawing.Point(16, 56)
        Me._applyToAllCurvesCheckBox.Name = "_applyToAllCurvesCheckBox"
        Me._applyToAllCurvesCheckBox.Size = New System.Drawing.Size(232, 24)
        Me._applyToAllCurvesCheckBox.TabIndex = 1
        Me._applyToAllCurvesCheckBox.Text = "&Apply to all curves in this cycle"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._okButton.Location = New System.Drawing.Point(208, 88)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "&OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(288, 88)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "&Cancel"
        '
        '_headerLabel
        '
        Me._headerLabel.Location = New System.Drawing.Point(16, 16)
        Me._headerLabel.Name = "_headerLabel"
        Me._headerLabel.Size = New System.Drawing.Size(344, 24)
        Me._headerLabel.TabIndex = 0
        Me._headerLabel.Text = "Do you want to delete the report point '{0}'?"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 88)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'DeleteReportPointDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(370, 120)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._headerLabel)
        Me.Controls.Add(Me._applyToAllCurvesCheckBox)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._cancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeleteReportPointDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "Delete Report Point"
        Me.ResumeLayout(False)

    End Sub

End Class
