Partial Class EnhancementControl
    Inherits System.Windows.Forms.UserControl

    #Region " Windows Form Designer generated code "

    ' Override to dispose the component list
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        _enhancementReference = Nothing
        MyBase.Dispose(disposing)

    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents _flowRateUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _flowRateLabel As System.Windows.Forms.Label
    Friend WithEvents _stabilizationPeriodAfterInjectionUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _stabilizationPeriodAfterInjectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _contactTimeUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _enhancementSolutionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _contactTimeLabel As System.Windows.Forms.Label
    Friend WithEvents _enhancementSolutionLabel As System.Windows.Forms.Label
    Private WithEvents _enhancementGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _solutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents _extraWashTextBox As System.Windows.Forms.TextBox
    Private WithEvents _extraWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _advancedSettingsPanel As System.Windows.Forms.Panel
    Private WithEvents _extraWashVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Friend WithEvents _predipCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _methodVariablesTab As System.Windows.Forms.TabPage
    Private WithEvents _commandsVariableList As Solrato.MethodRun.Designer.CommandsVariableList
    Private WithEvents _variablesTabControl As System.Windows.Forms.TabControl
    Private WithEvents _stabilizationPeriodAfterInjectionTextBox As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._enhancementGroupBox = New System.Windows.Forms.GroupBox
        Me._variablesTabControl = New System.Windows.Forms.TabControl
        Me._methodVariablesTab = New System.Windows.Forms.TabPage
        Me._commandsVariableList = New Solrato.MethodRun.Designer.CommandsVariableList
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox
        Me._flowPathLabel = New System.Windows.Forms.Label
        Me._advancedSettingsPanel = New System.Windows.Forms.Panel
        Me._extraWashVariableLabel = New System.Windows.Forms.Label
        Me._extraWashCheckBox = New System.Windows.Forms.CheckBox
        Me._extraWashTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationPeriodAfterInjectionCheckBox = New System.Windows.Forms.CheckBox
        Me._stabilizationVariableLabel = New System.Windows.Forms.Label
        Me._stabilizationPeriodAfterInjectionTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationPeriodAfterInjectionUnitLabel = New System.Windows.Forms.Label
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me._flowRateVariableLabel = New System.Windows.Forms.Label
        Me._contactTimeVariableLabel = New System.Windows.Forms.Label
        Me._solutionVariableLabel = New System.Windows.Forms.Label
        Me._flowRateUnitLabel = New System.Windows.Forms.Label
        Me._flowRateLabel = New System.Windows.Forms.Label
        Me._predipCheckBox = New System.Windows.Forms.CheckBox
        Me._contactTimeUnitLabel = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me._enhancementSolutionTextBox = New System.Windows.Forms.TextBox
        Me._contactTimeLabel = New System.Windows.Forms.Label
        Me._enhancementSolutionLabel = New System.Windows.Forms.Label
        Me._enhancementGroupBox.SuspendLayout()
        Me._variablesTabControl.SuspendLayout()
        Me._methodVariablesTab.SuspendLayout()
        Me._advancedSettingsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_enhancementGroupBox
        '
        Me._enhancementGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
                    Or System.Windows.Forms.AnchorStyles.Left _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._enhancementGroupBox.Controls.Add(Me._variablesTabControl)
        Me._enhancementGroupBox.Controls.Add(Me._flowPathComboBox)
        Me._enhancementGroupBox.Controls.Add(Me._flowPathLabel)
        Me._enhancementGroupBox.Controls.Add(Me._advancedSettingsPanel)
        Me._enhancementGroupBox.Controls.Add(Me._flowRateTextBox)
        Me._enhancementGroupBox.Controls.Add(Me._flowRateVariableLabel)
        Me._enhancementGroupBox.Controls.Add(Me._contactTimeVariableLabel)
        Me._enhancementGroupBox.Controls.Add(Me._solutionVariableLabel)
        Me._enhancementGroupBox.Controls.Add(Me._flowRateUnitLabel)
        Me._enhancementGroupBox.Controls.Add(Me._flowRateLabel)
        Me._enhancementGroupBox.Controls.Add(Me._predipCheckBox)
        Me._enhancementGroupBox.Controls.Add(Me._contactTimeUnitLabel)
        Me._enhancementGroupBox.Controls.Add(Me._contactTimeTextBox)
        Me._enhancementGroupBox.Controls.Add(Me._enhancementSolutionTextBox)
        Me._enhancementGroupBox.Controls.Add(Me._contactTimeLabel)
        Me._enhancementGroupBox.Controls.Add(Me._enhancementSolutionLabel)
        Me._enhancementGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._enhancementGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._enhancementGroupBox.Name = "_enhancementGroupBox"
        Me._enhancementGroupBox.Size = New System.Drawing.Size(568, 384)
        Me._enhancementGroupBox.TabIndex = 0
        Me._enhancementGroupBox.TabStop = False
        Me._enhancementGroupBox.Text = "Enhancement "
        '
        '_variablesTabControl
        '
        Me._variablesTabControl.Controls.Add(Me._methodVariablesTab)
        Me._variablesTabControl.Dock = System.Windows.Forms.DockStyle.Right
        Me._variablesTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._variablesTabControl.Location = New System.Drawing.Point(357, 17)
        Me._variablesTabControl.Name = "_variablesTabControl"
        Me._variablesTabControl.SelectedIndex = 0
        Me._variablesTabControl.Size = New System.Drawing.Size(208, 364)
        Me._variablesTabControl.TabIndex = 15
        '
        '_methodVariablesTab
        '
        Me._methodVariablesTab.Controls.Add(Me._commandsVariableList)
        Me._methodVariablesTab.Location = New System.Drawing.Point(4, 22)
        Me._methodVariablesTab.Name = "_methodVariablesTab"
        Me._methodVariablesTab.Size = New System.Drawing.Size(200, 338)
        Me._methodVariablesTab.TabIndex = 0
        Me._methodVariablesTab.Text = "Method Variables"
        '
        '_commandsVariableList
        '
        Me._commandsVariableList.Dock = System.Windows.Forms.DockStyle.Fill
        Me._commandsVariableList.Location = New System.Drawing.Point(0, 0)
        Me._commandsVariableList.Name = "_commandsVariableList"
        Me._commandsVariableList.Size = New System.Drawing.Size(200, 338)
        Me._commandsVariableList.TabIndex = 0
        '
        '_flowPathComboBox
        '
        Me._flowPathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowPathComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathComboBox.Location = New System.Drawing.Point(128, 110)
        Me._flowPathComboBox.Name = "_flowPathComboBox"
        Me._flowPathComboBox.Size = New System.Drawing.Size(72, 21)
        Me._flowPathComboBox.TabIndex = 12
        '
        '_flowPathLabel
        '
        Me._flowPathLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathLabel.Location = New System.Drawing.Point(12, 114)
        Me._flowPathLabel.Name = "_flowPathLabel"
        Me._flowPathLabel.Size = New System.Drawing.Size(72, 23)
        Me._flowPathLabel.TabIndex = 11
        Me._flowPathLabel.Text = "&Flow path:"
        '
        '_advancedSettingsPanel
        '
        Me._advancedSettingsPanel.Controls.Add(Me._extraWashVariableLabel)
        Me._advancedSettingsPanel.Controls.Add(Me._extraWashCheckBox)
        Me._advancedSettingsPanel.Controls.Add(Me._extraWashTextBox)
        Me._advancedSettingsPanel.Controls.Add(Me._stabilizationPeriodAfterInjectionCheckBox)
        Me._advancedSettingsPanel.Controls.Add(Me._stabilizationVariableLabel)
        Me._advancedSettingsPanel.Controls.Add(Me._stabilizationPeriodAfterInjectionTextBox)
        Me._advancedSettingsPanel.Controls.Add(Me._stabilizationPeriodAfterInjectionUnitLabel)
        Me._advancedSettingsPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._advancedSettingsPanel.Location = New System.Drawing.Point(4, 165)
        Me._advancedSettingsPanel.Name = "_advancedSettingsPanel"
        Me._advancedSettingsPanel.Size = New System.Drawing.Size(348, 72)
        Me._advancedSettingsPanel.TabIndex = 14
        '
        '_extraWashVariableLabel
        '
        Me._extraWashVariableLabel.Location = New System.Drawing.Point(240, 8)
        Me._extraWashVariableLabel.Name = "_extraWashVariableLabel"
        Me._extraWashVariableLabel.Size = New System.Drawing.Size(72, 23)
        Me._extraWashVariableLabel.TabIndex = 2
        Me._extraWashVariableLabel.Text = VARIABLE_LABEL_TEXT
        '
        '_extraWashCheckBox
        '
        Me._extraWashCheckBox.Location = New System.Drawing.Point(8, 10)
        Me._extraWashCheckBox.Name = "_extraWashCheckBox"
        Me._extraWashCheckBox.Size = New System.Drawing.Size(184, 22)
        Me._extraWashCheckBox.TabIndex = 0
        Me._extraWashCheckBox.Text = "E&xtra wash after injection with: "
        '
        '_extraWashTextBox
        '
        Me._extraWashTextBox.Location = New System.Drawing.Point(196, 10)
        Me._extraWashTextBox.MaxLength = 20
        Me._extraWashTextBox.Name = "_extraWashTextBox"
        Me._extraWashTextBox.Size = New System.Drawing.Size(144, 20)
        Me._extraWashTextBox.TabIndex = 1
        '
        '_stabilizationPeriodAfterInjectionCheckBox
        '
        Me._stabilizationPeriodAfterInjectionCheckBox.Location = New System.Drawing.Point(8, 39)
        Me._stabilizationPeriodAfterInjectionCheckBox.Name = "_stabilizationPeriodAfterInjectionCheckBox"
        Me._stabilizationPeriodAfterInjectionCheckBox.Size = New System.Drawing.Size(136, 17)
        Me._stabilizationPeriodAfterInjectionCheckBox.TabIndex = 3
        Me._stabilizationPeriodAfterInjectionCheckBox.Text = "Stabili&zation period:"
        '
        '_stabilizationVariableLabel
        '
        Me._stabilizationVariableLabel.Location = New System.Drawing.Point(152, 40)
        Me._stabilizationVariableLabel.Name = "_stabilizationVariableLabel"
        Me._stabilizationVariableLabel.Size = New System.Drawing.Size(72, 23)
        Me._stabilizationVariableLabel.TabIndex = 6
        Me._stabilizationVariableLabel.Text = VARIABLE_LABEL_TEXT
        '
        '_stabilizationPeriodAfterInjectionTextBox
        '
        Me._stabilizationPeriodAfterInjectionTextBox.Location = New System.Drawing.Point(196, 39)
        Me._stabilizationPeriodAfterInjectionTextBox.Name = "_stabilizationPeriodAfterInjectionTextBox"
        Me._stabilizationPeriodAfterInjectionTextBox.Size = New System.Drawing.Size(40, 20)
        Me._stabilizationPeriodAfterInjectionTextBox.TabIndex = 4
        '
        '_stabilizationPeriodAfterInjectionUnitLabel
        '
        Me._stabilizationPeriodAfterInjectionUnitLabel.Location = New System.Drawing.Point(238, 43)
        Me._stabilizationPeriodAfterInjectionUnitLabel.Name = "_stabilizationPeriodAfterInjectionUnitLabel"
        Me._stabilizationPeriodAfterInjectionUnitLabel.Size = New System.Drawing.Size(24, 23)
        Me._stabilizationPeriodAfterInjectionUnitLabel.TabIndex = 5
        Me._stabilizationPeriodAfterInjectionUnitLabel.Text = "(s)"
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateTextBox.Location = New System.Drawing.Point(128, 80)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(30, 20)
        Me._flowRateTextBox.TabIndex = 8
        '
        '_flowRateVariableLabel
        '
        Me._flowRateVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateVariableLabel.Location = New System.Drawing.Point(208, 88)
        Me._flowRateVariableLabel.Name = "_flowRateVariableLabel"
        Me._flowRateVariableLabel.Size = New System.Drawing.Size(96, 23)
        Me._flowRateVariableLabel.TabIndex = 10
        Me._flowRateVariableLabel.Text = VARIABLE_LABEL_TEXT
        '
        '_contactTimeVariableLabel
        '
        Me._contactTimeVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeVariableLabel.Location = New System.Drawing.Point(232, 56)
        Me._contactTimeVariableLabel.Name = "_contactTimeVariableLabel"
        Me._contactTimeVariableLabel.Size = New System.Drawing.Size(72, 23)
        Me._contactTimeVariableLabel.TabIndex = 6
        Me._contactTimeVariableLabel.Text = VARIABLE_LABEL_TEXT
        '
        '_solutionVariableLabel
        '
        Me._solutionVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionVariableLabel.Location = New System.Drawing.Point(176, 24)
        Me._solutionVariableLabel.Name = "_solutionVariableLabel"
        Me._solutionVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._solutionVariableLabel.TabIndex = 2
        Me._solutionVariableLabel.Text = VARIABLE_LABEL_TEXT
        '
        '_flowRateUnitLabel
        '
        Me._flowRateUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateUnitLabel.Location = New System.Drawing.Point(160, 84)
        Me._flowRateUnitLabel.Name = "_flowRateUnitLabel"
        Me._flowRateUnitLabel.Size = New System.Drawing.Size(64, 16)
        Me._flowRateUnitLabel.TabIndex = 9
        Me._flowRateUnitLabel.Text = "(µl/min)"
        Me._flowRateUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_flowRateLabel
        '
        Me._flowRateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateLabel.Location = New System.Drawing.Point(12, 84)
        Me._flowRateLabel.Name = "_flowRateLabel"
        Me._flowRateLabel.Size = New System.Drawing.Size(100, 23)
        Me._flowRateLabel.TabIndex = 7
        Me._flowRateLabel.Text = "Flow &rate:"
        '
        '_predipCheckBox
        '
        Me._predipCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._predipCheckBox.Location = New System.Drawing.Point(12, 143)
        Me._predipCheckBox.Name = "_predipCheckBox"
        Me._predipCheckBox.Size = New System.Drawing.Size(72, 24)
        Me._predipCheckBox.TabIndex = 13
        Me._predipCheckBox.Text = "&Predip"
        '
        '_contactTimeUnitLabel
        '
        Me._contactTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeUnitLabel.Location = New System.Drawing.Point(170, 54)
        Me._contactTimeUnitLabel.Name = "_contactTimeUnitLabel"
        Me._contactTimeUnitLabel.Size = New System.Drawing.Size(24, 16)
        Me._contactTimeUnitLabel.TabIndex = 5
        Me._contactTimeUnitLabel.Text = "(s)"
        Me._contactTimeUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeTextBox.Location = New System.Drawing.Point(128, 50)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTimeTextBox.TabIndex = 4
        '
        '_enhancementSolutionTextBox
        '
        Me._enhancementSolutionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._enhancementSolutionTextBox.Location = New System.Drawing.Point(128, 20)
        Me._enhancementSolutionTextBox.MaxLength = 20
        Me._enhancementSolutionTextBox.Name = "_enhancementSolutionTextBox"
        Me._enhancementSolutionTextBox.Size = New System.Drawing.Size(200, 20)
        Me._enhancementSolutionTextBox.TabIndex = 1
        '
        '_contactTimeLabel
        '
        Me._contactTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeLabel.Location = New System.Drawing.Point(12, 54)
        Me._contactTimeLabel.Name = "_contactTimeLabel"
        Me._contactTimeLabel.Size = New System.Drawing.Size(100, 23)
        Me._contactTimeLabel.TabIndex = 3
        Me._contactTimeLabel.Text = "Contact &time:"
        '
        '_enhancementSolutionLabel
        '
        Me._enhancementSolutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._enhancementSolutionLabel.Location = New System.Drawing.Point(12, 24)
        Me._enhancementSolutionLabel.Name = "_enhancementSolutionLabel"
        Me._enhancementSolutionLabel.Size = New System.Drawing.Size(144, 23)
        Me._enhancementSolutionLabel.TabIndex = 0
        Me._enhancementSolutionLabel.Text = "Enhancement s&olution:"
        '
        'EnhancementControl
        '
        Me.Controls.Add(Me._enhancementGroupBox)
        Me.Name = "EnhancementControl"
        Me.Size = New System.Drawing.Size(584, 392)
        Me._enhancementGroupBox.ResumeLayout(False)
        Me._enhancementGroupBox.PerformLayout()
        Me._variablesTabControl.ResumeLayout(False)
        Me._methodVariablesTab.ResumeLayout(False)
        Me._advancedSettingsPanel.ResumeLayout(False)
        Me._advancedSettingsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    #End Region

End Class
