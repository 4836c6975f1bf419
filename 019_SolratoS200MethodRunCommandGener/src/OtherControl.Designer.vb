Partial Class OtherControl
    Inherits System.Windows.Forms.UserControl

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        _otherReference = Nothing
        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Containers : Groups controls
    Private WithEvents _otherGroupBox As System.Windows.Forms.GroupBox


    Friend WithEvents _stabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _dissociationTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateVariableLabel As System.Windows.Forms.Label
    Private WithEvents _solutionVariableLabel As System.Windows.Forms.Label
    Friend WithEvents _mixWithFractionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _solutionNameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _solutionLabel As System.Windows.Forms.Label
    Private WithEvents _predipCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _stabilizationPeriodUnitLabel As System.Windows.Forms.Label
    Private WithEvents _dissociationTimeUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _contactTimeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _dissociationTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _dissociationTimeLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _contactTimeLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateUnitLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateLabel As System.Windows.Forms.Label
    Private WithEvents _purposeComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _purposeLabel As System.Windows.Forms.Label
    Private WithEvents _solution2Label As System.Windows.Forms.Label
    Private WithEvents _solution2TextBox As System.Windows.Forms.TextBox
    Private WithEvents _solution2VariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTime2Label As System.Windows.Forms.Label
    Private WithEvents _contactTime2TextBox As System.Windows.Forms.TextBox
    Private WithEvents _contactTime2VariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTime2UnitLabel As System.Windows.Forms.Label
    Private WithEvents _predip2CheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _extraWashVariableLabel As System.Windows.Forms.Label
    Private WithEvents _mixPanel As System.Windows.Forms.Panel
    Private WithEvents _mixWithFractionUnitLabel As System.Windows.Forms.Label
    Private WithEvents _fractionLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithSolution As System.Windows.Forms.Label
    Private WithEvents _mixWithFractionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixWithSolutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithSolutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Private WithEvents _extraWashTextBox As System.Windows.Forms.TextBox
    Private WithEvents _extraWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _stabilizationAfterTextBox As System.Windows.Forms.TextBox
    Private WithEvents _stabilizationAfterCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _mixWithStabilizationPeriodCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _mixWithStabilizationPeriodTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixWithStabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithStabilizationPeriodUnitLabel As System.Windows.Forms.Label
    Private WithEvents _variablesTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _methodVariablesTab As System.Windows.Forms.TabPage
    Friend WithEvents _evaluationVariablesTab As System.Windows.Forms.TabPage
    Private WithEvents _commandsVariableList As Solrato.MethodRun.Designer.CommandsVariableList
    Private WithEvents MyUserDefinedColumnsControl As Solrato.MethodRun.Designer.UserDefinedColumnsControl
    Friend WithEvents _washAndStabilizationControlsPanel As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._otherGroupBox = New System.Windows.Forms.GroupBox
        Me._variablesTabControl = New System.Windows.Forms.TabControl
        Me._methodVariablesTab = New System.Windows.Forms.TabPage
        Me._commandsVariableList = New Solrato.MethodRun.Designer.CommandsVariableList
        Me._evaluationVariablesTab = New System.Windows.Forms.TabPage
        Me.MyUserDefinedColumnsControl = New Solrato.MethodRun.Designer.UserDefinedColumnsControl
        Me._predip2CheckBox = New System.Windows.Forms.CheckBox
        Me._contactTime2UnitLabel = New System.Windows.Forms.Label
        Me._contactTime2VariableLabel = New System.Windows.Forms.Label
        Me._contactTime2TextBox = New System.Windows.Forms.TextBox
        Me._contactTime2Label = New System.Windows.Forms.Label
        Me._solution2VariableLabel = New System.Windows.Forms.Label
        Me._solution2TextBox = New System.Windows.Forms.TextBox
        Me._solution2Label = New System.Windows.Forms.Label
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox
        Me._dissociationTimeVariableLabel = New System.Windows.Forms.Label
        Me._contactTimeVariableLabel = New System.Windows.Forms.Label
        Me._flowRateVariableLabel = New System.Windows.Forms.Label
        Me._solutionVariableLabel = New System.Windows.Forms.Label
        Me._mixPanel = New System.Windows.Forms.Panel
        Me._mixWithStabilizationPeriodUnitLabel = New System.Windows.Forms.Label
        Me._mixWithStabilizationPeriodVariableLabel = New System.Windows.Forms.Label
        Me._mixWithStabilizationPeriodTextBox = New System.Windows.Forms.TextBox
        Me._mixWithStabilizationPeriodCheckBox = New System.Windows.Forms.CheckBox
        Me._mixWithFractionUnitLabel = New System.Windows.Forms.Label
        Me._fractionLabel = New System.Windows.Forms.Label
        Me._mixWithSolution = New System.Windows.Forms.Label
        Me._mixWithFractionTextBox = New System.Windows.Forms.TextBox
        Me._mixWithSolutionVariableLabel = New System.Windows.Forms.Label
        Me._mixWithSolutionTextBox = New System.Windows.Forms.TextBox
        Me._mixWithFractionVariableLabel = New System.Windows.Forms.Label
        Me._mixCheckBox = New System.Windows.Forms.CheckBox
        Me._solutionNameTextBox = New System.Windows.Forms.TextBox
        Me._solutionLabel = New System.Windows.Forms.Label
        Me._predipCheckBox = New System.Windows.Forms.CheckBox
        Me._flowPathLabel = New System.Windows.Forms.Label
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me._dissociationTimeUnitLabel = New System.Windows.Forms.Label
        Me._contactTimeUnitLabel = New System.Windows.Forms.Label
        Me._dissociationTimeTextBox = New System.Windows.Forms.TextBox
        Me._dissociationTimeLabel = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me._contactTimeLabel = New System.Windows.Forms.Label
        Me._flowRateUnitLabel = New System.Windows.Forms.Label
        Me._flowRateLabel = New System.Windows.Forms.Label
        Me._purposeComboBox = New System.Windows.Forms.ComboBox
        Me._purposeLabel = New System.Windows.Forms.Label
        Me._washAndStabilizationControlsPanel = New System.Windows.Forms.Panel
        Me._extraWashCheckBox = New System.Windows.Forms.CheckBox
        Me._stabilizationAfterCheckBox = New System.Windows.Forms.CheckBox
        Me._extraWashTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationAfterTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationPeriodUnitLabel = New System.Windows.Forms.Label
        Me._stabilizationPeriodVariableLabel = New System.Windows.Forms.Label
        Me._extraWashVariableLabel = New System.Windows.Forms.Label
        Me._otherGroupBox.SuspendLayout()
        Me._variablesTabControl.SuspendLayout()
        Me._methodVariablesTab.SuspendLayout()
        Me._evaluationVariablesTab.SuspendLayout()
        Me._mixPanel.SuspendLayout()
        Me._washAndStabilizationControlsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_otherGroupBox
        '
        Me._otherGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._otherGroupBox.Controls.Add(Me._variablesTabControl)
        Me._otherGroupBox.Controls.Add(Me._predip2CheckBox)
        Me._otherGroupBox.Controls.Add(Me._contactTime2UnitLabel)
        Me._otherGroupBox.Controls.Add(Me._contactTime2VariableLabel)
        Me._otherGroupBox.Controls.Add(Me._contactTime2TextBox)
        Me._otherGroupBox.Controls.Add(Me._contactTime2Label)
        Me._otherGroupBox.Controls.Add(Me._solution2VariableLabel)
        Me._otherGroupBox.Controls.Add(Me._solution2TextBox)
        Me._otherGroupBox.Controls.Add(Me._solution2Label)
        Me._otherGroupBox.Controls.Add(Me._flowPathComboBox)
        Me._otherGroupBox.Controls.Add(Me._dissociationTimeVariableLabel)
        Me._otherGroupBox.Controls.Add(Me._contactTimeVariableLabel)
        Me._otherGroupBox.Controls.Add(Me._flowRateVariableLabel)
        Me._otherGroupBox.Controls.Add(Me._solutionVariableLabel)
        Me._otherGroupBox.Controls.Add(Me._mixPanel)
        Me._otherGroupBox.Controls.Add(Me._mixCheckBox)
        Me._otherGroupBox.Controls.Add(Me._solutionNameTextBox)
        Me._otherGroupBox.Controls.Add(Me._solutionLabel)
        Me._otherGroupBox.Controls.Add(Me._predipCheckBox)
        Me._otherGroupBox.Controls.Add(Me._flowPathLabel)
        Me._otherGroupBox.Controls.Add(Me._flowRateTextBox)
        Me._otherGroupBox.Controls.Add(Me._dissociationTimeUnitLabel)
        Me._otherGroupBox.Controls.Add(Me._contactTimeUnitLabel)
        Me._otherGroupBox.Controls.Add(Me._dissociationTimeTextBox)
        Me._otherGroupBox.Controls.Add(Me._dissociationTimeLabel)
        Me._otherGroupBox.Controls.Add(Me._contactTimeTextBox)
        Me._otherGroupBox.Controls.Add(Me._contactTimeLabel)
        Me._otherGroupBox.Controls.Add(Me._flowRateUnitLabel)
        Me._otherGroupBox.Controls.Add(Me._flowRateLabel)
        Me._otherGroupBox.Controls.Add(Me._purposeComboBox)
        Me._otherGroupBox.Controls.Add(Me._purposeLabel)
        Me._otherGroupBox.Controls.Add(Me._washAndStabilizationControlsPanel)
        Me._otherGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._otherGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._otherGroupBox.Name = "_otherGroupBox"
        Me._otherGroupBox.Size = New System.Drawing.Size(568, 376)
        Me._otherGroupBox.TabIndex = 0
        Me._otherGroupBox.TabStop = False
        Me._otherGroupBox.Text = "General"
        '
        '_variablesTabControl
        '
        Me._variablesTabControl.Controls.Add(Me._methodVariablesTab)
        Me._variablesTabControl.Controls.Add(Me._evaluationVariablesTab)
        Me._variablesTabControl.Dock = System.Windows.Forms.DockStyle.Right
        Me._variablesTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._variablesTabControl.Location = New System.Drawing.Point(357, 17)
        Me._variablesTabControl.Name = "_variablesTabControl"
        Me._variablesTabControl.SelectedIndex = 0
        Me._variablesTabControl.Size = New System.Drawing.Size(208, 356)
        Me._variablesTabControl.TabIndex = 41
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
        '_evaluationVariablesTab
        '
        Me._evaluationVariablesTab.Controls.Add(Me.MyUserDefinedColumnsControl)
        Me._evaluationVariablesTab.Location = New System.Drawing.Point(4, 22)
        Me._evaluationVariablesTab.Name = "_evaluationVariablesTab"
        Me._evaluationVariablesTab.Size = New System.Drawing.Size(200, 330)
        Me._evaluationVariablesTab.TabIndex = 1
        Me._evaluationVariablesTab.Text = "Evaluation Variables"
        Me._evaluationVariablesTab.Visible = False
        '
        'MyUserDefinedColumnsControl
        '
        Me.MyUserDefinedColumnsControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyUserDefinedColumnsControl.Location = New System.Drawing.Point(0, 0)
        Me.MyUserDefinedColumnsControl.Name = "MyUserDefinedColumnsControl"
        Me.MyUserDefinedColumnsControl.PredefinedVariabesEnabled = False
        Me.MyUserDefinedColumnsControl.ShowPredefined = False
        Me.MyUserDefinedColumnsControl.Size = New System.Drawing.Size(200, 330)
        Me.MyUserDefinedColumnsControl.TabIndex = 0
        '
        '_predip2CheckBox
        '
        Me._predip2CheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._predip2CheckBox.Location = New System.Drawing.Point(96, 200)
        Me._predip2CheckBox.Name = "_predip2CheckBox"
        Me._predip2CheckBox.Size = New System.Drawing.Size(96, 24)
        Me._predip2CheckBox.TabIndex = 31
        Me._predip2CheckBox.Text = "Predip &2"
        Me._predip2CheckBox.Visible = False
        '
        '_contactTime2UnitLabel
        '
        Me._contactTime2UnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTime2UnitLabel.Location = New System.Drawing.Point(330, 82)
        Me._contactTime2UnitLabel.Name = "_contactTime2UnitLabel"
        Me._contactTime2UnitLabel.Size = New System.Drawing.Size(24, 23)
        Me._contactTime2UnitLabel.TabIndex = 14
        Me._contactTime2UnitLabel.Text = "(s)"
        Me._contactTime2UnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._contactTime2UnitLabel.Visible = False
        '
        '_contactTime2VariableLabel
        '
        Me._contactTime2VariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTime2VariableLabel.Location = New System.Drawing.Point(280, 96)
        Me._contactTime2VariableLabel.Name = "_contactTime2VariableLabel"
        Me._contactTime2VariableLabel.Size = New System.Drawing.Size(56, 23)
        Me._contactTime2VariableLabel.TabIndex = 15
        Me._contactTime2VariableLabel.Text = "Is variable"
        Me._contactTime2VariableLabel.Visible = False
        '
        '_contactTime2TextBox
        '
        Me._contactTime2TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTime2TextBox.Location = New System.Drawing.Point(288, 80)
        Me._contactTime2TextBox.Name = "_contactTime2TextBox"
        Me._contactTime2TextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTime2TextBox.TabIndex = 13
        Me._contactTime2TextBox.Visible = False
        '
        '_contactTime2Label
        '
        Me._contactTime2Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTime2Label.Location = New System.Drawing.Point(240, 80)
        Me._contactTime2Label.Name = "_contactTime2Label"
        Me._contactTime2Label.Size = New System.Drawing.Size(48, 32)
        Me._contactTime2Label.TabIndex = 12
        Me._contactTime2Label.Text = "Contact t&ime 2:"
        Me._contactTime2Label.Visible = False
        '
        '_solution2VariableLabel
        '
        Me._solution2VariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solution2VariableLabel.Location = New System.Drawing.Point(144, 80)
        Me._solution2VariableLabel.Name = "_solution2VariableLabel"
        Me._solution2VariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._solution2VariableLabel.TabIndex = 11
        Me._solution2VariableLabel.Text = "Is variable"
        Me._solution2VariableLabel.Visible = False
        '
        '_solution2TextBox
        '
        Me._solution2TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solution2TextBox.Location = New System.Drawing.Point(72, 80)
        Me._solution2TextBox.MaxLength = 20
        Me._solution2TextBox.Name = "_solution2TextBox"
        Me._solution2TextBox.Size = New System.Drawing.Size(152, 20)
        Me._solution2TextBox.TabIndex = 10
        Me._solution2TextBox.Visible = False
        '
        '_solution2Label
        '
        Me._solution2Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solution2Label.Location = New System.Drawing.Point(8, 84)
        Me._solution2Label.Name = "_solution2Label"
        Me._solution2Label.Size = New System.Drawing.Size(64, 23)
        Me._solution2Label.TabIndex = 9
        Me._solution2Label.Text = "Sol&ution 2:"
        Me._solution2Label.Visible = False
        '
        '_flowPathComboBox
        '
        Me._flowPathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowPathComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathComboBox.Location = New System.Drawing.Point(72, 176)
        Me._flowPathComboBox.Name = "_flowPathComboBox"
        Me._flowPathComboBox.Size = New System.Drawing.Size(72, 21)
        Me._flowPathComboBox.TabIndex = 29
        '
        '_dissociationTimeVariableLabel
        '
        Me._dissociationTimeVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._dissociationTimeVariableLabel.Location = New System.Drawing.Point(152, 112)
        Me._dissociationTimeVariableLabel.Name = "_dissociationTimeVariableLabel"
        Me._dissociationTimeVariableLabel.Size = New System.Drawing.Size(56, 23)
        Me._dissociationTimeVariableLabel.TabIndex = 19
        Me._dissociationTimeVariableLabel.Text = "Is variable"
        '
        '_contactTimeVariableLabel
        '
        Me._contactTimeVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeVariableLabel.Location = New System.Drawing.Point(288, 40)
        Me._contactTimeVariableLabel.Name = "_contactTimeVariableLabel"
        Me._contactTimeVariableLabel.Size = New System.Drawing.Size(64, 16)
        Me._contactTimeVariableLabel.TabIndex = 8
        Me._contactTimeVariableLabel.Text = "Is variable"
        '
        '_flowRateVariableLabel
        '
        Me._flowRateVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateVariableLabel.Location = New System.Drawing.Point(152, 144)
        Me._flowRateVariableLabel.Name = "_flowRateVariableLabel"
        Me._flowRateVariableLabel.Size = New System.Drawing.Size(56, 23)
        Me._flowRateVariableLabel.TabIndex = 27
        Me._flowRateVariableLabel.Text = "Is variable"
        '
        '_solutionVariableLabel
        '
        Me._solutionVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionVariableLabel.Location = New System.Drawing.Point(88, 48)
        Me._solutionVariableLabel.Name = "_solutionVariableLabel"
        Me._solutionVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._solutionVariableLabel.TabIndex = 4
        Me._solutionVariableLabel.Text = "Is variable"
        '
        '_mixPanel
        '
        Me._mixPanel.Controls.Add(Me._mixWithStabilizationPeriodUnitLabel)
        Me._mixPanel.Controls.Add(Me._mixWithStabilizationPeriodVariableLabel)
        Me._mixPanel.Controls.Add(Me._mixWithStabilizationPeriodTextBox)
        Me._mixPanel.Controls.Add(Me._mixWithStabilizationPeriodCheckBox)
        Me._mixPanel.Controls.Add(Me._mixWithFractionUnitLabel)
        Me._mixPanel.Controls.Add(Me._fractionLabel)
        Me._mixPanel.Controls.Add(Me._mixWithSolution)
        Me._mixPanel.Controls.Add(Me._mixWithFractionTextBox)
        Me._mixPanel.Controls.Add(Me._mixWithSolutionVariableLabel)
        Me._mixPanel.Controls.Add(Me._mixWithSolutionTextBox)
        Me._mixPanel.Controls.Add(Me._mixWithFractionVariableLabel)
        Me._mixPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._mixPanel.Location = New System.Drawing.Point(48, 223)
        Me._mixPanel.Name = "_mixPanel"
        Me._mixPanel.Size = New System.Drawing.Size(304, 80)
        Me._mixPanel.TabIndex = 33
        '
        '_mixWithStabilizationPeriodUnitLabel
        '
        Me._mixWithStabilizationPeriodUnitLabel.Location = New System.Drawing.Point(224, 60)
        Me._mixWithStabilizationPeriodUnitLabel.Name = "_mixWithStabilizationPeriodUnitLabel"
        Me._mixWithStabilizationPeriodUnitLabel.Size = New System.Drawing.Size(43, 15)
        Me._mixWithStabilizationPeriodUnitLabel.TabIndex = 10
        Me._mixWithStabilizationPeriodUnitLabel.Text = "(s)"
        '
        '_mixWithStabilizationPeriodVariableLabel
        '
        Me._mixWithStabilizationPeriodVariableLabel.Location = New System.Drawing.Point(218, 21)
        Me._mixWithStabilizationPeriodVariableLabel.Name = "_mixWithStabilizationPeriodVariableLabel"
        Me._mixWithStabilizationPeriodVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._mixWithStabilizationPeriodVariableLabel.TabIndex = 3
        Me._mixWithStabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_mixWithStabilizationPeriodTextBox
        '
        Me._mixWithStabilizationPeriodTextBox.Location = New System.Drawing.Point(182, 56)
        Me._mixWithStabilizationPeriodTextBox.Name = "_mixWithStabilizationPeriodTextBox"
        Me._mixWithStabilizationPeriodTextBox.Size = New System.Drawing.Size(40, 20)
        Me._mixWithStabilizationPeriodTextBox.TabIndex = 9
        '
        '_mixWithStabilizationPeriodCheckBox
        '
        Me._mixWithStabilizationPeriodCheckBox.Location = New System.Drawing.Point(11, 56)
        Me._mixWithStabilizationPeriodCheckBox.Name = "_mixWithStabilizationPeriodCheckBox"
        Me._mixWithStabilizationPeriodCheckBox.Size = New System.Drawing.Size(173, 18)
        Me._mixWithStabilizationPeriodCheckBox.TabIndex = 8
        Me._mixWithStabilizationPeriodCheckBox.Text = "Sta&bilization period after mix:"
        '
        '_mixWithFractionUnitLabel
        '
        Me._mixWithFractionUnitLabel.Location = New System.Drawing.Point(96, 36)
        Me._mixWithFractionUnitLabel.Name = "_mixWithFractionUnitLabel"
        Me._mixWithFractionUnitLabel.Size = New System.Drawing.Size(98, 23)
        Me._mixWithFractionUnitLabel.TabIndex = 7
        Me._mixWithFractionUnitLabel.Text = "(%) of mix solution"
        '
        '_fractionLabel
        '
        Me._fractionLabel.Location = New System.Drawing.Point(9, 36)
        Me._fractionLabel.Name = "_fractionLabel"
        Me._fractionLabel.Size = New System.Drawing.Size(48, 23)
        Me._fractionLabel.TabIndex = 4
        Me._fractionLabel.Text = "Fra&ction:"
        '
        '_mixWithSolution
        '
        Me._mixWithSolution.Location = New System.Drawing.Point(7, 10)
        Me._mixWithSolution.Name = "_mixWithSolution"
        Me._mixWithSolution.Size = New System.Drawing.Size(33, 23)
        Me._mixWithSolution.TabIndex = 0
        Me._mixWithSolution.Text = "&with:"
        '
        '_mixWithFractionTextBox
        '
        Me._mixWithFractionTextBox.Location = New System.Drawing.Point(62, 32)
        Me._mixWithFractionTextBox.Name = "_mixWithFractionTextBox"
        Me._mixWithFractionTextBox.Size = New System.Drawing.Size(28, 20)
        Me._mixWithFractionTextBox.TabIndex = 5
        '
        '_mixWithSolutionVariableLabel
        '
        Me._mixWithSolutionVariableLabel.Location = New System.Drawing.Point(53, 3)
        Me._mixWithSolutionVariableLabel.Name = "_mixWithSolutionVariableLabel"
        Me._mixWithSolutionVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._mixWithSolutionVariableLabel.TabIndex = 2
        Me._mixWithSolutionVariableLabel.Text = "Is variable"
        '
        '_mixWithSolutionTextBox
        '
        Me._mixWithSolutionTextBox.Location = New System.Drawing.Point(44, 6)
        Me._mixWithSolutionTextBox.MaxLength = 20
        Me._mixWithSolutionTextBox.Name = "_mixWithSolutionTextBox"
        Me._mixWithSolutionTextBox.Size = New System.Drawing.Size(152, 20)
        Me._mixWithSolutionTextBox.TabIndex = 1
        '
        '_mixWithFractionVariableLabel
        '
        Me._mixWithFractionVariableLabel.Location = New System.Drawing.Point(66, 33)
        Me._mixWithFractionVariableLabel.Name = "_mixWithFractionVariableLabel"
        Me._mixWithFractionVariableLabel.Size = New System.Drawing.Size(104, 23)
        Me._mixWithFractionVariableLabel.TabIndex = 6
        Me._mixWithFractionVariableLabel.Text = "Is variable"
        '
        '_mixCheckBox
        '
        Me._mixCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._mixCheckBox.Location = New System.Drawing.Point(8, 229)
        Me._mixCheckBox.Name = "_mixCheckBox"
        Me._mixCheckBox.Size = New System.Drawing.Size(56, 24)
        Me._mixCheckBox.TabIndex = 32
        Me._mixCheckBox.Text = "&Mix"
        '
        '_solutionNameTextBox
        '
        Me._solutionNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionNameTextBox.Location = New System.Drawing.Point(72, 48)
        Me._solutionNameTextBox.MaxLength = 20
        Me._solutionNameTextBox.Name = "_solutionNameTextBox"
        Me._solutionNameTextBox.Size = New System.Drawing.Size(152, 20)
        Me._solutionNameTextBox.TabIndex = 3
        '
        '_solutionLabel
        '
        Me._solutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionLabel.Location = New System.Drawing.Point(8, 52)
        Me._solutionLabel.Name = "_solutionLabel"
        Me._solutionLabel.Size = New System.Drawing.Size(64, 23)
        Me._solutionLabel.TabIndex = 2
        Me._solutionLabel.Text = "S&olution:"
        '
        '_predipCheckBox
        '
        Me._predipCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._predipCheckBox.Location = New System.Drawing.Point(8, 200)
        Me._predipCheckBox.Name = "_predipCheckBox"
        Me._predipCheckBox.Size = New System.Drawing.Size(80, 24)
        Me._predipCheckBox.TabIndex = 30
        Me._predipCheckBox.Text = "Predip"
        '
        '_flowPathLabel
        '
        Me._flowPathLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathLabel.Location = New System.Drawing.Point(8, 180)
        Me._flowPathLabel.Name = "_flowPathLabel"
        Me._flowPathLabel.Size = New System.Drawing.Size(72, 23)
        Me._flowPathLabel.TabIndex = 28
        Me._flowPathLabel.Text = "&Flow path:"
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateTextBox.Location = New System.Drawing.Point(72, 144)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(30, 20)
        Me._flowRateTextBox.TabIndex = 25
        '
        '_dissociationTimeUnitLabel
        '
        Me._dissociationTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._dissociationTimeUnitLabel.Location = New System.Drawing.Point(114, 114)
        Me._dissociationTimeUnitLabel.Name = "_dissociationTimeUnitLabel"
        Me._dissociationTimeUnitLabel.Size = New System.Drawing.Size(24, 23)
        Me._dissociationTimeUnitLabel.TabIndex = 18
        Me._dissociationTimeUnitLabel.Text = "(s)"
        Me._dissociationTimeUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_contactTimeUnitLabel
        '
        Me._contactTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeUnitLabel.Location = New System.Drawing.Point(330, 50)
        Me._contactTimeUnitLabel.Name = "_contactTimeUnitLabel"
        Me._contactTimeUnitLabel.Size = New System.Drawing.Size(24, 23)
        Me._contactTimeUnitLabel.TabIndex = 7
        Me._contactTimeUnitLabel.Text = "(s)"
        Me._contactTimeUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_dissociationTimeTextBox
        '
        Me._dissociationTimeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._dissociationTimeTextBox.Location = New System.Drawing.Point(72, 113)
        Me._dissociationTimeTextBox.Name = "_dissociationTimeTextBox"
        Me._dissociationTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._dissociationTimeTextBox.TabIndex = 17
        '
        '_dissociationTimeLabel
        '
        Me._dissociationTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._dissociationTimeLabel.Location = New System.Drawing.Point(8, 108)
        Me._dissociationTimeLabel.Name = "_dissociationTimeLabel"
        Me._dissociationTimeLabel.Size = New System.Drawing.Size(72, 32)
        Me._dissociationTimeLabel.TabIndex = 16
        Me._dissociationTimeLabel.Text = "&Dissociation time:"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeTextBox.Location = New System.Drawing.Point(288, 48)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTimeTextBox.TabIndex = 6
        '
        '_contactTimeLabel
        '
        Me._contactTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeLabel.Location = New System.Drawing.Point(240, 48)
        Me._contactTimeLabel.Name = "_contactTimeLabel"
        Me._contactTimeLabel.Size = New System.Drawing.Size(48, 32)
        Me._contactTimeLabel.TabIndex = 5
        Me._contactTimeLabel.Text = "Contact &time 1:"
        '
        '_flowRateUnitLabel
        '
        Me._flowRateUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateUnitLabel.Location = New System.Drawing.Point(105, 148)
        Me._flowRateUnitLabel.Name = "_flowRateUnitLabel"
        Me._flowRateUnitLabel.Size = New System.Drawing.Size(64, 24)
        Me._flowRateUnitLabel.TabIndex = 26
        Me._flowRateUnitLabel.Text = "(µl/min)"
        '
        '_flowRateLabel
        '
        Me._flowRateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowRateLabel.Location = New System.Drawing.Point(8, 148)
        Me._flowRateLabel.Name = "_flowRateLabel"
        Me._flowRateLabel.Size = New System.Drawing.Size(72, 23)
        Me._flowRateLabel.TabIndex = 24
        Me._flowRateLabel.Text = "Flow &rate:"
        '
        '_purposeComboBox
        '
        Me._purposeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._purposeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._purposeComboBox.Location = New System.Drawing.Point(72, 16)
        Me._purposeComboBox.Name = "_purposeComboBox"
        Me._purposeComboBox.Size = New System.Drawing.Size(152, 21)
        Me._purposeComboBox.TabIndex = 1
        '
        '_purposeLabel
        '
        Me._purposeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._purposeLabel.Location = New System.Drawing.Point(8, 20)
        Me._purposeLabel.Name = "_purposeLabel"
        Me._purposeLabel.Size = New System.Drawing.Size(64, 23)
        Me._purposeLabel.TabIndex = 0
        Me._purposeLabel.Text = "T&ype:"
        '
        '_washAndStabilizationControlsPanel
        '
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashCheckBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationAfterCheckBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashTextBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationAfterTextBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationPeriodUnitLabel)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationPeriodVariableLabel)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashVariableLabel)
        Me._washAndStabilizationControlsPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._washAndStabilizationControlsPanel.Location = New System.Drawing.Point(0, 302)
        Me._washAndStabilizationControlsPanel.Name = "_washAndStabilizationControlsPanel"
        Me._washAndStabilizationControlsPanel.Size = New System.Drawing.Size(353, 72)
        Me._washAndStabilizationControlsPanel.TabIndex = 42
        '
        '_extraWashCheckBox
        '
        Me._extraWashCheckBox.Location = New System.Drawing.Point(8, 8)
        Me._extraWashCheckBox.Name = "_extraWashCheckBox"
        Me._extraWashCheckBox.Size = New System.Drawing.Size(173, 24)
        Me._extraWashCheckBox.TabIndex = 34
        Me._extraWashCheckBox.Text = "E&xtra wash after injection with:"
        '
        '_stabilizationAfterCheckBox
        '
        Me._stabilizationAfterCheckBox.Location = New System.Drawing.Point(8, 37)
        Me._stabilizationAfterCheckBox.Name = "_stabilizationAfterCheckBox"
        Me._stabilizationAfterCheckBox.Size = New System.Drawing.Size(176, 24)
        Me._stabilizationAfterCheckBox.TabIndex = 37
        Me._stabilizationAfterCheckBox.Text = "Stabili&zation period:"
        '
        '_extraWashTextBox
        '
        Me._extraWashTextBox.Location = New System.Drawing.Point(191, 10)
        Me._extraWashTextBox.MaxLength = 21
        Me._extraWashTextBox.Name = "_extraWashTextBox"
        Me._extraWashTextBox.Size = New System.Drawing.Size(160, 20)
        Me._extraWashTextBox.TabIndex = 35
        '
        '_stabilizationAfterTextBox
        '
        Me._stabilizationAfterTextBox.Location = New System.Drawing.Point(191, 39)
        Me._stabilizationAfterTextBox.Name = "_stabilizationAfterTextBox"
        Me._stabilizationAfterTextBox.Size = New System.Drawing.Size(40, 20)
        Me._stabilizationAfterTextBox.TabIndex = 38
        '
        '_stabilizationPeriodUnitLabel
        '
        Me._stabilizationPeriodUnitLabel.Location = New System.Drawing.Point(233, 41)
        Me._stabilizationPeriodUnitLabel.Name = "_stabilizationPeriodUnitLabel"
        Me._stabilizationPeriodUnitLabel.Size = New System.Drawing.Size(24, 16)
        Me._stabilizationPeriodUnitLabel.TabIndex = 39
        Me._stabilizationPeriodUnitLabel.Text = "(s)"
        Me._stabilizationPeriodUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_stabilizationPeriodVariableLabel
        '
        Me._stabilizationPeriodVariableLabel.Location = New System.Drawing.Point(265, 38)
        Me._stabilizationPeriodVariableLabel.Name = "_stabilizationPeriodVariableLabel"
        Me._stabilizationPeriodVariableLabel.Size = New System.Drawing.Size(96, 23)
        Me._stabilizationPeriodVariableLabel.TabIndex = 40
        Me._stabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_extraWashVariableLabel
        '
        Me._extraWashVariableLabel.Location = New System.Drawing.Point(261, 8)
        Me._extraWashVariableLabel.Name = "_extraWashVariableLabel"
        Me._extraWashVariableLabel.Size = New System.Drawing.Size(100, 23)
        Me._extraWashVariableLabel.TabIndex = 36
        Me._extraWashVariableLabel.Text = "Is variable"
        '
        'OtherControl
        '
        Me.Controls.Add(Me._otherGroupBox)
        Me.Name = "OtherControl"
        Me.Size = New System.Drawing.Size(584, 392)
        Me._otherGroupBox.ResumeLayout(False)
        Me._otherGroupBox.PerformLayout()
        Me._variablesTabControl.ResumeLayout(False)
        Me._methodVariablesTab.ResumeLayout(False)
        Me._evaluationVariablesTab.ResumeLayout(False)
        Me._mixPanel.ResumeLayout(False)
        Me._mixPanel.PerformLayout()
        Me._washAndStabilizationControlsPanel.ResumeLayout(False)
        Me._washAndStabilizationControlsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
