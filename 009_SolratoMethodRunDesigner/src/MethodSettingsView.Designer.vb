Imports Syncfusion.Windows.Forms.Grid

Partial Class MethodSettingsView
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private WithEvents _beforeRunGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _afterRunGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _temperatureAfterPanel As System.Windows.Forms.Panel
    Private WithEvents _concentrationUnitPanel As System.Windows.Forms.Panel
    Private WithEvents _moleculeWeightPanel As System.Windows.Forms.Panel
    Private WithEvents _concentrationUnitLabel As System.Windows.Forms.Label
    Private WithEvents _moleculeWeightUnitLabel As System.Windows.Forms.Label
    Private WithEvents _concentrationUnitComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _moleculeWeightComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _bufferChangePanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferChangeLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferChangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _generalSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents _detectionSettingsPanel As System.Windows.Forms.Panel
    Private WithEvents _prepareRunInformationGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _prepareRunInformationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _prepareRunInformationPanel As System.Windows.Forms.Panel
    Private WithEvents _molecularWeightUnitLabel As System.Windows.Forms.Label
    Private WithEvents _dataCollectionRatePanel As System.Windows.Forms.Panel
    Private WithEvents _dataCollectionRateComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _dataCollectionRateLabel As System.Windows.Forms.Label
    Private WithEvents _dataCollectionRateUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _genericSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _genericSettingsGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _rackTemperaturePanel As System.Windows.Forms.Panel
    Private WithEvents _rackTemperatureLabel As System.Windows.Forms.Label
    Private WithEvents _rackTemperatureVariesCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _rackTemperatureTextBox As System.Windows.Forms.TextBox
    Private WithEvents _temperatureAfterTextBox As System.Windows.Forms.TextBox
    Private WithEvents _specifyTemperatureAfterRunCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._beforeRunGroupBox = New System.Windows.Forms.GroupBox()
        Me._rackTemperaturePanel = New System.Windows.Forms.Panel()
        Me._rackTemperatureTextBox = New System.Windows.Forms.TextBox()
        Me._rackTemperatureVariesCheckBox = New System.Windows.Forms.CheckBox()
        Me._rackTemperatureLabel = New System.Windows.Forms.Label()
        Me._detectionSettingsPanel = New System.Windows.Forms.Panel()
        Me._dataCollectionRatePanel = New System.Windows.Forms.Panel()
        Me._dataCollectionRateUnitLabel = New System.Windows.Forms.Label()
        Me._dataCollectionRateComboBox = New System.Windows.Forms.ComboBox()
        Me._dataCollectionRateLabel = New System.Windows.Forms.Label()
        Me._bufferChangePanel = New System.Windows.Forms.Panel()
        Me._bufferChangeLabel = New System.Windows.Forms.Label()
        Me._bufferChangeCheckBox = New System.Windows.Forms.CheckBox()
        Me._moleculeWeightPanel = New System.Windows.Forms.Panel()
        Me._molecularWeightUnitLabel = New System.Windows.Forms.Label()
        Me._moleculeWeightComboBox = New System.Windows.Forms.ComboBox()
        Me._moleculeWeightUnitLabel = New System.Windows.Forms.Label()
        Me._concentrationUnitPanel = New System.Windows.Forms.Panel()
        Me._concentrationUnitComboBox = New System.Windows.Forms.ComboBox()
        Me._concentrationUnitLabel = New System.Windows.Forms.Label()
        Me._afterRunGroupBox = New System.Windows.Forms.GroupBox()
        Me._temperatureAfterPanel = New System.Windows.Forms.Panel()
        Me._temperatureAfterTextBox = New System.Windows.Forms.TextBox()
        Me._specifyTemperatureAfterRunCheckBox = New System.Windows.Forms.CheckBox()
        Me._prepareRunInformationGroupBox = New System.Windows.Forms.GroupBox()
        Me._prepareRunInformationTextBox = New System.Windows.Forms.TextBox()
        Me._generalSettingsPanel = New System.Windows.Forms.Panel()
        Me._genericSettingsGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._genericSettingsGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._prepareRunInformationPanel = New System.Windows.Forms.Panel()
        Me._beforeRunGroupBox.SuspendLayout()
        Me._rackTemperaturePanel.SuspendLayout()
        Me._dataCollectionRatePanel.SuspendLayout()
        Me._bufferChangePanel.SuspendLayout()
        Me._moleculeWeightPanel.SuspendLayout()
        Me._concentrationUnitPanel.SuspendLayout()
        Me._afterRunGroupBox.SuspendLayout()
        Me._temperatureAfterPanel.SuspendLayout()
        Me._prepareRunInformationGroupBox.SuspendLayout()
        Me._generalSettingsPanel.SuspendLayout()
        Me._genericSettingsGroupBox.SuspendLayout()
        CType(Me._genericSettingsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._prepareRunInformationPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_beforeRunGroupBox
        '
        Me._beforeRunGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._beforeRunGroupBox.Controls.Add(Me._rackTemperaturePanel)
        Me._beforeRunGroupBox.Controls.Add(Me._detectionSettingsPanel)
        Me._beforeRunGroupBox.Controls.Add(Me._dataCollectionRatePanel)
        Me._beforeRunGroupBox.Controls.Add(Me._bufferChangePanel)
        Me._beforeRunGroupBox.Controls.Add(Me._moleculeWeightPanel)
        Me._beforeRunGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._beforeRunGroupBox.Name = "_beforeRunGroupBox"
        Me._beforeRunGroupBox.Size = New System.Drawing.Size(807, 104)
        Me._beforeRunGroupBox.TabIndex = 0
        Me._beforeRunGroupBox.TabStop = False
        Me._beforeRunGroupBox.Text = "At start"
        '
        '_rackTemperaturePanel
        '
        Me._rackTemperaturePanel.Controls.Add(Me._rackTemperatureTextBox)
        Me._rackTemperaturePanel.Controls.Add(Me._rackTemperatureVariesCheckBox)
        Me._rackTemperaturePanel.Controls.Add(Me._rackTemperatureLabel)
        Me._rackTemperaturePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._rackTemperaturePanel.Location = New System.Drawing.Point(567, 16)
        Me._rackTemperaturePanel.Name = "_rackTemperaturePanel"
        Me._rackTemperaturePanel.Size = New System.Drawing.Size(217, 85)
        Me._rackTemperaturePanel.TabIndex = 4
        '
        '_rackTemperatureTextBox
        '
        Me._rackTemperatureTextBox.Location = New System.Drawing.Point(11, 32)
        Me._rackTemperatureTextBox.Name = "_rackTemperatureTextBox"
        Me._rackTemperatureTextBox.Size = New System.Drawing.Size(24, 20)
        Me._rackTemperatureTextBox.TabIndex = 1
        '
        '_rackTemperatureVariesCheckBox
        '
        Me._rackTemperatureVariesCheckBox.AutoSize = True
        Me._rackTemperatureVariesCheckBox.Location = New System.Drawing.Point(41, 34)
        Me._rackTemperatureVariesCheckBox.Name = "_rackTemperatureVariesCheckBox"
        Me._rackTemperatureVariesCheckBox.Size = New System.Drawing.Size(168, 17)
        Me._rackTemperatureVariesCheckBox.TabIndex = 2
        Me._rackTemperatureVariesCheckBox.Text = "Vary with analysis temperature"
        '
        '_rackTemperatureLabel
        '
        Me._rackTemperatureLabel.AutoSize = True
        Me._rackTemperatureLabel.Location = New System.Drawing.Point(8, 16)
        Me._rackTemperatureLabel.Name = "_rackTemperatureLabel"
        Me._rackTemperatureLabel.Size = New System.Drawing.Size(165, 13)
        Me._rackTemperatureLabel.TabIndex = 0
        Me._rackTemperatureLabel.Text = "Sample compartment temperature"
        '
        '_detectionSettingsPanel
        '
        Me._detectionSettingsPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._detectionSettingsPanel.Location = New System.Drawing.Point(417, 16)
        Me._detectionSettingsPanel.Name = "_detectionSettingsPanel"
        Me._detectionSettingsPanel.Size = New System.Drawing.Size(150, 85)
        Me._detectionSettingsPanel.TabIndex = 3
        '
        '_dataCollectionRatePanel
        '
        Me._dataCollectionRatePanel.Controls.Add(Me._dataCollectionRateUnitLabel)
        Me._dataCollectionRatePanel.Controls.Add(Me._dataCollectionRateComboBox)
        Me._dataCollectionRatePanel.Controls.Add(Me._dataCollectionRateLabel)
        Me._dataCollectionRatePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._dataCollectionRatePanel.Location = New System.Drawing.Point(299, 16)
        Me._dataCollectionRatePanel.Name = "_dataCollectionRatePanel"
        Me._dataCollectionRatePanel.Size = New System.Drawing.Size(118, 85)
        Me._dataCollectionRatePanel.TabIndex = 2
        '
        '_dataCollectionRateUnitLabel
        '
        Me._dataCollectionRateUnitLabel.AutoSize = True
        Me._dataCollectionRateUnitLabel.Location = New System.Drawing.Point(71, 35)
        Me._dataCollectionRateUnitLabel.Name = "_dataCollectionRateUnitLabel"
        Me._dataCollectionRateUnitLabel.Size = New System.Drawing.Size(20, 13)
        Me._dataCollectionRateUnitLabel.TabIndex = 2
        Me._dataCollectionRateUnitLabel.Text = "Hz"
        '
        '_dataCollectionRateComboBox
        '
        Me._dataCollectionRateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._dataCollectionRateComboBox.Location = New System.Drawing.Point(10, 32)
        Me._dataCollectionRateComboBox.Name = "_dataCollectionRateComboBox"
        Me._dataCollectionRateComboBox.Size = New System.Drawing.Size(55, 21)
        Me._dataCollectionRateComboBox.TabIndex = 1
        '
        '_dataCollectionRateLabel
        '
        Me._dataCollectionRateLabel.AutoSize = True
        Me._dataCollectionRateLabel.Location = New System.Drawing.Point(8, 16)
        Me._dataCollectionRateLabel.Name = "_dataCollectionRateLabel"
        Me._dataCollectionRateLabel.Size = New System.Drawing.Size(99, 13)
        Me._dataCollectionRateLabel.TabIndex = 0
        Me._dataCollectionRateLabel.Text = "Data collection rate"
        '
        '_bufferChangePanel
        '
        Me._bufferChangePanel.Controls.Add(Me._bufferChangeLabel)
        Me._bufferChangePanel.Controls.Add(Me._bufferChangeCheckBox)
        Me._bufferChangePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._bufferChangePanel.Location = New System.Drawing.Point(155, 16)
        Me._bufferChangePanel.Name = "_bufferChangePanel"
        Me._bufferChangePanel.Size = New System.Drawing.Size(144, 85)
        Me._bufferChangePanel.TabIndex = 1
        '
        '_bufferChangeLabel
        '
        Me._bufferChangeLabel.AutoSize = True
        Me._bufferChangeLabel.Location = New System.Drawing.Point(6, 16)
        Me._bufferChangeLabel.Name = "_bufferChangeLabel"
        Me._bufferChangeLabel.Size = New System.Drawing.Size(74, 13)
        Me._bufferChangeLabel.TabIndex = 0
        Me._bufferChangeLabel.Text = "Buffer change"
        '
        '_bufferChangeCheckBox
        '
        Me._bufferChangeCheckBox.AutoSize = True
        Me._bufferChangeCheckBox.Location = New System.Drawing.Point(9, 35)
        Me._bufferChangeCheckBox.Name = "_bufferChangeCheckBox"
        Me._bufferChangeCheckBox.Size = New System.Drawing.Size(15, 14)
        Me._bufferChangeCheckBox.TabIndex = 1
        '
        '_moleculeWeightPanel
        '
        Me._moleculeWeightPanel.Controls.Add(Me._molecularWeightUnitLabel)
        Me._moleculeWeightPanel.Controls.Add(Me._moleculeWeightComboBox)
        Me._moleculeWeightPanel.Controls.Add(Me._moleculeWeightUnitLabel)
        Me._moleculeWeightPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._moleculeWeightPanel.Location = New System.Drawing.Point(3, 16)
        Me._moleculeWeightPanel.Name = "_moleculeWeightPanel"
        Me._moleculeWeightPanel.Size = New System.Drawing.Size(152, 85)
        Me._moleculeWeightPanel.TabIndex = 0
        '
        '_molecularWeightUnitLabel
        '
        Me._molecularWeightUnitLabel.AutoSize = True
        Me._molecularWeightUnitLabel.Location = New System.Drawing.Point(6, 40)
        Me._molecularWeightUnitLabel.Name = "_molecularWeightUnitLabel"
        Me._molecularWeightUnitLabel.Size = New System.Drawing.Size(49, 13)
        Me._molecularWeightUnitLabel.TabIndex = 2
        Me._molecularWeightUnitLabel.Text = "MW Unit"
        '
        '_moleculeWeightComboBox
        '
        Me._moleculeWeightComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._moleculeWeightComboBox.Location = New System.Drawing.Point(8, 32)
        Me._moleculeWeightComboBox.Name = "_moleculeWeightComboBox"
        Me._moleculeWeightComboBox.Size = New System.Drawing.Size(121, 21)
        Me._moleculeWeightComboBox.TabIndex = 1
        '
        '_moleculeWeightUnitLabel
        '
        Me._moleculeWeightUnitLabel.AutoSize = True
        Me._moleculeWeightUnitLabel.Location = New System.Drawing.Point(6, 16)
        Me._moleculeWeightUnitLabel.Name = "_moleculeWeightUnitLabel"
        Me._moleculeWeightUnitLabel.Size = New System.Drawing.Size(107, 13)
        Me._moleculeWeightUnitLabel.TabIndex = 0
        Me._moleculeWeightUnitLabel.Text = "Molecular weight unit"
        '
        '_concentrationUnitPanel
        '
        Me._concentrationUnitPanel.Controls.Add(Me._concentrationUnitComboBox)
        Me._concentrationUnitPanel.Controls.Add(Me._concentrationUnitLabel)
        Me._concentrationUnitPanel.Location = New System.Drawing.Point(3, 12)
        Me._concentrationUnitPanel.Name = "_concentrationUnitPanel"
        Me._concentrationUnitPanel.Size = New System.Drawing.Size(113, 85)
        Me._concentrationUnitPanel.TabIndex = 0
        '
        '_concentrationUnitComboBox
        '
        Me._concentrationUnitComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._concentrationUnitComboBox.Location = New System.Drawing.Point(8, 23)
        Me._concentrationUnitComboBox.Name = "_concentrationUnitComboBox"
        Me._concentrationUnitComboBox.Size = New System.Drawing.Size(96, 21)
        Me._concentrationUnitComboBox.TabIndex = 1
        '
        '_concentrationUnitLabel
        '
        Me._concentrationUnitLabel.AutoSize = True
        Me._concentrationUnitLabel.Location = New System.Drawing.Point(6, 7)
        Me._concentrationUnitLabel.Name = "_concentrationUnitLabel"
        Me._concentrationUnitLabel.Size = New System.Drawing.Size(93, 13)
        Me._concentrationUnitLabel.TabIndex = 0
        Me._concentrationUnitLabel.Text = "Concentration unit"
        '
        '_afterRunGroupBox
        '
        Me._afterRunGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._afterRunGroupBox.Controls.Add(Me._temperatureAfterPanel)
        Me._afterRunGroupBox.Location = New System.Drawing.Point(8, 316)
        Me._afterRunGroupBox.Name = "_afterRunGroupBox"
        Me._afterRunGroupBox.Size = New System.Drawing.Size(807, 69)
        Me._afterRunGroupBox.TabIndex = 2
        Me._afterRunGroupBox.TabStop = False
        Me._afterRunGroupBox.Text = "After run"
        '
        '_temperatureAfterPanel
        '
        Me._temperatureAfterPanel.Controls.Add(Me._temperatureAfterTextBox)
        Me._temperatureAfterPanel.Controls.Add(Me._specifyTemperatureAfterRunCheckBox)
        Me._temperatureAfterPanel.Location = New System.Drawing.Point(12, 24)
        Me._temperatureAfterPanel.Name = "_temperatureAfterPanel"
        Me._temperatureAfterPanel.Size = New System.Drawing.Size(327, 38)
        Me._temperatureAfterPanel.TabIndex = 0
        '
        '_temperatureAfterTextBox
        '
        Me._temperatureAfterTextBox.Location = New System.Drawing.Point(219, 6)
        Me._temperatureAfterTextBox.Name = "_temperatureAfterTextBox"
        Me._temperatureAfterTextBox.Size = New System.Drawing.Size(24, 20)
        Me._temperatureAfterTextBox.TabIndex = 1
        '
        '_specifyTemperatureAfterRunCheckBox
        '
        Me._specifyTemperatureAfterRunCheckBox.AutoSize = True
        Me._specifyTemperatureAfterRunCheckBox.Location = New System.Drawing.Point(8, 8)
        Me._specifyTemperatureAfterRunCheckBox.Name = "_specifyTemperatureAfterRunCheckBox"
        Me._specifyTemperatureAfterRunCheckBox.Size = New System.Drawing.Size(205, 17)
        Me._specifyTemperatureAfterRunCheckBox.TabIndex = 0
        Me._specifyTemperatureAfterRunCheckBox.Text = "Specify analysis temperature after run:"
        '
        '_prepareRunInformationGroupBox
        '
        Me._prepareRunInformationGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._prepareRunInformationGroupBox.Controls.Add(Me._prepareRunInformationTextBox)
        Me._prepareRunInformationGroupBox.Location = New System.Drawing.Point(8, 3)
        Me._prepareRunInformationGroupBox.Name = "_prepareRunInformationGroupBox"
        Me._prepareRunInformationGroupBox.Size = New System.Drawing.Size(784, 76)
        Me._prepareRunInformationGroupBox.TabIndex = 0
        Me._prepareRunInformationGroupBox.TabStop = False
        Me._prepareRunInformationGroupBox.Text = "Text for prepare run protocol"
        '
        '_prepareRunInformationTextBox
        '
        Me._prepareRunInformationTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._prepareRunInformationTextBox.Location = New System.Drawing.Point(8, 24)
        Me._prepareRunInformationTextBox.Multiline = True
        Me._prepareRunInformationTextBox.Name = "_prepareRunInformationTextBox"
        Me._prepareRunInformationTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._prepareRunInformationTextBox.Size = New System.Drawing.Size(768, 44)
        Me._prepareRunInformationTextBox.TabIndex = 0
        '
        '_generalSettingsPanel
        '
        Me._generalSettingsPanel.Controls.Add(Me._genericSettingsGroupBox)
        Me._generalSettingsPanel.Controls.Add(Me._afterRunGroupBox)
        Me._generalSettingsPanel.Controls.Add(Me._beforeRunGroupBox)
        Me._generalSettingsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._generalSettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me._generalSettingsPanel.Name = "_generalSettingsPanel"
        Me._generalSettingsPanel.Size = New System.Drawing.Size(823, 424)
        Me._generalSettingsPanel.TabIndex = 0
        '
        '_genericSettingsGroupBox
        '
        Me._genericSettingsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._genericSettingsGroupBox.Controls.Add(Me.Label1)
        Me._genericSettingsGroupBox.Controls.Add(Me._genericSettingsGridControl)
        Me._genericSettingsGroupBox.Controls.Add(Me._concentrationUnitPanel)
        Me._genericSettingsGroupBox.Location = New System.Drawing.Point(8, 141)
        Me._genericSettingsGroupBox.Name = "_genericSettingsGroupBox"
        Me._genericSettingsGroupBox.Size = New System.Drawing.Size(807, 146)
        Me._genericSettingsGroupBox.TabIndex = 1
        Me._genericSettingsGroupBox.TabStop = False
        Me._genericSettingsGroupBox.Text = "Miscellaneous settings"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Buffer settings"
        '
        '_genericSettingsGridControl
        '
        Me._genericSettingsGridControl.Location = New System.Drawing.Point(139, 35)
        Me._genericSettingsGridControl.Name = "_genericSettingsGridControl"
        Me._genericSettingsGridControl.ResizeRowsBehavior = CType(0, Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior)
        Me._genericSettingsGridControl.Size = New System.Drawing.Size(428, 99)
        Me._genericSettingsGridControl.SmartSizeBox = False
        Me._genericSettingsGridControl.TabIndex = 2
        Me._genericSettingsGridControl.Text = "GridControl1"
        '
        '_prepareRunInformationPanel
        '
        Me._prepareRunInformationPanel.Controls.Add(Me._prepareRunInformationGroupBox)
        Me._prepareRunInformationPanel.Location = New System.Drawing.Point(0, 532)
        Me._prepareRunInformationPanel.Name = "_prepareRunInformationPanel"
        Me._prepareRunInformationPanel.Size = New System.Drawing.Size(800, 108)
        Me._prepareRunInformationPanel.TabIndex = 1
        '
        'MethodSettingsView
        '
        Me.Controls.Add(Me._prepareRunInformationPanel)
        Me.Controls.Add(Me._generalSettingsPanel)
        Me.Name = "MethodSettingsView"
        Me.Size = New System.Drawing.Size(823, 643)
        Me._beforeRunGroupBox.ResumeLayout(False)
        Me._rackTemperaturePanel.ResumeLayout(False)
        Me._rackTemperaturePanel.PerformLayout()
        Me._dataCollectionRatePanel.ResumeLayout(False)
        Me._dataCollectionRatePanel.PerformLayout()
        Me._bufferChangePanel.ResumeLayout(False)
        Me._bufferChangePanel.PerformLayout()
        Me._moleculeWeightPanel.ResumeLayout(False)
        Me._moleculeWeightPanel.PerformLayout()
        Me._concentrationUnitPanel.ResumeLayout(False)
        Me._concentrationUnitPanel.PerformLayout()
        Me._afterRunGroupBox.ResumeLayout(False)
        Me._temperatureAfterPanel.ResumeLayout(False)
        Me._temperatureAfterPanel.PerformLayout()
        Me._prepareRunInformationGroupBox.ResumeLayout(False)
        Me._prepareRunInformationGroupBox.PerformLayout()
        Me._generalSettingsPanel.ResumeLayout(False)
        Me._genericSettingsGroupBox.ResumeLayout(False)
        Me._genericSettingsGroupBox.PerformLayout()
        CType(Me._genericSettingsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._prepareRunInformationPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
