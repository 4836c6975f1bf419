Partial Class RackBaseDialogBox
    Inherits Windows.Forms.CloseableBaseForm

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

    Friend WithEvents _reagentRackComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _sampleRackComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _buttonPanel As System.Windows.Forms.Panel
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _rackTray As Windows.Forms.RackTray.RackTray
    Friend WithEvents _ejectRackButton As System.Windows.Forms.Button
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._reagentRackComboBox = New System.Windows.Forms.ComboBox
        Me._sampleRackComboBox = New System.Windows.Forms.ComboBox
        Me._buttonPanel = New System.Windows.Forms.Panel
        Me._ejectRackButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._rackTray = New Solrato.Windows.Forms.RackTray.RackTray
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_reagentRackComboBox
        '
        Me._reagentRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reagentRackComboBox.Location = New System.Drawing.Point(8, 36)
        Me._reagentRackComboBox.Name = "_reagentRackComboBox"
        Me._reagentRackComboBox.Size = New System.Drawing.Size(121, 21)
        Me._reagentRackComboBox.TabIndex = 1
        '
        '_sampleRackComboBox
        '
        Me._sampleRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._sampleRackComboBox.Location = New System.Drawing.Point(8, 180)
        Me._sampleRackComboBox.Name = "_sampleRackComboBox"
        Me._sampleRackComboBox.Size = New System.Drawing.Size(121, 21)
        Me._sampleRackComboBox.TabIndex = 2
        '
        '_buttonPanel
        '
        Me._buttonPanel.Controls.Add(Me._ejectRackButton)
        Me._buttonPanel.Controls.Add(Me._cancelButton)
        Me._buttonPanel.Controls.Add(Me._okButton)
        Me._buttonPanel.Location = New System.Drawing.Point(232, 20)
        Me._buttonPanel.Name = "_buttonPanel"
        Me._buttonPanel.Size = New System.Drawing.Size(96, 208)
        Me._buttonPanel.TabIndex = 3
        '
        '_ejectRackButton
        '
        Me._ejectRackButton.Location = New System.Drawing.Point(12, 68)
        Me._ejectRackButton.Name = "_ejectRackButton"
        Me._ejectRackButton.TabIndex = 2
        Me._ejectRackButton.Text = "&Eject Rack"
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(12, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 1
        Me._cancelButton.Text = "Cancel"
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(12, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 0
        Me._okButton.Text = "OK"
        '
        '_rackTray
        '
        Me._rackTray.Location = New System.Drawing.Point(0, 0)
        Me._rackTray.Name = "_rackTray"
        Me._rackTray.RackTrayType = Windows.Forms.RackTray.RackTrayTypes.SampleRackOnly
        Me._rackTray.SelectedVial = Nothing
        Me._rackTray.Size = New System.Drawing.Size(260, 524)
        Me._rackTray.TabIndex = 4
        Me._rackTray.Text = "_rackTray"
        '
        'RackBaseDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(346, 518)
        Me.Controls.Add(Me._buttonPanel)
        Me.Controls.Add(Me._sampleRackComboBox)
        Me.Controls.Add(Me._reagentRackComboBox)
        Me.Controls.Add(Me._rackTray)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RackBaseDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rack Base for MDL Prerun"
        Me._buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub 'InitializeComponent

End Class
