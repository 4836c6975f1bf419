Partial Class RegenerationControl
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

#Region "Dispose"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then components.Dispose()

        _regenerationReference = Nothing

        MyBase.Dispose(disposing)
    End Sub
#End Region

    Friend WithEvents _methodVariablesTab As System.Windows.Forms.TabPage

    Private WithEvents _extraWashTextBox As System.Windows.Forms.TextBox
    Private WithEvents _regenerationSolutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _extraWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _stabilizationPeriodUnitLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationAfterTextBox As System.Windows.Forms.TextBox
    Private WithEvents _stabilizationAfterCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _highViscosityCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _contactTimeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _contacTimeLabel As System.Windows.Forms.Label
    Private WithEvents _regenerationSolutionLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateLabel As System.Windows.Forms.Label
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Private WithEvents _solutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateVariableLabel As System.Windows.Forms.Label
    Private WithEvents _extraWashVariableLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _predipCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents _flowRateUnitLabel As System.Windows.Forms.Label
    Private WithEvents _regenerationGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _variablesTabControl As System.Windows.Forms.TabControl
    Private WithEvents _commandsVariableList As Solrato.MethodRun.Designer.CommandsVariableList

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._regenerationGroupBox = New System.Windows.Forms.GroupBox()
        Me._variablesTabControl = New System.Windows.Forms.TabControl()
        Me._methodVariablesTab = New System.Windows.Forms.TabPage()
        Me._commandsVariableList = New Solrato.MethodRun.Designer.CommandsVariableList()
        Me._flowRateUnitLabel = New System.Windows.Forms.Label()
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox()
        Me._predipCheckBox = New System.Windows.Forms.CheckBox()
        Me._stabilizationPeriodVariableLabel = New System.Windows.Forms.Label()
        Me._extraWashVariableLabel = New System.Windows.Forms.Label()
        Me._flowRateVariableLabel = New System.Windows.Forms.Label()
        Me._contactTimeVariableLabel = New System.Windows.Forms.Label()
        Me._solutionVariableLabel = New System.Windows.Forms.Label()
        Me._flowPathLabel = New System.Windows.Forms.Label()
        Me._flowRateTextBox = New System.Windows.Forms.TextBox()
        Me._flowRateLabel = New System.Windows.Forms.Label()
        Me._extraWashTextBox = New System.Windows.Forms.TextBox()
        Me._regenerationSolutionTextBox = New System.Windows.Forms.TextBox()
        Me._extraWashCheckBox = New System.Windows.Forms.CheckBox()
        Me._stabilizationPeriodUnitLabel = New System.Windows.Forms.Label()
        Me._stabilizationAfterTextBox = New System.Windows.Forms.TextBox()
        Me._stabilizationAfterCheckBox = New System.Windows.Forms.CheckBox()
        Me._highViscosityCheckBox = New System.Windows.Forms.CheckBox()
        Me._contactTimeUnitLabel = New System.Windows.Forms.Label()
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox()
        Me._contacTimeLabel = New System.Windows.Forms.Label()
        Me._regenerationSolutionLabel = New System.Windows.Forms.Label()
        Me._regenerationGroupBox.SuspendLayout()
        Me._variablesTabControl.SuspendLayout()
        Me._methodVariablesTab.SuspendLayout()
        Me.SuspendLayout()
        '
        '_regenerationGroupBox
        '
        Me._regenerationGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._regenerationGroupBox.Controls.Add(Me._variablesTabControl)
        Me._regenerationGroupBox.Controls.Add(Me._flowRateUnitLabel)
        Me._regenerationGroupBox.Controls.Add(Me._flowPathComboBox)
        Me._regenerationGroupBox.Controls.Add(Me._predipCheckBox)
        Me._regenerationGroupBox.Controls.Add(Me._stabilizationPeriodVariableLabel)
        Me._regenerationGroupBox.Controls.Add(Me._extraWashVariableLabel)
        Me._regenerationGroupBox.Controls.Add(Me._flowRateVariableLabel)
        Me._regenerationGroupBox.Controls.Add(Me._contactTimeVariableLabel)
        Me._regenerationGroupBox.Controls.Add(Me._solutionVariableLabel)
        Me._regenerationGroupBox.Controls.Add(Me._flowPathLabel)
        Me._regenerationGroupBox.Controls.Add(Me._flowRateTextBox)
        Me._regenerationGroupBox.Controls.Add(Me._flowRateLabel)
        Me._regenerationGroupBox.Controls.Add(Me._extraWashTextBox)
        Me._regenerationGroupBox.Controls.Add(Me._regenerationSolutionTextBox)
        Me._regenerationGroupBox.Controls.Add(Me._extraWashCheckBox)
        Me._regenerationGroupBox.Controls.Add(Me._stabilizationPeriodUnitLabel)
        Me._regenerationGroupBox.Controls.Add(Me._stabilizationAfterTextBox)
        Me._regenerationGroupBox.Controls.Add(Me._stabilizationAfterCheckBox)
        Me._regenerationGroupBox.Controls.Add(Me._highViscosityCheckBox)
        Me._regenerationGroupBox.Controls.Add(Me._contactTimeUnitLabel)
        Me._regenerationGroupBox.Controls.Add(Me._contactTimeTextBox)
        Me._regenerationGroupBox.Controls.Add(Me._contacTimeLabel)
        Me._regenerationGroupBox.Controls.Add(Me._regenerationSolutionLabel)
        Me._regenerationGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._regenerationGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._regenerationGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._regenerationGroupBox.Name = "_regenerationGroupBox"
        Me._regenerationGroupBox.Size = New System.Drawing.Size(568, 376)
        Me._regenerationGroupBox.TabIndex = 0
        Me._regenerationGroupBox.TabStop = False
        Me._regenerationGroupBox.Text = "Regeneration Inject"
        '
        '_variablesTabControl
        '
        Me._variablesTabControl.Controls.Add(Me._methodVariablesTab)
        Me._variablesTabControl.Dock = System.Windows.Forms.DockStyle.Right
        Me._variablesTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._variablesTabControl.Location = New System.Drawing.Point(357, 17)
        Me._variablesTabControl.Name = "_variablesTabControl"
        Me._variablesTabControl.SelectedIndex = 0
        Me._variablesTabControl.Size = New System.Drawing.Size(208, 356)
        Me._variablesTabControl.TabIndex = 22
        '
        '_methodVariablesTab
        '
        Me._methodVariablesTab.Controls.Add(Me._commandsVariableList)
        Me._methodVariablesTab.Location = New System.Drawing.Point(4, 22)
        Me._methodVariablesTab.Name = "_methodVariablesTab"
        Me._methodVariablesTab.Size = New System.Drawing.Size(200, 330)
        Me._methodVariablesTab.TabIndex = 0
        Me._methodVariablesTab.Text = "Method Variables"
        '
        '_commandsVariableList
        '
        Me._commandsVariableList.Dock = System.Windows.Forms.DockStyle.Fill
        Me._commandsVariableList.Location = New System.Drawing.Point(0, 0)
        Me._commandsVariableList.Name = "_commandsVariableList"
        Me._commandsVariableList.Size = New System.Drawing.Size(200, 330)
        Me._commandsVariableList.TabIndex = 0
        '
        '_flowRateUnitLabel
        '
        Me._flowRateUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateUnitLabel.Location = New System.Drawing.Point(160, 84)
        Me._flowRateUnitLabel.Name = "_flowRateUnitLabel"
        Me._flowRateUnitLabel.Size = New System.Drawing.Size(56, 16)
        Me._flowRateUnitLabel.TabIndex = 8
        Me._flowRateUnitLabel.Text = "(µl/min)"
        '
        '_flowPathComboBox
        '
        Me._flowPathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowPathComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathComboBox.Location = New System.Drawing.Point(128, 110)
        Me._flowPathComboBox.Name = "_flowPathComboBox"
        Me._flowPathComboBox.Size = New System.Drawing.Size(72, 21)
        Me._flowPathComboBox.TabIndex = 11
        '
        '_predipCheckBox
        '
        Me._predipCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._predipCheckBox.Location = New System.Drawing.Point(12, 143)
        Me._predipCheckBox.Name = "_predipCheckBox"
        Me._predipCheckBox.Size = New System.Drawing.Size(104, 24)
        Me._predipCheckBox.TabIndex = 13
        Me._predipCheckBox.Text = "&Predip "
        '
        '_stabilizationPeriodVariableLabel
        '
        Me._stabilizationPeriodVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodVariableLabel.Location = New System.Drawing.Point(232, 272)
        Me._stabilizationPeriodVariableLabel.Name = "_stabilizationPeriodVariableLabel"
        Me._stabilizationPeriodVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._stabilizationPeriodVariableLabel.TabIndex = 21
        Me._stabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_extraWashVariableLabel
        '
        Me._extraWashVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashVariableLabel.Location = New System.Drawing.Point(296, 224)
        Me._extraWashVariableLabel.Name = "_extraWashVariableLabel"
        Me._extraWashVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._extraWashVariableLabel.TabIndex = 20
        Me._extraWashVariableLabel.Text = "Is variable"
        '
        '_flowRateVariableLabel
        '
        Me._flowRateVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateVariableLabel.Location = New System.Drawing.Point(232, 104)
        Me._flowRateVariableLabel.Name = "_flowRateVariableLabel"
        Me._flowRateVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._flowRateVariableLabel.TabIndex = 12
        Me._flowRateVariableLabel.Text = "Is variable"
        '
        '_contactTimeVariableLabel
        '
        Me._contactTimeVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeVariableLabel.Location = New System.Drawing.Point(240, 72)
        Me._contactTimeVariableLabel.Name = "_contactTimeVariableLabel"
        Me._contactTimeVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._contactTimeVariableLabel.TabIndex = 9
        Me._contactTimeVariableLabel.Text = "Is variable"
        '
        '_solutionVariableLabel
        '
        Me._solutionVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionVariableLabel.Location = New System.Drawing.Point(176, 32)
        Me._solutionVariableLabel.Name = "_solutionVariableLabel"
        Me._solutionVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._solutionVariableLabel.TabIndex = 2
        Me._solutionVariableLabel.Text = "Is variable"
        '
        '_flowPathLabel
        '
        Me._flowPathLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathLabel.Location = New System.Drawing.Point(12, 114)
        Me._flowPathLabel.Name = "_flowPathLabel"
        Me._flowPathLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._flowPathLabel.Size = New System.Drawing.Size(117, 23)
        Me._flowPathLabel.TabIndex = 10
        Me._flowPathLabel.Text = "&Flow path:"
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateTextBox.Location = New System.Drawing.Point(128, 80)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(30, 20)
        Me._flowRateTextBox.TabIndex = 7
        '
        '_flowRateLabel
        '
        Me._flowRateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateLabel.Location = New System.Drawing.Point(12, 84)
        Me._flowRateLabel.Name = "_flowRateLabel"
        Me._flowRateLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._flowRateLabel.Size = New System.Drawing.Size(117, 23)
        Me._flowRateLabel.TabIndex = 6
        Me._flowRateLabel.Text = "Flow &rate:"
        '
        '_extraWashTextBox
        '
        Me._extraWashTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashTextBox.Location = New System.Drawing.Point(200, 204)
        Me._extraWashTextBox.MaxLength = 20
        Me._extraWashTextBox.Name = "_extraWashTextBox"
        Me._extraWashTextBox.Size = New System.Drawing.Size(136, 20)
        Me._extraWashTextBox.TabIndex = 16
        '
        '_regenerationSolutionTextBox
        '
        Me._regenerationSolutionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._regenerationSolutionTextBox.Location = New System.Drawing.Point(128, 20)
        Me._regenerationSolutionTextBox.MaxLength = 20
        Me._regenerationSolutionTextBox.Name = "_regenerationSolutionTextBox"
        Me._regenerationSolutionTextBox.Size = New System.Drawing.Size(200, 20)
        Me._regenerationSolutionTextBox.TabIndex = 1
        '
        '_extraWashCheckBox
        '
        Me._extraWashCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._extraWashCheckBox.Location = New System.Drawing.Point(12, 204)
        Me._extraWashCheckBox.Name = "_extraWashCheckBox"
        Me._extraWashCheckBox.Size = New System.Drawing.Size(192, 20)
        Me._extraWashCheckBox.TabIndex = 15
        Me._extraWashCheckBox.Text = "E&xtra wash after injection with: "
        '
        '_stabilizationPeriodUnitLabel
        '
        Me._stabilizationPeriodUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationPeriodUnitLabel.Location = New System.Drawing.Point(242, 237)
        Me._stabilizationPeriodUnitLabel.Name = "_stabilizationPeriodUnitLabel"
        Me._stabilizationPeriodUnitLabel.Size = New System.Drawing.Size(24, 19)
        Me._stabilizationPeriodUnitLabel.TabIndex = 19
        Me._stabilizationPeriodUnitLabel.Text = "(s)"
        Me._stabilizationPeriodUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_stabilizationAfterTextBox
        '
        Me._stabilizationAfterTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationAfterTextBox.Location = New System.Drawing.Point(200, 233)
        Me._stabilizationAfterTextBox.Name = "_stabilizationAfterTextBox"
        Me._stabilizationAfterTextBox.Size = New System.Drawing.Size(40, 20)
        Me._stabilizationAfterTextBox.TabIndex = 18
        '
        '_stabilizationAfterCheckBox
        '
        Me._stabilizationAfterCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stabilizationAfterCheckBox.Location = New System.Drawing.Point(12, 233)
        Me._stabilizationAfterCheckBox.Name = "_stabilizationAfterCheckBox"
        Me._stabilizationAfterCheckBox.Size = New System.Drawing.Size(208, 23)
        Me._stabilizationAfterCheckBox.TabIndex = 17
        Me._stabilizationAfterCheckBox.Text = "Stabili&zation period:"
        '
        '_highViscosityCheckBox
        '
        Me._highViscosityCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._highViscosityCheckBox.Location = New System.Drawing.Point(12, 175)
        Me._highViscosityCheckBox.Name = "_highViscosityCheckBox"
        Me._highViscosityCheckBox.Size = New System.Drawing.Size(200, 24)
        Me._highViscosityCheckBox.TabIndex = 14
        Me._highViscosityCheckBox.Text = "High &viscosity solution"
        '
        '_contactTimeUnitLabel
        '
        Me._contactTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeUnitLabel.Location = New System.Drawing.Point(170, 54)
        Me._contactTimeUnitLabel.Name = "_contactTimeUnitLabel"
        Me._contactTimeUnitLabel.Size = New System.Drawing.Size(24, 23)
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
        '_contacTimeLabel
        '
        Me._contacTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contacTimeLabel.Location = New System.Drawing.Point(12, 54)
        Me._contacTimeLabel.Name = "_contacTimeLabel"
        Me._contacTimeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._contacTimeLabel.Size = New System.Drawing.Size(117, 23)
        Me._contacTimeLabel.TabIndex = 3
        Me._contacTimeLabel.Text = "Contact &time:"
        '
        '_regenerationSolutionLabel
        '
        Me._regenerationSolutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._regenerationSolutionLabel.Location = New System.Drawing.Point(12, 24)
        Me._regenerationSolutionLabel.Name = "_regenerationSolutionLabel"
        Me._regenerationSolutionLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._regenerationSolutionLabel.Size = New System.Drawing.Size(117, 23)
        Me._regenerationSolutionLabel.TabIndex = 0
        Me._regenerationSolutionLabel.Text = "Regeneration s&olution:"
        '
        'RegenerationControl
        '
        Me.Controls.Add(Me._regenerationGroupBox)
        Me.Name = "RegenerationControl"
        Me.Size = New System.Drawing.Size(584, 392)
        Me._regenerationGroupBox.ResumeLayout(False)
        Me._regenerationGroupBox.PerformLayout()
        Me._variablesTabControl.ResumeLayout(False)
        Me._methodVariablesTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
