Partial Class CaptureControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        _captureReference = Nothing
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._captureGroupBox = New System.Windows.Forms.GroupBox
        Me._variablesTabControl = New System.Windows.Forms.TabControl
        Me._methodVariablesTab = New System.Windows.Forms.TabPage
        Me._commandsVariableList = New Solrato.MethodRun.Designer.CommandsVariableList
        Me._stabilizationPeriodVariableLabel = New System.Windows.Forms.Label
        Me._extraWashVariableLabel = New System.Windows.Forms.Label
        Me._flowRateVariableLabel = New System.Windows.Forms.Label
        Me._contactTimeVariableLabel = New System.Windows.Forms.Label
        Me._solutionVariableLabel = New System.Windows.Forms.Label
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox
        Me._flowPathLabel = New System.Windows.Forms.Label
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me._extraWashTextBox = New System.Windows.Forms.TextBox
        Me._extraWashCheckBox = New System.Windows.Forms.CheckBox
        Me._flowRateUnitLabel = New System.Windows.Forms.Label
        Me._flowRateLabel = New System.Windows.Forms.Label
        Me._predipCheckBox = New System.Windows.Forms.CheckBox
        Me._stabilizationPeriodAfterInjectionUnitLabel = New System.Windows.Forms.Label
        Me._stabilizationPeriodAfterInjectionTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationPeriodAfterInjectionCheckBox = New System.Windows.Forms.CheckBox
        Me._contactTimeUnitLabel = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me._captureSolutionTextBox = New System.Windows.Forms.TextBox
        Me._contactTimeLabel = New System.Windows.Forms.Label
        Me._captureSolutionLabel = New System.Windows.Forms.Label
        Me._captureGroupBox.SuspendLayout()
        Me._variablesTabControl.SuspendLayout()
        Me._methodVariablesTab.SuspendLayout()
        Me.SuspendLayout()
        '
        '_captureGroupBox
        '
        Me._captureGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._captureGroupBox.Controls.Add(Me._variablesTabControl)
        Me._captureGroupBox.Controls.Add(Me._stabilizationPeriodVariableLabel)
        Me._captureGroupBox.Controls.Add(Me._extraWashVariableLabel)
        Me._captureGroupBox.Controls.Add(Me._flowRateVariableLabel)
        Me._captureGroupBox.Controls.Add(Me._contactTimeVariableLabel)
        Me._captureGroupBox.Controls.Add(Me._solutionVariableLabel)
        Me._captureGroupBox.Controls.Add(Me._flowPathComboBox)
        Me._captureGroupBox.Controls.Add(Me._flowPathLabel)
        Me._captureGroupBox.Controls.Add(Me._flowRateTextBox)
        Me._captureGroupBox.Controls.Add(Me._extraWashTextBox)
        Me._captureGroupBox.Controls.Add(Me._extraWashCheckBox)
        Me._captureGroupBox.Controls.Add(Me._flowRateUnitLabel)
        Me._captureGroupBox.Controls.Add(Me._flowRateLabel)
        Me._captureGroupBox.Controls.Add(Me._predipCheckBox)
        Me._captureGroupBox.Controls.Add(Me._stabilizationPeriodAfterInjectionUnitLabel)
        Me._captureGroupBox.Controls.Add(Me._stabilizationPeriodAfterInjectionTextBox)
        Me._captureGroupBox.Controls.Add(Me._stabilizationPeriodAfterInjectionCheckBox)
        Me._captureGroupBox.Controls.Add(Me._contactTimeUnitLabel)
        Me._captureGroupBox.Controls.Add(Me._contactTimeTextBox)
        Me._captureGroupBox.Controls.Add(Me._captureSolutionTextBox)
        Me._captureGroupBox.Controls.Add(Me._contactTimeLabel)
        Me._captureGroupBox.Controls.Add(Me._captureSolutionLabel)
        Me._captureGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captureGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._captureGroupBox.Name = "_captureGroupBox"
        Me._captureGroupBox.Size = New System.Drawing.Size(576, 384)
        Me._captureGroupBox.TabIndex = 0
        Me._captureGroupBox.TabStop = False
        Me._captureGroupBox.Text = "Capture"
        '
        '_variablesTabControl
        '
        Me._variablesTabControl.Controls.Add(Me._methodVariablesTab)
        Me._variablesTabControl.Dock = System.Windows.Forms.DockStyle.Right
        Me._variablesTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._variablesTabControl.Location = New System.Drawing.Point(365, 17)
        Me._variablesTabControl.Name = "_variablesTabControl"
        Me._variablesTabControl.SelectedIndex = 0
        Me._variablesTabControl.Size = New System.Drawing.Size(208, 364)
        Me._variablesTabControl.TabIndex = 21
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
        '_stabilizationPeriodVariableLabel
        '
        Me._stabilizationPeriodVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodVariableLabel.Location = New System.Drawing.Point(224, 264)
        Me._stabilizationPeriodVariableLabel.Name = "_stabilizationPeriodVariableLabel"
        Me._stabilizationPeriodVariableLabel.Size = New System.Drawing.Size(80, 24)
        Me._stabilizationPeriodVariableLabel.TabIndex = 19
        Me._stabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_extraWashVariableLabel
        '
        Me._extraWashVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashVariableLabel.Location = New System.Drawing.Point(184, 178)
        Me._extraWashVariableLabel.Name = "_extraWashVariableLabel"
        Me._extraWashVariableLabel.Size = New System.Drawing.Size(80, 16)
        Me._extraWashVariableLabel.TabIndex = 16
        Me._extraWashVariableLabel.Text = "Is variable"
        '
        '_flowRateVariableLabel
        '
        Me._flowRateVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateVariableLabel.Location = New System.Drawing.Point(248, 88)
        Me._flowRateVariableLabel.Name = "_flowRateVariableLabel"
        Me._flowRateVariableLabel.Size = New System.Drawing.Size(80, 24)
        Me._flowRateVariableLabel.TabIndex = 10
        Me._flowRateVariableLabel.Text = "Is variable"
        '
        '_contactTimeVariableLabel
        '
        Me._contactTimeVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeVariableLabel.Location = New System.Drawing.Point(248, 56)
        Me._contactTimeVariableLabel.Name = "_contactTimeVariableLabel"
        Me._contactTimeVariableLabel.Size = New System.Drawing.Size(80, 24)
        Me._contactTimeVariableLabel.TabIndex = 6
        Me._contactTimeVariableLabel.Text = "Is variable"
        '
        '_solutionVariableLabel
        '
        Me._solutionVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionVariableLabel.Location = New System.Drawing.Point(160, 24)
        Me._solutionVariableLabel.Name = "_solutionVariableLabel"
        Me._solutionVariableLabel.Size = New System.Drawing.Size(80, 24)
        Me._solutionVariableLabel.TabIndex = 2
        Me._solutionVariableLabel.Text = "Is variable"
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
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateTextBox.Location = New System.Drawing.Point(128, 80)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(30, 20)
        Me._flowRateTextBox.TabIndex = 8
        '
        '_extraWashTextBox
        '
        Me._extraWashTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashTextBox.Location = New System.Drawing.Point(200, 175)
        Me._extraWashTextBox.MaxLength = 20
        Me._extraWashTextBox.Name = "_extraWashTextBox"
        Me._extraWashTextBox.Size = New System.Drawing.Size(144, 20)
        Me._extraWashTextBox.TabIndex = 15
        '
        '_extraWashCheckBox
        '
        Me._extraWashCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashCheckBox.Location = New System.Drawing.Point(12, 172)
        Me._extraWashCheckBox.Name = "_extraWashCheckBox"
        Me._extraWashCheckBox.Size = New System.Drawing.Size(184, 24)
        Me._extraWashCheckBox.TabIndex = 14
        Me._extraWashCheckBox.Text = "E&xtra wash after injection with:"
        '
        '_flowRateUnitLabel
        '
        Me._flowRateUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateUnitLabel.Location = New System.Drawing.Point(160, 84)
        Me._flowRateUnitLabel.Name = "_flowRateUnitLabel"
        Me._flowRateUnitLabel.Size = New System.Drawing.Size(56, 23)
        Me._flowRateUnitLabel.TabIndex = 9
        Me._flowRateUnitLabel.Text = "(µl/min)"
        '
        '_flowRateLabel
        '
        Me._flowRateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateLabel.Location = New System.Drawing.Point(12, 84)
        Me._flowRateLabel.Name = "_flowRateLabel"
        Me._flowRateLabel.Size = New System.Drawing.Size(64, 23)
        Me._flowRateLabel.TabIndex = 7
        Me._flowRateLabel.Text = "Flow &rate:"
        '
        '_predipCheckBox
        '
        Me._predipCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._predipCheckBox.Location = New System.Drawing.Point(12, 143)
        Me._predipCheckBox.Name = "_predipCheckBox"
        Me._predipCheckBox.Size = New System.Drawing.Size(80, 24)
        Me._predipCheckBox.TabIndex = 13
        Me._predipCheckBox.Text = "&Predip"
        '
        '_stabilizationPeriodAfterInjectionUnitLabel
        '
        Me._stabilizationPeriodAfterInjectionUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodAfterInjectionUnitLabel.Location = New System.Drawing.Point(268, 208)
        Me._stabilizationPeriodAfterInjectionUnitLabel.Name = "_stabilizationPeriodAfterInjectionUnitLabel"
        Me._stabilizationPeriodAfterInjectionUnitLabel.Size = New System.Drawing.Size(24, 23)
        Me._stabilizationPeriodAfterInjectionUnitLabel.TabIndex = 20
        Me._stabilizationPeriodAfterInjectionUnitLabel.Text = "(s)"
        '
        '_stabilizationPeriodAfterInjectionTextBox
        '
        Me._stabilizationPeriodAfterInjectionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodAfterInjectionTextBox.Location = New System.Drawing.Point(200, 204)
        Me._stabilizationPeriodAfterInjectionTextBox.Name = "_stabilizationPeriodAfterInjectionTextBox"
        Me._stabilizationPeriodAfterInjectionTextBox.Size = New System.Drawing.Size(64, 20)
        Me._stabilizationPeriodAfterInjectionTextBox.TabIndex = 18
        '
        '_stabilizationPeriodAfterInjectionCheckBox
        '
        Me._stabilizationPeriodAfterInjectionCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodAfterInjectionCheckBox.Location = New System.Drawing.Point(12, 202)
        Me._stabilizationPeriodAfterInjectionCheckBox.Name = "_stabilizationPeriodAfterInjectionCheckBox"
        Me._stabilizationPeriodAfterInjectionCheckBox.Size = New System.Drawing.Size(168, 24)
        Me._stabilizationPeriodAfterInjectionCheckBox.TabIndex = 17
        Me._stabilizationPeriodAfterInjectionCheckBox.Text = "Stabili&zation period:"
        '
        '_contactTimeUnitLabel
        '
        Me._contactTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeUnitLabel.Location = New System.Drawing.Point(170, 54)
        Me._contactTimeUnitLabel.Name = "_contactTimeUnitLabel"
        Me._contactTimeUnitLabel.Size = New System.Drawing.Size(24, 24)
        Me._contactTimeUnitLabel.TabIndex = 5
        Me._contactTimeUnitLabel.Text = "(s)"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeTextBox.Location = New System.Drawing.Point(128, 50)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTimeTextBox.TabIndex = 4
        '
        '_captureSolutionTextBox
        '
        Me._captureSolutionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._captureSolutionTextBox.Location = New System.Drawing.Point(128, 20)
        Me._captureSolutionTextBox.MaxLength = 20
        Me._captureSolutionTextBox.Name = "_captureSolutionTextBox"
        Me._captureSolutionTextBox.Size = New System.Drawing.Size(200, 20)
        Me._captureSolutionTextBox.TabIndex = 1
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
        '_captureSolutionLabel
        '
        Me._captureSolutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._captureSolutionLabel.Location = New System.Drawing.Point(12, 24)
        Me._captureSolutionLabel.Name = "_captureSolutionLabel"
        Me._captureSolutionLabel.Size = New System.Drawing.Size(112, 20)
        Me._captureSolutionLabel.TabIndex = 0
        Me._captureSolutionLabel.Text = "Capture &solution:"
        '
        'CaptureControl
        '
        Me.Controls.Add(Me._captureGroupBox)
        Me.Name = "CaptureControl"
        Me.Size = New System.Drawing.Size(584, 392)
        Me._captureGroupBox.ResumeLayout(False)
        Me._captureGroupBox.PerformLayout()
        Me._variablesTabControl.ResumeLayout(False)
        Me._methodVariablesTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents _extraWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _extraWashTextBox As System.Windows.Forms.TextBox
    Private WithEvents _captureGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _captureSolutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _captureSolutionLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateUnitLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodAfterInjectionUnitLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodAfterInjectionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _stabilizationPeriodAfterInjectionCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _contactTimeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _contactTimeLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _solutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateVariableLabel As System.Windows.Forms.Label
    Private WithEvents _extraWashVariableLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _predipCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _variablesTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _methodVariablesTab As System.Windows.Forms.TabPage
    Private WithEvents _commandsVariableList As Solrato.MethodRun.Designer.CommandsVariableList

End Class
