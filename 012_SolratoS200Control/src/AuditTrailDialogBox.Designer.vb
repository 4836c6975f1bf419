Partial Class AuditTrailDialogBox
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

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _savedAuditTrailGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _unsavedChangesTabPage As System.Windows.Forms.TabPage
    Private WithEvents _auditTrailTabPage As System.Windows.Forms.TabPage
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _verifyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _unSavedAuditTrailGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _unSavedChangesLabel As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me._unsavedChangesTabPage = New System.Windows.Forms.TabPage()
        Me._unSavedAuditTrailGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._auditTrailTabPage = New System.Windows.Forms.TabPage()
        Me._savedAuditTrailGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._buttonsPanel = New System.Windows.Forms.Panel()
        Me._verifyCheckBox = New System.Windows.Forms.CheckBox()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._okButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._unSavedChangesLabel = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me._unsavedChangesTabPage.SuspendLayout()
        CType(Me._unSavedAuditTrailGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._auditTrailTabPage.SuspendLayout()
        CType(Me._savedAuditTrailGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me._unsavedChangesTabPage)
        Me.TabControl1.Controls.Add(Me._auditTrailTabPage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(744, 398)
        Me.TabControl1.TabIndex = 0
        '
        '_unsavedChangesTabPage
        '
        Me._unsavedChangesTabPage.Controls.Add(Me._unSavedAuditTrailGridControl)
        Me._unsavedChangesTabPage.Location = New System.Drawing.Point(4, 22)
        Me._unsavedChangesTabPage.Name = "_unsavedChangesTabPage"
        Me._unsavedChangesTabPage.Size = New System.Drawing.Size(736, 372)
        Me._unsavedChangesTabPage.TabIndex = 0
        Me._unsavedChangesTabPage.Text = "Unsaved Changes"
        '
        '_unSavedAuditTrailGridControl
        '
        Me._unSavedAuditTrailGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._unSavedAuditTrailGridControl.Location = New System.Drawing.Point(0, 0)
        Me._unSavedAuditTrailGridControl.Name = "_unSavedAuditTrailGridControl"
        Me._unSavedAuditTrailGridControl.Size = New System.Drawing.Size(736, 372)
        Me._unSavedAuditTrailGridControl.SmartSizeBox = False
        Me._unSavedAuditTrailGridControl.TabIndex = 4
        '
        '_auditTrailTabPage
        '
        Me._auditTrailTabPage.Controls.Add(Me._savedAuditTrailGridControl)
        Me._auditTrailTabPage.Location = New System.Drawing.Point(4, 22)
        Me._auditTrailTabPage.Name = "_auditTrailTabPage"
        Me._auditTrailTabPage.Size = New System.Drawing.Size(736, 372)
        Me._auditTrailTabPage.TabIndex = 1
        Me._auditTrailTabPage.Text = "Audit Trail"
        '
        '_savedAuditTrailGridControl
        '
        Me._savedAuditTrailGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._savedAuditTrailGridControl.Location = New System.Drawing.Point(0, 0)
        Me._savedAuditTrailGridControl.Name = "_savedAuditTrailGridControl"
        Me._savedAuditTrailGridControl.Size = New System.Drawing.Size(736, 372)
        Me._savedAuditTrailGridControl.SmartSizeBox = False
        Me._savedAuditTrailGridControl.TabIndex = 0
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._verifyCheckBox)
        Me._buttonsPanel.Controls.Add(Me._cancelButton)
        Me._buttonsPanel.Controls.Add(Me._okButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 398)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(744, 40)
        Me._buttonsPanel.TabIndex = 1
        '
        '_verifyCheckBox
        '
        Me._verifyCheckBox.AutoSize = True
        Me._verifyCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._verifyCheckBox.Location = New System.Drawing.Point(120, 12)
        Me._verifyCheckBox.Name = "_verifyCheckBox"
        Me._verifyCheckBox.Size = New System.Drawing.Size(247, 17)
        Me._verifyCheckBox.TabIndex = 3
        Me._verifyCheckBox.Text = "I have provided the required comments"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Location = New System.Drawing.Point(664, 8)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "&Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(584, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 1
        Me._okButton.Text = "&OK"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 8)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_unSavedChangesLabel
        '
        Me._unSavedChangesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._unSavedChangesLabel.Location = New System.Drawing.Point(8, 8)
        Me._unSavedChangesLabel.Name = "_unSavedChangesLabel"
        Me._unSavedChangesLabel.Size = New System.Drawing.Size(696, 16)
        Me._unSavedChangesLabel.TabIndex = 2
        Me._unSavedChangesLabel.Text = "Label1"
        '
        'AuditTrailDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(744, 438)
        Me.Controls.Add(Me._unSavedChangesLabel)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me._buttonsPanel)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(752, 472)
        Me.Name = "AuditTrailDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "Audit Trail"
        Me.TabControl1.ResumeLayout(False)
        Me._unsavedChangesTabPage.ResumeLayout(False)
        CType(Me._unSavedAuditTrailGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._auditTrailTabPage.ResumeLayout(False)
        CType(Me._savedAuditTrailGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._buttonsPanel.ResumeLayout(False)
        Me._buttonsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
