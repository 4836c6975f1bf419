Partial Class ImmobilizationWizardStep
	Inherits Solrato.Windows.Forms.CloseableBaseForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImmobilizationWizardStep))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._chipComboBox = New System.Windows.Forms.ComboBox
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._closeButton = New System.Windows.Forms.Button
        Me._nextButton = New System.Windows.Forms.Button
        Me._backButton = New System.Windows.Forms.Button
        Me._customMethodsButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._immobilizationModeLabel = New System.Windows.Forms.Label
        Me._immobModeComboBox = New System.Windows.Forms.ComboBox
        Me._flowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel
        Me._flowcell1UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell2UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell3UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell4UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell1234UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell12UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        Me._flowcell34UserControl = New Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._buttonsPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me._flowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(7, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(88, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Chip &type:"
        '
        '_chipComboBox
        '
        Me._chipComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._chipComboBox.Location = New System.Drawing.Point(160, 11)
        Me._chipComboBox.Name = "_chipComboBox"
        Me._chipComboBox.Size = New System.Drawing.Size(140, 21)
        Me._chipComboBox.TabIndex = 2
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._backButton)
        Me._buttonsPanel.Controls.Add(Me._customMethodsButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(3, 1022)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(575, 40)
        Me._buttonsPanel.TabIndex = 7
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(497, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Text = "&Close"
        '
        '_nextButton
        '
        Me._nextButton.Location = New System.Drawing.Point(405, 8)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 3
        Me._nextButton.Text = "&Next>"
        '
        '_backButton
        '
        Me._backButton.Enabled = False
        Me._backButton.Location = New System.Drawing.Point(329, 8)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 2
        Me._backButton.Text = "<&Back"
        '
        '_customMethodsButton
        '
        Me._customMethodsButton.Location = New System.Drawing.Point(92, 8)
        Me._customMethodsButton.Name = "_customMethodsButton"
        Me._customMethodsButton.Size = New System.Drawing.Size(112, 23)
        Me._customMethodsButton.TabIndex = 1
        Me._customMethodsButton.Text = "Custom &Methods..."
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(12, 8)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._immobilizationModeLabel)
        Me.Panel1.Controls.Add(Me._immobModeComboBox)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me._chipComboBox)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(583, 75)
        Me.Panel1.TabIndex = 9
        '
        '_immobilizationModeLabel
        '
        Me._immobilizationModeLabel.Location = New System.Drawing.Point(39, 49)
        Me._immobilizationModeLabel.Name = "_immobilizationModeLabel"
        Me._immobilizationModeLabel.Size = New System.Drawing.Size(104, 20)
        Me._immobilizationModeLabel.TabIndex = 3
        Me._immobilizationModeLabel.Text = "Flow cells per &cycle:"
        '
        '_immobModeComboBox
        '
        Me._immobModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._immobModeComboBox.FormattingEnabled = True
        Me._immobModeComboBox.Location = New System.Drawing.Point(160, 48)
        Me._immobModeComboBox.Name = "_immobModeComboBox"
        Me._immobModeComboBox.Size = New System.Drawing.Size(140, 21)
        Me._immobModeComboBox.TabIndex = 4
        '
        '_flowLayoutPanel
        '
        Me._flowLayoutPanel.AutoSize = True
        Me._flowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me._flowLayoutPanel.Controls.Add(Me.Panel1)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell1UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell2UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell3UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell4UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell1234UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell12UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._flowcell34UserControl)
        Me._flowLayoutPanel.Controls.Add(Me._buttonsPanel)
        Me._flowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me._flowLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me._flowLayoutPanel.Name = "_flowLayoutPanel"
        Me._flowLayoutPanel.Size = New System.Drawing.Size(590, 1065)
        Me._flowLayoutPanel.TabIndex = 10
        '
        '_flowcell1UserControl
        '
        Me._flowcell1UserControl.CustomMethods = Nothing
        Me._flowcell1UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell1
        Me._flowcell1UserControl.ImmobilizationMode = 1
        Me._flowcell1UserControl.Location = New System.Drawing.Point(3, 84)
        Me._flowcell1UserControl.Name = "_flowcell1UserControl"
        Me._flowcell1UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell1UserControl.TabIndex = 3
        Me._flowcell1UserControl.UseChip = Nothing
        '
        '_flowcell2UserControl
        '
        Me._flowcell2UserControl.CustomMethods = Nothing
        Me._flowcell2UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell2
        Me._flowcell2UserControl.ImmobilizationMode = 1
        Me._flowcell2UserControl.Location = New System.Drawing.Point(3, 218)
        Me._flowcell2UserControl.Name = "_flowcell2UserControl"
        Me._flowcell2UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell2UserControl.TabIndex = 4
        Me._flowcell2UserControl.UseChip = Nothing
        '
        '_flowcell3UserControl
        '
        Me._flowcell3UserControl.CustomMethods = Nothing
        Me._flowcell3UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell3
        Me._flowcell3UserControl.ImmobilizationMode = 1
        Me._flowcell3UserControl.Location = New System.Drawing.Point(3, 352)
        Me._flowcell3UserControl.Name = "_flowcell3UserControl"
        Me._flowcell3UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell3UserControl.TabIndex = 5
        Me._flowcell3UserControl.UseChip = Nothing
        '
        '_flowcell4UserControl
        '
        Me._flowcell4UserControl.CustomMethods = Nothing
        Me._flowcell4UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell4
        Me._flowcell4UserControl.ImmobilizationMode = 1
        Me._flowcell4UserControl.Location = New System.Drawing.Point(3, 486)
        Me._flowcell4UserControl.Name = "_flowcell4UserControl"
        Me._flowcell4UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell4UserControl.TabIndex = 6
        Me._flowcell4UserControl.UseChip = Nothing
        '
        '_flowcell1234UserControl
        '
        Me._flowcell1234UserControl.CustomMethods = Nothing
        Me._flowcell1234UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell1
        Me._flowcell1234UserControl.ImmobilizationMode = 4
        Me._flowcell1234UserControl.Location = New System.Drawing.Point(3, 620)
        Me._flowcell1234UserControl.Name = "_flowcell1234UserControl"
        Me._flowcell1234UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell1234UserControl.TabIndex = 10
        Me._flowcell1234UserControl.UseChip = Nothing
        '
        '_flowcell12UserControl
        '
        Me._flowcell12UserControl.CustomMethods = Nothing
        Me._flowcell12UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell1
        Me._flowcell12UserControl.ImmobilizationMode = 2
        Me._flowcell12UserControl.Location = New System.Drawing.Point(3, 754)
        Me._flowcell12UserControl.Name = "_flowcell12UserControl"
        Me._flowcell12UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell12UserControl.TabIndex = 11
        Me._flowcell12UserControl.UseChip = Nothing
        '
        '_flowcell34UserControl
        '
        Me._flowcell34UserControl.CustomMethods = Nothing
        Me._flowcell34UserControl.FlowCell = Solrato.S200.Control.Immobilization.flowCellIds.flowcell3
        Me._flowcell34UserControl.ImmobilizationMode = 2
        Me._flowcell34UserControl.Location = New System.Drawing.Point(3, 888)
        Me._flowcell34UserControl.Name = "_flowcell34UserControl"
        Me._flowcell34UserControl.Size = New System.Drawing.Size(584, 165)
        Me._flowcell34UserControl.TabIndex = 12
        Me._flowcell34UserControl.UseChip = Nothing
        '
        'ImmobilizationWizardStep
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(590, 1133)
        Me.Controls.Add(Me._flowLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImmobilizationWizardStep"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Immobilization Setup"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._buttonsPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me._flowLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    Private WithEvents _immobilizationModeLabel As System.Windows.Forms.Label
    Friend WithEvents _immobModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _flowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents _flowcell1234UserControl As ImmobilizeFlowcellUserControl
    Private WithEvents _flowcell12UserControl As ImmobilizeFlowcellUserControl
    Private WithEvents _flowcell34UserControl As ImmobilizeFlowcellUserControl

    Private WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _chipComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _flowcell1UserControl As Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
    Private WithEvents _flowcell2UserControl As Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
    Private WithEvents _flowcell3UserControl As Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
    Private WithEvents _flowcell4UserControl As Solrato.S200.Control.Immobilization.ImmobilizeFlowcellUserControl
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _customMethodsButton As System.Windows.Forms.Button
    Private WithEvents _backButton As System.Windows.Forms.Button
    Private WithEvents _nextButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button


End Class
