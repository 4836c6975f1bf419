Partial Class A100MethodSettingsView

    'UserControl1 overrides dispose to clean up the component list.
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

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._concentrationUnitPanel = New System.Windows.Forms.Panel
        Me._concentrationUnitComboBox = New System.Windows.Forms.ComboBox
        Me._concentrationUnitLabel = New System.Windows.Forms.Label
        Me._temperatureAfterPanel = New System.Windows.Forms.Panel
        Me._unitLabel = New System.Windows.Forms.Label
        Me._temperatureAfterTextBox = New System.Windows.Forms.TextBox
        Me._temperatureAfterLabel = New System.Windows.Forms.Label
        Me._prepareRunInformationGroupBox = New System.Windows.Forms.GroupBox
        Me._prepareRunInformationTextBox = New System.Windows.Forms.TextBox
        Me._generalSettingsPanel = New System.Windows.Forms.Panel
        Me._genericSettingsGroupBox = New System.Windows.Forms.GroupBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._sampleRackNameComboBox = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._genericSettingsGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._prepareRunInformationPanel = New System.Windows.Forms.Panel
        Me._concentrationUnitPanel.SuspendLayout()
        Me._temperatureAfterPanel.SuspendLayout()
        Me._prepareRunInformationGroupBox.SuspendLayout()
        Me._generalSettingsPanel.SuspendLayout()
        Me._genericSettingsGroupBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me._genericSettingsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._prepareRunInformationPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_concentrationUnitPanel
        '
        Me._concentrationUnitPanel.Controls.Add(Me._concentrationUnitComboBox)
        Me._concentrationUnitPanel.Controls.Add(Me._concentrationUnitLabel)
        Me._concentrationUnitPanel.Location = New System.Drawing.Point(8, 160)
        Me._concentrationUnitPanel.Name = "_concentrationUnitPanel"
        Me._concentrationUnitPanel.Size = New System.Drawing.Size(144, 72)
        Me._concentrationUnitPanel.TabIndex = 2
        '
        '_concentrationUnitComboBox
        '
        Me._concentrationUnitComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._concentrationUnitComboBox.Location = New System.Drawing.Point(8, 32)
        Me._concentrationUnitComboBox.Name = "_concentrationUnitComboBox"
        Me._concentrationUnitComboBox.Size = New System.Drawing.Size(121, 21)
        Me._concentrationUnitComboBox.TabIndex = 1
        '
        '_concentrationUnitLabel
        '
        Me._concentrationUnitLabel.Location = New System.Drawing.Point(8, 8)
        Me._concentrationUnitLabel.Name = "_concentrationUnitLabel"
        Me._concentrationUnitLabel.Size = New System.Drawing.Size(136, 23)
        Me._concentrationUnitLabel.TabIndex = 0
        Me._concentrationUnitLabel.Text = "Concentration unit"
        '
        '_temperatureAfterPanel
        '
        Me._temperatureAfterPanel.Controls.Add(Me._unitLabel)
        Me._temperatureAfterPanel.Controls.Add(Me._temperatureAfterTextBox)
        Me._temperatureAfterPanel.Controls.Add(Me._temperatureAfterLabel)
        Me._temperatureAfterPanel.Location = New System.Drawing.Point(408, 160)
        Me._temperatureAfterPanel.Name = "_temperatureAfterPanel"
        Me._temperatureAfterPanel.Size = New System.Drawing.Size(168, 80)
        Me._temperatureAfterPanel.TabIndex = 0
        '
        '_unitLabel
        '
        Me._unitLabel.Location = New System.Drawing.Point(38, 35)
        Me._unitLabel.Name = "_unitLabel"
        Me._unitLabel.Size = New System.Drawing.Size(42, 23)
        Me._unitLabel.TabIndex = 2
        Me._unitLabel.Text = "°C"
        '
        '_temperatureAfterTextBox
        '
        Me._temperatureAfterTextBox.Location = New System.Drawing.Point(8, 32)
        Me._temperatureAfterTextBox.Name = "_temperatureAfterTextBox"
        Me._temperatureAfterTextBox.Size = New System.Drawing.Size(24, 20)
        Me._temperatureAfterTextBox.TabIndex = 1
        '
        '_temperatureAfterLabel
        '
        Me._temperatureAfterLabel.Location = New System.Drawing.Point(8, 8)
        Me._temperatureAfterLabel.Name = "_temperatureAfterLabel"
        Me._temperatureAfterLabel.Size = New System.Drawing.Size(160, 24)
        Me._temperatureAfterLabel.TabIndex = 0
        Me._temperatureAfterLabel.Text = "Analysis temperature after run"
        '
        '_prepareRunInformationGroupBox
        '
        Me._prepareRunInformationGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._prepareRunInformationGroupBox.Controls.Add(Me._prepareRunInformationTextBox)
        Me._prepareRunInformationGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._prepareRunInformationGroupBox.Location = New System.Drawing.Point(24, 8)
        Me._prepareRunInformationGroupBox.Name = "_prepareRunInformationGroupBox"
        Me._prepareRunInformationGroupBox.Size = New System.Drawing.Size(368, 615)
        Me._prepareRunInformationGroupBox.TabIndex = 0
        Me._prepareRunInformationGroupBox.TabStop = False
        Me._prepareRunInformationGroupBox.Text = "Text for prepare run protocol"
        '
        '_prepareRunInformationTextBox
        '
        Me._prepareRunInformationTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._prepareRunInformationTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._prepareRunInformationTextBox.Location = New System.Drawing.Point(8, 20)
        Me._prepareRunInformationTextBox.Multiline = True
        Me._prepareRunInformationTextBox.Name = "_prepareRunInformationTextBox"
        Me._prepareRunInformationTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._prepareRunInformationTextBox.Size = New System.Drawing.Size(348, 586)
        Me._prepareRunInformationTextBox.TabIndex = 0
        '
        '_generalSettingsPanel
        '
        Me._generalSettingsPanel.Controls.Add(Me._genericSettingsGroupBox)
        Me._generalSettingsPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._generalSettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me._generalSettingsPanel.Name = "_generalSettingsPanel"
        Me._generalSettingsPanel.Size = New System.Drawing.Size(744, 640)
        Me._generalSettingsPanel.TabIndex = 0
        '
        '_genericSettingsGroupBox
        '
        Me._genericSettingsGroupBox.Controls.Add(Me.Panel1)
        Me._genericSettingsGroupBox.Controls.Add(Me._genericSettingsGridControl)
        Me._genericSettingsGroupBox.Controls.Add(Me._concentrationUnitPanel)
        Me._genericSettingsGroupBox.Controls.Add(Me._temperatureAfterPanel)
        Me._genericSettingsGroupBox.Location = New System.Drawing.Point(16, 8)
        Me._genericSettingsGroupBox.Name = "_genericSettingsGroupBox"
        Me._genericSettingsGroupBox.Size = New System.Drawing.Size(600, 256)
        Me._genericSettingsGroupBox.TabIndex = 2
        Me._genericSettingsGroupBox.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._sampleRackNameComboBox)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(168, 160)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(224, 72)
        Me.Panel1.TabIndex = 3
        '
        '_sampleRackNameComboBox
        '
        Me._sampleRackNameComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._sampleRackNameComboBox.Location = New System.Drawing.Point(8, 32)
        Me._sampleRackNameComboBox.Name = "_sampleRackNameComboBox"
        Me._sampleRackNameComboBox.Size = New System.Drawing.Size(200, 21)
        Me._sampleRackNameComboBox.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Sample plate"
        '
        '_genericSettingsGridControl
        '
        Me._genericSettingsGridControl.Location = New System.Drawing.Point(8, 24)
        Me._genericSettingsGridControl.Name = "_genericSettingsGridControl"
        Me._genericSettingsGridControl.Size = New System.Drawing.Size(584, 112)
        Me._genericSettingsGridControl.SmartSizeBox = False
        Me._genericSettingsGridControl.TabIndex = 0
        Me._genericSettingsGridControl.Text = "GridControl1"
        '
        '_prepareRunInformationPanel
        '
        Me._prepareRunInformationPanel.Controls.Add(Me._prepareRunInformationGroupBox)
        Me._prepareRunInformationPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me._prepareRunInformationPanel.Location = New System.Drawing.Point(368, 0)
        Me._prepareRunInformationPanel.Name = "_prepareRunInformationPanel"
        Me._prepareRunInformationPanel.Size = New System.Drawing.Size(432, 640)
        Me._prepareRunInformationPanel.TabIndex = 2
        '
        'A100MethodSettingsView
        '
        Me.Controls.Add(Me._prepareRunInformationPanel)
        Me.Controls.Add(Me._generalSettingsPanel)
        Me.Name = "A100MethodSettingsView"
        Me.Size = New System.Drawing.Size(800, 640)
        Me._concentrationUnitPanel.ResumeLayout(False)
        Me._temperatureAfterPanel.ResumeLayout(False)
        Me._temperatureAfterPanel.PerformLayout()
        Me._prepareRunInformationGroupBox.ResumeLayout(False)
        Me._prepareRunInformationGroupBox.PerformLayout()
        Me._generalSettingsPanel.ResumeLayout(False)
        Me._genericSettingsGroupBox.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me._genericSettingsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._prepareRunInformationPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _temperatureAfterPanel As System.Windows.Forms.Panel
    Private WithEvents _temperatureAfterLabel As System.Windows.Forms.Label
    Private WithEvents _concentrationUnitPanel As System.Windows.Forms.Panel
    Private WithEvents _concentrationUnitLabel As System.Windows.Forms.Label
    Private WithEvents _concentrationUnitComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _generalSettingsPanel As System.Windows.Forms.Panel
    Private WithEvents _prepareRunInformationGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _prepareRunInformationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _prepareRunInformationPanel As System.Windows.Forms.Panel
    Friend WithEvents _genericSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _genericSettingsGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _temperatureAfterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _unitLabel As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents _sampleRackNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
