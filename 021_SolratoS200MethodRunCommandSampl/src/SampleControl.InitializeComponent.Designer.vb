Option Strict On

Partial Public Class SampleControl
    Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._sampleGroupBox = New System.Windows.Forms.GroupBox
        Me._flowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel
        Me._numberOfKineticsPanel = New System.Windows.Forms.Panel
        Me._titrationKineticsLabel = New System.Windows.Forms.Label
        Me._numberOfKinjectsComboBox = New System.Windows.Forms.ComboBox
        Me._contactTimePanel = New System.Windows.Forms.Panel
        Me._solutionBMaxContactTimeLabel = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me._contactTimeUnitLabel = New System.Windows.Forms.Label
        Me._contactTimeVariableLabel = New System.Windows.Forms.Label
        Me._dissTimeControlsPanel = New System.Windows.Forms.Panel
        Me._disstimeLabel = New System.Windows.Forms.Label
        Me._dissociationTimeVariableLabel = New System.Windows.Forms.Label
        Me._dissociationTimeTextBox = New System.Windows.Forms.TextBox
        Me._dissociationTimeUnitLabel = New System.Windows.Forms.Label
        Me._solutionAPanel = New System.Windows.Forms.Panel
        Me._maxABAvolumeLabel = New System.Windows.Forms.Label
        Me._solutionAPreSampleContactTimeLabel = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me._solutionASecondContactTimeTextBox = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me._solutionAFirstContactTimeTextBox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me._solutionATextBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me._solutionAVariableLabel = New System.Windows.Forms.Label
        Me._mergedInjectionSolutionsControlsPanel = New System.Windows.Forms.Panel
        Me._waitAfterAcidificationVariableLabel = New System.Windows.Forms.Label
        Me._waitAfterAcidificationUnitLabel = New System.Windows.Forms.Label
        Me._waitAfterAcidificationTimeTextBox = New System.Windows.Forms.TextBox
        Me._waitAfterAcidificationLabel = New System.Windows.Forms.Label
        Me._neutralizationSolutionVariableLabel = New System.Windows.Forms.Label
        Me._acidSolutionVariableLabel = New System.Windows.Forms.Label
        Me._neutralizationSolutionNameTextbox = New System.Windows.Forms.TextBox
        Me._neutralizationSolutionLabel = New System.Windows.Forms.Label
        Me._acidSolutionNameTextbox = New System.Windows.Forms.TextBox
        Me._acidSolutionLabel = New System.Windows.Forms.Label
        Me._flowRateAndFlowPathControlsPanel = New System.Windows.Forms.Panel
        Me._flowRateVariableLabel = New System.Windows.Forms.Label
        Me._flowRateLabel = New System.Windows.Forms.Label
        Me._flowRateUnitLabel = New System.Windows.Forms.Label
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me._flowPathLabel = New System.Windows.Forms.Label
        Me._predipAndMixPanel = New System.Windows.Forms.Panel
        Me._predipCheckBox = New System.Windows.Forms.CheckBox
        Me._mixCheckBox = New System.Windows.Forms.CheckBox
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
        Me._washAndStabilizationControlsPanel = New System.Windows.Forms.Panel
        Me._extraWashCheckBox = New System.Windows.Forms.CheckBox
        Me._stabilizationPeriodUnitLabel = New System.Windows.Forms.Label
        Me._extraWashTextBox = New System.Windows.Forms.TextBox
        Me._stabilizationAfterCheckBox = New System.Windows.Forms.CheckBox
        Me._stabilizationAfterTextBox = New System.Windows.Forms.TextBox
        Me._extraWashVariableLabel = New System.Windows.Forms.Label
        Me._stabilizationPeriodVariableLabel = New System.Windows.Forms.Label
        Me._quickSceenPanel = New System.Windows.Forms.Panel
        Me._adaptiveWashValueVariableLabel = New System.Windows.Forms.Label
        Me._adaptiveWashSolutionVariableLabel = New System.Windows.Forms.Label
        Me._adaptiveWashSolutionTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._adaptiveWashValueUnitLabel = New System.Windows.Forms.Label
        Me._adaptiveWashValueTextBox = New System.Windows.Forms.TextBox
        Me._useAdaptiveWashCheckBox = New System.Windows.Forms.CheckBox
        Me._variablesTabControl = New System.Windows.Forms.TabControl
        Me._methodVariablesTab = New System.Windows.Forms.TabPage
        Me._commandsVariableList = New Solrato.MethodRun.Designer.CommandsVariableList
        Me._evaluationVariablesTab = New System.Windows.Forms.TabPage
        Me._evaluationPurposesComboBox = New System.Windows.Forms.ComboBox
        Me._evaluationPurposeLabel = New System.Windows.Forms.Label
        Me._userDefinedSampleColumnsControl = New Solrato.MethodRun.Designer.UserDefinedColumnsControl
        Me._sampleSolutionVariableLabel = New System.Windows.Forms.Label
        Me._sampleSolutionNameTextBox = New System.Windows.Forms.TextBox
        Me._sampleSolutionLabel = New System.Windows.Forms.Label
        Me._purposeComboBox = New System.Windows.Forms.ComboBox
        Me._purposeLabel = New System.Windows.Forms.Label
        Me._sampleGroupBox.SuspendLayout()
        Me._flowLayoutPanel.SuspendLayout()
        Me._numberOfKineticsPanel.SuspendLayout()
        Me._contactTimePanel.SuspendLayout()
        Me._dissTimeControlsPanel.SuspendLayout()
        Me._solutionAPanel.SuspendLayout()
        Me._mergedInjectionSolutionsControlsPanel.SuspendLayout()
        Me._flowRateAndFlowPathControlsPanel.SuspendLayout()
        Me._predipAndMixPanel.SuspendLayout()
        Me._mixPanel.SuspendLayout()
        Me._washAndStabilizationControlsPanel.SuspendLayout()
        Me._quickSceenPanel.SuspendLayout()
        Me._variablesTabControl.SuspendLayout()
        Me._methodVariablesTab.SuspendLayout()
        Me._evaluationVariablesTab.SuspendLayout()
        Me.SuspendLayout()
        '
        '_sampleGroupBox
        '
        Me._sampleGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._sampleGroupBox.Controls.Add(Me._flowLayoutPanel)
        Me._sampleGroupBox.Controls.Add(Me._variablesTabControl)
        Me._sampleGroupBox.Controls.Add(Me._sampleSolutionVariableLabel)
        Me._sampleGroupBox.Controls.Add(Me._sampleSolutionNameTextBox)
        Me._sampleGroupBox.Controls.Add(Me._sampleSolutionLabel)
        Me._sampleGroupBox.Controls.Add(Me._purposeComboBox)
        Me._sampleGroupBox.Controls.Add(Me._purposeLabel)
        Me._sampleGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._sampleGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._sampleGroupBox.Name = "_sampleGroupBox"
        Me._sampleGroupBox.Size = New System.Drawing.Size(648, 710)
        Me._sampleGroupBox.TabIndex = 0
        Me._sampleGroupBox.TabStop = False
        Me._sampleGroupBox.Text = "Sample"
        '
        '_flowLayoutPanel
        '
        Me._flowLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._flowLayoutPanel.Controls.Add(Me._numberOfKineticsPanel)
        Me._flowLayoutPanel.Controls.Add(Me._contactTimePanel)
        Me._flowLayoutPanel.Controls.Add(Me._dissTimeControlsPanel)
        Me._flowLayoutPanel.Controls.Add(Me._solutionAPanel)
        Me._flowLayoutPanel.Controls.Add(Me._mergedInjectionSolutionsControlsPanel)
        Me._flowLayoutPanel.Controls.Add(Me._flowRateAndFlowPathControlsPanel)
        Me._flowLayoutPanel.Controls.Add(Me._predipAndMixPanel)
        Me._flowLayoutPanel.Controls.Add(Me._washAndStabilizationControlsPanel)
        Me._flowLayoutPanel.Controls.Add(Me._quickSceenPanel)
        Me._flowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me._flowLayoutPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowLayoutPanel.Location = New System.Drawing.Point(7, 75)
        Me._flowLayoutPanel.Name = "_flowLayoutPanel"
        Me._flowLayoutPanel.Size = New System.Drawing.Size(412, 628)
        Me._flowLayoutPanel.TabIndex = 5
        '
        '_numberOfKineticsPanel
        '
        Me._numberOfKineticsPanel.Controls.Add(Me._titrationKineticsLabel)
        Me._numberOfKineticsPanel.Controls.Add(Me._numberOfKinjectsComboBox)
        Me._numberOfKineticsPanel.Location = New System.Drawing.Point(3, 3)
        Me._numberOfKineticsPanel.Name = "_numberOfKineticsPanel"
        Me._numberOfKineticsPanel.Size = New System.Drawing.Size(378, 29)
        Me._numberOfKineticsPanel.TabIndex = 0
        '
        '_titrationKineticsLabel
        '
        Me._titrationKineticsLabel.AutoSize = True
        Me._titrationKineticsLabel.Location = New System.Drawing.Point(2, 8)
        Me._titrationKineticsLabel.Name = "_titrationKineticsLabel"
        Me._titrationKineticsLabel.Size = New System.Drawing.Size(127, 13)
        Me._titrationKineticsLabel.TabIndex = 5
        Me._titrationKineticsLabel.Text = "Co&ncentrations per cycle:"
        '
        '_numberOfKinjectsComboBox
        '
        Me._numberOfKinjectsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._numberOfKinjectsComboBox.Items.AddRange(New Object() {"2", "3", "4", "5"})
        Me._numberOfKinjectsComboBox.Location = New System.Drawing.Point(136, 3)
        Me._numberOfKinjectsComboBox.Name = "_numberOfKinjectsComboBox"
        Me._numberOfKinjectsComboBox.Size = New System.Drawing.Size(70, 21)
        Me._numberOfKinjectsComboBox.TabIndex = 6
        '
        '_contactTimePanel
        '
        Me._contactTimePanel.Controls.Add(Me._solutionBMaxContactTimeLabel)
        Me._contactTimePanel.Controls.Add(Me.Label5)
        Me._contactTimePanel.Controls.Add(Me._contactTimeTextBox)
        Me._contactTimePanel.Controls.Add(Me._contactTimeUnitLabel)
        Me._contactTimePanel.Controls.Add(Me._contactTimeVariableLabel)
        Me._contactTimePanel.Location = New System.Drawing.Point(3, 38)
        Me._contactTimePanel.Name = "_contactTimePanel"
        Me._contactTimePanel.Size = New System.Drawing.Size(378, 32)
        Me._contactTimePanel.TabIndex = 1
        '
        '_solutionBMaxContactTimeLabel
        '
        Me._solutionBMaxContactTimeLabel.AutoSize = True
        Me._solutionBMaxContactTimeLabel.Location = New System.Drawing.Point(206, 7)
        Me._solutionBMaxContactTimeLabel.Name = "_solutionBMaxContactTimeLabel"
        Me._solutionBMaxContactTimeLabel.Size = New System.Drawing.Size(119, 13)
        Me._solutionBMaxContactTimeLabel.TabIndex = 4
        Me._solutionBMaxContactTimeLabel.Text = "Max {0} (s) at {1} µl/min"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Contact &time:"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Location = New System.Drawing.Point(103, 4)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTimeTextBox.TabIndex = 1
        '
        '_contactTimeUnitLabel
        '
        Me._contactTimeUnitLabel.AutoSize = True
        Me._contactTimeUnitLabel.Location = New System.Drawing.Point(145, 8)
        Me._contactTimeUnitLabel.Name = "_contactTimeUnitLabel"
        Me._contactTimeUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._contactTimeUnitLabel.TabIndex = 2
        Me._contactTimeUnitLabel.Text = "(s)"
        '
        '_contactTimeVariableLabel
        '
        Me._contactTimeVariableLabel.AutoSize = True
        Me._contactTimeVariableLabel.Location = New System.Drawing.Point(327, 7)
        Me._contactTimeVariableLabel.Name = "_contactTimeVariableLabel"
        Me._contactTimeVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._contactTimeVariableLabel.TabIndex = 3
        Me._contactTimeVariableLabel.Text = "Is variable"
        '
        '_dissTimeControlsPanel
        '
        Me._dissTimeControlsPanel.Controls.Add(Me._disstimeLabel)
        Me._dissTimeControlsPanel.Controls.Add(Me._dissociationTimeVariableLabel)
        Me._dissTimeControlsPanel.Controls.Add(Me._dissociationTimeTextBox)
        Me._dissTimeControlsPanel.Controls.Add(Me._dissociationTimeUnitLabel)
        Me._dissTimeControlsPanel.Location = New System.Drawing.Point(3, 76)
        Me._dissTimeControlsPanel.Name = "_dissTimeControlsPanel"
        Me._dissTimeControlsPanel.Size = New System.Drawing.Size(378, 32)
        Me._dissTimeControlsPanel.TabIndex = 2
        '
        '_disstimeLabel
        '
        Me._disstimeLabel.AutoSize = True
        Me._disstimeLabel.Location = New System.Drawing.Point(2, 7)
        Me._disstimeLabel.Name = "_disstimeLabel"
        Me._disstimeLabel.Size = New System.Drawing.Size(89, 13)
        Me._disstimeLabel.TabIndex = 0
        Me._disstimeLabel.Text = "&Dissociation time:"
        '
        '_dissociationTimeVariableLabel
        '
        Me._dissociationTimeVariableLabel.AutoSize = True
        Me._dissociationTimeVariableLabel.Location = New System.Drawing.Point(193, 7)
        Me._dissociationTimeVariableLabel.Name = "_dissociationTimeVariableLabel"
        Me._dissociationTimeVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._dissociationTimeVariableLabel.TabIndex = 3
        Me._dissociationTimeVariableLabel.Text = "Is variable"
        '
        '_dissociationTimeTextBox
        '
        Me._dissociationTimeTextBox.Location = New System.Drawing.Point(103, 3)
        Me._dissociationTimeTextBox.Name = "_dissociationTimeTextBox"
        Me._dissociationTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._dissociationTimeTextBox.TabIndex = 1
        '
        '_dissociationTimeUnitLabel
        '
        Me._dissociationTimeUnitLabel.AutoSize = True
        Me._dissociationTimeUnitLabel.Location = New System.Drawing.Point(145, 7)
        Me._dissociationTimeUnitLabel.Name = "_dissociationTimeUnitLabel"
        Me._dissociationTimeUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._dissociationTimeUnitLabel.TabIndex = 2
        Me._dissociationTimeUnitLabel.Text = "(s)"
        '
        '_solutionAPanel
        '
        Me._solutionAPanel.Controls.Add(Me._maxABAvolumeLabel)
        Me._solutionAPanel.Controls.Add(Me._solutionAPreSampleContactTimeLabel)
        Me._solutionAPanel.Controls.Add(Me.Label8)
        Me._solutionAPanel.Controls.Add(Me._solutionASecondContactTimeTextBox)
        Me._solutionAPanel.Controls.Add(Me.Label9)
        Me._solutionAPanel.Controls.Add(Me.Label3)
        Me._solutionAPanel.Controls.Add(Me._solutionAFirstContactTimeTextBox)
        Me._solutionAPanel.Controls.Add(Me.Label6)
        Me._solutionAPanel.Controls.Add(Me._solutionATextBox)
        Me._solutionAPanel.Controls.Add(Me.Label2)
        Me._solutionAPanel.Controls.Add(Me._solutionAVariableLabel)
        Me._solutionAPanel.Location = New System.Drawing.Point(3, 114)
        Me._solutionAPanel.Name = "_solutionAPanel"
        Me._solutionAPanel.Size = New System.Drawing.Size(378, 120)
        Me._solutionAPanel.TabIndex = 3
        '
        '_maxABAvolumeLabel
        '
        Me._maxABAvolumeLabel.Location = New System.Drawing.Point(91, 79)
        Me._maxABAvolumeLabel.Name = "_maxABAvolumeLabel"
        Me._maxABAvolumeLabel.Size = New System.Drawing.Size(259, 33)
        Me._maxABAvolumeLabel.TabIndex = 14
        Me._maxABAvolumeLabel.Text = "Max total contact time (pre-sample + sample + post-sample) is {0} s at {1} µl/min" & _
            ""
        '
        '_solutionAPreSampleContactTimeLabel
        '
        Me._solutionAPreSampleContactTimeLabel.AutoSize = True
        Me._solutionAPreSampleContactTimeLabel.Location = New System.Drawing.Point(206, 34)
        Me._solutionAPreSampleContactTimeLabel.Name = "_solutionAPreSampleContactTimeLabel"
        Me._solutionAPreSampleContactTimeLabel.Size = New System.Drawing.Size(119, 13)
        Me._solutionAPreSampleContactTimeLabel.TabIndex = 13
        Me._solutionAPreSampleContactTimeLabel.Text = "Max {0} (s) at {1} µl/min"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(2, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(128, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Post-sample contact &time:"
        '
        '_solutionASecondContactTimeTextBox
        '
        Me._solutionASecondContactTimeTextBox.Location = New System.Drawing.Point(136, 56)
        Me._solutionASecondContactTimeTextBox.Name = "_solutionASecondContactTimeTextBox"
        Me._solutionASecondContactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._solutionASecondContactTimeTextBox.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(182, 60)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(18, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "(s)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(123, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Pre-sample contact &time:"
        '
        '_solutionAFirstContactTimeTextBox
        '
        Me._solutionAFirstContactTimeTextBox.Location = New System.Drawing.Point(136, 30)
        Me._solutionAFirstContactTimeTextBox.Name = "_solutionAFirstContactTimeTextBox"
        Me._solutionAFirstContactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._solutionAFirstContactTimeTextBox.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(182, 34)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(18, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "(s)"
        '
        '_solutionATextBox
        '
        Me._solutionATextBox.Location = New System.Drawing.Point(109, 4)
        Me._solutionATextBox.MaxLength = 20
        Me._solutionATextBox.Name = "_solutionATextBox"
        Me._solutionATextBox.Size = New System.Drawing.Size(200, 20)
        Me._solutionATextBox.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(2, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "&Flanking solution (A):"
        '
        '_solutionAVariableLabel
        '
        Me._solutionAVariableLabel.AutoSize = True
        Me._solutionAVariableLabel.Location = New System.Drawing.Point(319, 7)
        Me._solutionAVariableLabel.Name = "_solutionAVariableLabel"
        Me._solutionAVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._solutionAVariableLabel.TabIndex = 3
        Me._solutionAVariableLabel.Text = "Is variable"
        '
        '_mergedInjectionSolutionsControlsPanel
        '
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._waitAfterAcidificationVariableLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._waitAfterAcidificationUnitLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._waitAfterAcidificationTimeTextBox)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._waitAfterAcidificationLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._neutralizationSolutionVariableLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._acidSolutionVariableLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._neutralizationSolutionNameTextbox)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._neutralizationSolutionLabel)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._acidSolutionNameTextbox)
        Me._mergedInjectionSolutionsControlsPanel.Controls.Add(Me._acidSolutionLabel)
        Me._mergedInjectionSolutionsControlsPanel.Location = New System.Drawing.Point(3, 240)
        Me._mergedInjectionSolutionsControlsPanel.Name = "_mergedInjectionSolutionsControlsPanel"
        Me._mergedInjectionSolutionsControlsPanel.Size = New System.Drawing.Size(382, 83)
        Me._mergedInjectionSolutionsControlsPanel.TabIndex = 4
        '
        '_waitAfterAcidificationVariableLabel
        '
        Me._waitAfterAcidificationVariableLabel.AutoSize = True
        Me._waitAfterAcidificationVariableLabel.Location = New System.Drawing.Point(309, 29)
        Me._waitAfterAcidificationVariableLabel.Name = "_waitAfterAcidificationVariableLabel"
        Me._waitAfterAcidificationVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._waitAfterAcidificationVariableLabel.TabIndex = 6
        Me._waitAfterAcidificationVariableLabel.Text = "Is variable"
        '
        '_waitAfterAcidificationUnitLabel
        '
        Me._waitAfterAcidificationUnitLabel.AutoSize = True
        Me._waitAfterAcidificationUnitLabel.Location = New System.Drawing.Point(182, 32)
        Me._waitAfterAcidificationUnitLabel.Name = "_waitAfterAcidificationUnitLabel"
        Me._waitAfterAcidificationUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._waitAfterAcidificationUnitLabel.TabIndex = 5
        Me._waitAfterAcidificationUnitLabel.Text = "(s)"
        '
        '_waitAfterAcidificationTimeTextBox
        '
        Me._waitAfterAcidificationTimeTextBox.Location = New System.Drawing.Point(136, 29)
        Me._waitAfterAcidificationTimeTextBox.MaxLength = 20
        Me._waitAfterAcidificationTimeTextBox.Name = "_waitAfterAcidificationTimeTextBox"
        Me._waitAfterAcidificationTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._waitAfterAcidificationTimeTextBox.TabIndex = 4
        '
        '_waitAfterAcidificationLabel
        '
        Me._waitAfterAcidificationLabel.AutoSize = True
        Me._waitAfterAcidificationLabel.Location = New System.Drawing.Point(2, 32)
        Me._waitAfterAcidificationLabel.Name = "_waitAfterAcidificationLabel"
        Me._waitAfterAcidificationLabel.Size = New System.Drawing.Size(115, 13)
        Me._waitAfterAcidificationLabel.TabIndex = 3
        Me._waitAfterAcidificationLabel.Text = "Wait after acidification:"
        '
        '_neutralizationSolutionVariableLabel
        '
        Me._neutralizationSolutionVariableLabel.AutoSize = True
        Me._neutralizationSolutionVariableLabel.Location = New System.Drawing.Point(308, 58)
        Me._neutralizationSolutionVariableLabel.Name = "_neutralizationSolutionVariableLabel"
        Me._neutralizationSolutionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._neutralizationSolutionVariableLabel.TabIndex = 9
        Me._neutralizationSolutionVariableLabel.Text = "Is variable"
        '
        '_acidSolutionVariableLabel
        '
        Me._acidSolutionVariableLabel.AutoSize = True
        Me._acidSolutionVariableLabel.Location = New System.Drawing.Point(308, 6)
        Me._acidSolutionVariableLabel.Name = "_acidSolutionVariableLabel"
        Me._acidSolutionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._acidSolutionVariableLabel.TabIndex = 2
        Me._acidSolutionVariableLabel.Text = "Is variable"
        '
        '_neutralizationSolutionNameTextbox
        '
        Me._neutralizationSolutionNameTextbox.Location = New System.Drawing.Point(103, 55)
        Me._neutralizationSolutionNameTextbox.MaxLength = 20
        Me._neutralizationSolutionNameTextbox.Name = "_neutralizationSolutionNameTextbox"
        Me._neutralizationSolutionNameTextbox.Size = New System.Drawing.Size(200, 20)
        Me._neutralizationSolutionNameTextbox.TabIndex = 8
        '
        '_neutralizationSolutionLabel
        '
        Me._neutralizationSolutionLabel.Location = New System.Drawing.Point(2, 58)
        Me._neutralizationSolutionLabel.Name = "_neutralizationSolutionLabel"
        Me._neutralizationSolutionLabel.Size = New System.Drawing.Size(97, 15)
        Me._neutralizationSolutionLabel.TabIndex = 7
        Me._neutralizationSolutionLabel.Text = "&Neutralization soln:"
        '
        '_acidSolutionNameTextbox
        '
        Me._acidSolutionNameTextbox.Location = New System.Drawing.Point(103, 3)
        Me._acidSolutionNameTextbox.MaxLength = 20
        Me._acidSolutionNameTextbox.Name = "_acidSolutionNameTextbox"
        Me._acidSolutionNameTextbox.Size = New System.Drawing.Size(200, 20)
        Me._acidSolutionNameTextbox.TabIndex = 1
        '
        '_acidSolutionLabel
        '
        Me._acidSolutionLabel.Location = New System.Drawing.Point(2, 6)
        Me._acidSolutionLabel.Name = "_acidSolutionLabel"
        Me._acidSolutionLabel.Size = New System.Drawing.Size(97, 15)
        Me._acidSolutionLabel.TabIndex = 0
        Me._acidSolutionLabel.Text = "&Acid solution:"
        '
        '_flowRateAndFlowPathControlsPanel
        '
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowRateVariableLabel)
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowRateLabel)
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowRateUnitLabel)
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowPathComboBox)
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowRateTextBox)
        Me._flowRateAndFlowPathControlsPanel.Controls.Add(Me._flowPathLabel)
        Me._flowRateAndFlowPathControlsPanel.Location = New System.Drawing.Point(3, 329)
        Me._flowRateAndFlowPathControlsPanel.Name = "_flowRateAndFlowPathControlsPanel"
        Me._flowRateAndFlowPathControlsPanel.Size = New System.Drawing.Size(378, 56)
        Me._flowRateAndFlowPathControlsPanel.TabIndex = 5
        '
        '_flowRateVariableLabel
        '
        Me._flowRateVariableLabel.AutoSize = True
        Me._flowRateVariableLabel.Location = New System.Drawing.Point(193, 7)
        Me._flowRateVariableLabel.Name = "_flowRateVariableLabel"
        Me._flowRateVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._flowRateVariableLabel.TabIndex = 3
        Me._flowRateVariableLabel.Text = "Is variable"
        '
        '_flowRateLabel
        '
        Me._flowRateLabel.AutoSize = True
        Me._flowRateLabel.Location = New System.Drawing.Point(2, 7)
        Me._flowRateLabel.Name = "_flowRateLabel"
        Me._flowRateLabel.Size = New System.Drawing.Size(53, 13)
        Me._flowRateLabel.TabIndex = 0
        Me._flowRateLabel.Text = "Flow &rate:"
        '
        '_flowRateUnitLabel
        '
        Me._flowRateUnitLabel.Location = New System.Drawing.Point(139, 7)
        Me._flowRateUnitLabel.Name = "_flowRateUnitLabel"
        Me._flowRateUnitLabel.Size = New System.Drawing.Size(48, 23)
        Me._flowRateUnitLabel.TabIndex = 2
        Me._flowRateUnitLabel.Text = "(µl/min)"
        '
        '_flowPathComboBox
        '
        Me._flowPathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowPathComboBox.Location = New System.Drawing.Point(103, 31)
        Me._flowPathComboBox.Name = "_flowPathComboBox"
        Me._flowPathComboBox.Size = New System.Drawing.Size(72, 21)
        Me._flowPathComboBox.TabIndex = 5
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Location = New System.Drawing.Point(103, 3)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(30, 20)
        Me._flowRateTextBox.TabIndex = 1
        '
        '_flowPathLabel
        '
        Me._flowPathLabel.AutoSize = True
        Me._flowPathLabel.Location = New System.Drawing.Point(2, 35)
        Me._flowPathLabel.Name = "_flowPathLabel"
        Me._flowPathLabel.Size = New System.Drawing.Size(56, 13)
        Me._flowPathLabel.TabIndex = 4
        Me._flowPathLabel.Text = "&Flow path:"
        '
        '_predipAndMixPanel
        '
        Me._predipAndMixPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._predipAndMixPanel.Controls.Add(Me._predipCheckBox)
        Me._predipAndMixPanel.Controls.Add(Me._mixCheckBox)
        Me._predipAndMixPanel.Controls.Add(Me._mixPanel)
        Me._predipAndMixPanel.Location = New System.Drawing.Point(3, 391)
        Me._predipAndMixPanel.Name = "_predipAndMixPanel"
        Me._predipAndMixPanel.Size = New System.Drawing.Size(382, 102)
        Me._predipAndMixPanel.TabIndex = 5
        '
        '_predipCheckBox
        '
        Me._predipCheckBox.AutoSize = True
        Me._predipCheckBox.Location = New System.Drawing.Point(5, 2)
        Me._predipCheckBox.Name = "_predipCheckBox"
        Me._predipCheckBox.Size = New System.Drawing.Size(56, 17)
        Me._predipCheckBox.TabIndex = 0
        Me._predipCheckBox.Text = "Pred&ip"
        '
        '_mixCheckBox
        '
        Me._mixCheckBox.AutoSize = True
        Me._mixCheckBox.Location = New System.Drawing.Point(5, 31)
        Me._mixCheckBox.Name = "_mixCheckBox"
        Me._mixCheckBox.Size = New System.Drawing.Size(42, 17)
        Me._mixCheckBox.TabIndex = 1
        Me._mixCheckBox.Text = "&Mix"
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
        Me._mixPanel.Location = New System.Drawing.Point(46, 26)
        Me._mixPanel.Name = "_mixPanel"
        Me._mixPanel.Size = New System.Drawing.Size(328, 75)
        Me._mixPanel.TabIndex = 0
        '
        '_mixWithStabilizationPeriodUnitLabel
        '
        Me._mixWithStabilizationPeriodUnitLabel.AutoSize = True
        Me._mixWithStabilizationPeriodUnitLabel.Location = New System.Drawing.Point(209, 55)
        Me._mixWithStabilizationPeriodUnitLabel.Name = "_mixWithStabilizationPeriodUnitLabel"
        Me._mixWithStabilizationPeriodUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._mixWithStabilizationPeriodUnitLabel.TabIndex = 9
        Me._mixWithStabilizationPeriodUnitLabel.Text = "(s)"
        '
        '_mixWithStabilizationPeriodVariableLabel
        '
        Me._mixWithStabilizationPeriodVariableLabel.AutoSize = True
        Me._mixWithStabilizationPeriodVariableLabel.Location = New System.Drawing.Point(228, 55)
        Me._mixWithStabilizationPeriodVariableLabel.Name = "_mixWithStabilizationPeriodVariableLabel"
        Me._mixWithStabilizationPeriodVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._mixWithStabilizationPeriodVariableLabel.TabIndex = 10
        Me._mixWithStabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_mixWithStabilizationPeriodTextBox
        '
        Me._mixWithStabilizationPeriodTextBox.Location = New System.Drawing.Point(167, 52)
        Me._mixWithStabilizationPeriodTextBox.Name = "_mixWithStabilizationPeriodTextBox"
        Me._mixWithStabilizationPeriodTextBox.Size = New System.Drawing.Size(40, 20)
        Me._mixWithStabilizationPeriodTextBox.TabIndex = 8
        '
        '_mixWithStabilizationPeriodCheckBox
        '
        Me._mixWithStabilizationPeriodCheckBox.AutoSize = True
        Me._mixWithStabilizationPeriodCheckBox.Location = New System.Drawing.Point(9, 54)
        Me._mixWithStabilizationPeriodCheckBox.Name = "_mixWithStabilizationPeriodCheckBox"
        Me._mixWithStabilizationPeriodCheckBox.Size = New System.Drawing.Size(159, 17)
        Me._mixWithStabilizationPeriodCheckBox.TabIndex = 7
        Me._mixWithStabilizationPeriodCheckBox.Text = "Stabilization &period after mix:"
        '
        '_mixWithFractionUnitLabel
        '
        Me._mixWithFractionUnitLabel.AutoSize = True
        Me._mixWithFractionUnitLabel.Location = New System.Drawing.Point(93, 32)
        Me._mixWithFractionUnitLabel.Name = "_mixWithFractionUnitLabel"
        Me._mixWithFractionUnitLabel.Size = New System.Drawing.Size(90, 13)
        Me._mixWithFractionUnitLabel.TabIndex = 5
        Me._mixWithFractionUnitLabel.Text = "(%) of mix solution"
        '
        '_fractionLabel
        '
        Me._fractionLabel.Location = New System.Drawing.Point(6, 32)
        Me._fractionLabel.Name = "_fractionLabel"
        Me._fractionLabel.Size = New System.Drawing.Size(51, 23)
        Me._fractionLabel.TabIndex = 3
        Me._fractionLabel.Text = "Fr&action:"
        '
        '_mixWithSolution
        '
        Me._mixWithSolution.Location = New System.Drawing.Point(6, 6)
        Me._mixWithSolution.Name = "_mixWithSolution"
        Me._mixWithSolution.Size = New System.Drawing.Size(33, 23)
        Me._mixWithSolution.TabIndex = 0
        Me._mixWithSolution.Text = "&with:"
        '
        '_mixWithFractionTextBox
        '
        Me._mixWithFractionTextBox.Location = New System.Drawing.Point(57, 29)
        Me._mixWithFractionTextBox.Name = "_mixWithFractionTextBox"
        Me._mixWithFractionTextBox.Size = New System.Drawing.Size(22, 20)
        Me._mixWithFractionTextBox.TabIndex = 4
        '
        '_mixWithSolutionVariableLabel
        '
        Me._mixWithSolutionVariableLabel.AutoSize = True
        Me._mixWithSolutionVariableLabel.Location = New System.Drawing.Point(228, 6)
        Me._mixWithSolutionVariableLabel.Name = "_mixWithSolutionVariableLabel"
        Me._mixWithSolutionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._mixWithSolutionVariableLabel.TabIndex = 2
        Me._mixWithSolutionVariableLabel.Text = "Is variable"
        '
        '_mixWithSolutionTextBox
        '
        Me._mixWithSolutionTextBox.Location = New System.Drawing.Point(57, 3)
        Me._mixWithSolutionTextBox.MaxLength = 20
        Me._mixWithSolutionTextBox.Name = "_mixWithSolutionTextBox"
        Me._mixWithSolutionTextBox.Size = New System.Drawing.Size(144, 20)
        Me._mixWithSolutionTextBox.TabIndex = 1
        '
        '_mixWithFractionVariableLabel
        '
        Me._mixWithFractionVariableLabel.AutoSize = True
        Me._mixWithFractionVariableLabel.Location = New System.Drawing.Point(148, 32)
        Me._mixWithFractionVariableLabel.Name = "_mixWithFractionVariableLabel"
        Me._mixWithFractionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._mixWithFractionVariableLabel.TabIndex = 6
        Me._mixWithFractionVariableLabel.Text = "Is variable"
        '
        '_washAndStabilizationControlsPanel
        '
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashCheckBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationPeriodUnitLabel)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashTextBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationAfterCheckBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationAfterTextBox)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._extraWashVariableLabel)
        Me._washAndStabilizationControlsPanel.Controls.Add(Me._stabilizationPeriodVariableLabel)
        Me._washAndStabilizationControlsPanel.Location = New System.Drawing.Point(3, 499)
        Me._washAndStabilizationControlsPanel.Name = "_washAndStabilizationControlsPanel"
        Me._washAndStabilizationControlsPanel.Size = New System.Drawing.Size(382, 56)
        Me._washAndStabilizationControlsPanel.TabIndex = 6
        '
        '_extraWashCheckBox
        '
        Me._extraWashCheckBox.AutoSize = True
        Me._extraWashCheckBox.Location = New System.Drawing.Point(5, 5)
        Me._extraWashCheckBox.Name = "_extraWashCheckBox"
        Me._extraWashCheckBox.Size = New System.Drawing.Size(169, 17)
        Me._extraWashCheckBox.TabIndex = 0
        Me._extraWashCheckBox.Text = "E&xtra wash after injection with:"
        '
        '_stabilizationPeriodUnitLabel
        '
        Me._stabilizationPeriodUnitLabel.AutoSize = True
        Me._stabilizationPeriodUnitLabel.Location = New System.Drawing.Point(217, 31)
        Me._stabilizationPeriodUnitLabel.Name = "_stabilizationPeriodUnitLabel"
        Me._stabilizationPeriodUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._stabilizationPeriodUnitLabel.TabIndex = 5
        Me._stabilizationPeriodUnitLabel.Text = "(s)"
        '
        '_extraWashTextBox
        '
        Me._extraWashTextBox.Location = New System.Drawing.Point(174, 3)
        Me._extraWashTextBox.MaxLength = 20
        Me._extraWashTextBox.Name = "_extraWashTextBox"
        Me._extraWashTextBox.Size = New System.Drawing.Size(131, 20)
        Me._extraWashTextBox.TabIndex = 1
        '
        '_stabilizationAfterCheckBox
        '
        Me._stabilizationAfterCheckBox.AutoSize = True
        Me._stabilizationAfterCheckBox.Location = New System.Drawing.Point(5, 32)
        Me._stabilizationAfterCheckBox.Name = "_stabilizationAfterCheckBox"
        Me._stabilizationAfterCheckBox.Size = New System.Drawing.Size(117, 17)
        Me._stabilizationAfterCheckBox.TabIndex = 3
        Me._stabilizationAfterCheckBox.Text = "Stabili&zation period:"
        '
        '_stabilizationAfterTextBox
        '
        Me._stabilizationAfterTextBox.Location = New System.Drawing.Point(174, 30)
        Me._stabilizationAfterTextBox.Name = "_stabilizationAfterTextBox"
        Me._stabilizationAfterTextBox.Size = New System.Drawing.Size(43, 20)
        Me._stabilizationAfterTextBox.TabIndex = 4
        '
        '_extraWashVariableLabel
        '
        Me._extraWashVariableLabel.AutoSize = True
        Me._extraWashVariableLabel.Location = New System.Drawing.Point(323, 6)
        Me._extraWashVariableLabel.Name = "_extraWashVariableLabel"
        Me._extraWashVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._extraWashVariableLabel.TabIndex = 2
        Me._extraWashVariableLabel.Text = "Is variable"
        '
        '_stabilizationPeriodVariableLabel
        '
        Me._stabilizationPeriodVariableLabel.AutoSize = True
        Me._stabilizationPeriodVariableLabel.Location = New System.Drawing.Point(323, 33)
        Me._stabilizationPeriodVariableLabel.Name = "_stabilizationPeriodVariableLabel"
        Me._stabilizationPeriodVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._stabilizationPeriodVariableLabel.TabIndex = 6
        Me._stabilizationPeriodVariableLabel.Text = "Is variable"
        '
        '_quickSceenPanel
        '
        Me._quickSceenPanel.Controls.Add(Me._adaptiveWashValueVariableLabel)
        Me._quickSceenPanel.Controls.Add(Me._adaptiveWashSolutionVariableLabel)
        Me._quickSceenPanel.Controls.Add(Me._adaptiveWashSolutionTextBox)
        Me._quickSceenPanel.Controls.Add(Me.Label1)
        Me._quickSceenPanel.Controls.Add(Me._adaptiveWashValueUnitLabel)
        Me._quickSceenPanel.Controls.Add(Me._adaptiveWashValueTextBox)
        Me._quickSceenPanel.Controls.Add(Me._useAdaptiveWashCheckBox)
        Me._quickSceenPanel.Location = New System.Drawing.Point(391, 3)
        Me._quickSceenPanel.Name = "_quickSceenPanel"
        Me._quickSceenPanel.Size = New System.Drawing.Size(382, 82)
        Me._quickSceenPanel.TabIndex = 7
        '
        '_adaptiveWashValueVariableLabel
        '
        Me._adaptiveWashValueVariableLabel.AutoSize = True
        Me._adaptiveWashValueVariableLabel.Location = New System.Drawing.Point(320, 37)
        Me._adaptiveWashValueVariableLabel.Name = "_adaptiveWashValueVariableLabel"
        Me._adaptiveWashValueVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._adaptiveWashValueVariableLabel.TabIndex = 6
        Me._adaptiveWashValueVariableLabel.Text = "Is variable"
        '
        '_adaptiveWashSolutionVariableLabel
        '
        Me._adaptiveWashSolutionVariableLabel.AutoSize = True
        Me._adaptiveWashSolutionVariableLabel.Location = New System.Drawing.Point(320, 11)
        Me._adaptiveWashSolutionVariableLabel.Name = "_adaptiveWashSolutionVariableLabel"
        Me._adaptiveWashSolutionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._adaptiveWashSolutionVariableLabel.TabIndex = 2
        Me._adaptiveWashSolutionVariableLabel.Text = "Is variable"
        '
        '_adaptiveWashSolutionTextBox
        '
        Me._adaptiveWashSolutionTextBox.Location = New System.Drawing.Point(174, 8)
        Me._adaptiveWashSolutionTextBox.MaxLength = 20
        Me._adaptiveWashSolutionTextBox.Name = "_adaptiveWashSolutionTextBox"
        Me._adaptiveWashSolutionTextBox.Size = New System.Drawing.Size(129, 20)
        Me._adaptiveWashSolutionTextBox.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Wash when more than:"
        '
        '_adaptiveWashValueUnitLabel
        '
        Me._adaptiveWashValueUnitLabel.Location = New System.Drawing.Point(207, 37)
        Me._adaptiveWashValueUnitLabel.Name = "_adaptiveWashValueUnitLabel"
        Me._adaptiveWashValueUnitLabel.Size = New System.Drawing.Size(48, 16)
        Me._adaptiveWashValueUnitLabel.TabIndex = 5
        Me._adaptiveWashValueUnitLabel.Text = "(RU)"
        '
        '_adaptiveWashValueTextBox
        '
        Me._adaptiveWashValueTextBox.Location = New System.Drawing.Point(174, 34)
        Me._adaptiveWashValueTextBox.Name = "_adaptiveWashValueTextBox"
        Me._adaptiveWashValueTextBox.Size = New System.Drawing.Size(30, 20)
        Me._adaptiveWashValueTextBox.TabIndex = 4
        '
        '_useAdaptiveWashCheckBox
        '
        Me._useAdaptiveWashCheckBox.AutoSize = True
        Me._useAdaptiveWashCheckBox.Location = New System.Drawing.Point(5, 10)
        Me._useAdaptiveWashCheckBox.Name = "_useAdaptiveWashCheckBox"
        Me._useAdaptiveWashCheckBox.Size = New System.Drawing.Size(142, 17)
        Me._useAdaptiveWashCheckBox.TabIndex = 0
        Me._useAdaptiveWashCheckBox.Text = "Use adaptive wash with:"
        '
        '_variablesTabControl
        '
        Me._variablesTabControl.Controls.Add(Me._methodVariablesTab)
        Me._variablesTabControl.Controls.Add(Me._evaluationVariablesTab)
        Me._variablesTabControl.Dock = System.Windows.Forms.DockStyle.Right
        Me._variablesTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._variablesTabControl.Location = New System.Drawing.Point(421, 17)
        Me._variablesTabControl.Name = "_variablesTabControl"
        Me._variablesTabControl.SelectedIndex = 0
        Me._variablesTabControl.Size = New System.Drawing.Size(224, 690)
        Me._variablesTabControl.TabIndex = 9
        '
        '_methodVariablesTab
        '
        Me._methodVariablesTab.Controls.Add(Me._commandsVariableList)
        Me._methodVariablesTab.Location = New System.Drawing.Point(4, 22)
        Me._methodVariablesTab.Name = "_methodVariablesTab"
        Me._methodVariablesTab.Size = New System.Drawing.Size(216, 664)
        Me._methodVariablesTab.TabIndex = 0
        Me._methodVariablesTab.Text = "Method Variables"
        '
        '_commandsVariableList
        '
        Me._commandsVariableList.Dock = System.Windows.Forms.DockStyle.Fill
        Me._commandsVariableList.Location = New System.Drawing.Point(0, 0)
        Me._commandsVariableList.Name = "_commandsVariableList"
        Me._commandsVariableList.Size = New System.Drawing.Size(216, 664)
        Me._commandsVariableList.TabIndex = 0
        '
        '_evaluationVariablesTab
        '
        Me._evaluationVariablesTab.Controls.Add(Me._evaluationPurposesComboBox)
        Me._evaluationVariablesTab.Controls.Add(Me._evaluationPurposeLabel)
        Me._evaluationVariablesTab.Controls.Add(Me._userDefinedSampleColumnsControl)
        Me._evaluationVariablesTab.Location = New System.Drawing.Point(4, 22)
        Me._evaluationVariablesTab.Name = "_evaluationVariablesTab"
        Me._evaluationVariablesTab.Size = New System.Drawing.Size(216, 664)
        Me._evaluationVariablesTab.TabIndex = 1
        Me._evaluationVariablesTab.Text = "Evaluation Variables"
        '
        '_evaluationPurposesComboBox
        '
        Me._evaluationPurposesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._evaluationPurposesComboBox.Location = New System.Drawing.Point(7, 22)
        Me._evaluationPurposesComboBox.Name = "_evaluationPurposesComboBox"
        Me._evaluationPurposesComboBox.Size = New System.Drawing.Size(199, 21)
        Me._evaluationPurposesComboBox.TabIndex = 1
        '
        '_evaluationPurposeLabel
        '
        Me._evaluationPurposeLabel.Location = New System.Drawing.Point(7, 5)
        Me._evaluationPurposeLabel.Name = "_evaluationPurposeLabel"
        Me._evaluationPurposeLabel.Size = New System.Drawing.Size(112, 23)
        Me._evaluationPurposeLabel.TabIndex = 0
        Me._evaluationPurposeLabel.Text = "Evaluation &purpose:"
        '
        '_userDefinedSampleColumnsControl
        '
        Me._userDefinedSampleColumnsControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._userDefinedSampleColumnsControl.Location = New System.Drawing.Point(0, 57)
        Me._userDefinedSampleColumnsControl.Name = "_userDefinedSampleColumnsControl"
        Me._userDefinedSampleColumnsControl.PredefinedVariabesEnabled = False
        Me._userDefinedSampleColumnsControl.ShowPredefined = False
        Me._userDefinedSampleColumnsControl.Size = New System.Drawing.Size(216, 607)
        Me._userDefinedSampleColumnsControl.TabIndex = 2
        '
        '_sampleSolutionVariableLabel
        '
        Me._sampleSolutionVariableLabel.AutoSize = True
        Me._sampleSolutionVariableLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._sampleSolutionVariableLabel.Location = New System.Drawing.Point(330, 52)
        Me._sampleSolutionVariableLabel.Name = "_sampleSolutionVariableLabel"
        Me._sampleSolutionVariableLabel.Size = New System.Drawing.Size(55, 13)
        Me._sampleSolutionVariableLabel.TabIndex = 4
        Me._sampleSolutionVariableLabel.Text = "Is variable"
        '
        '_sampleSolutionNameTextBox
        '
        Me._sampleSolutionNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._sampleSolutionNameTextBox.Location = New System.Drawing.Point(113, 49)
        Me._sampleSolutionNameTextBox.MaxLength = 20
        Me._sampleSolutionNameTextBox.Name = "_sampleSolutionNameTextBox"
        Me._sampleSolutionNameTextBox.Size = New System.Drawing.Size(200, 20)
        Me._sampleSolutionNameTextBox.TabIndex = 3
        '
        '_sampleSolutionLabel
        '
        Me._sampleSolutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._sampleSolutionLabel.Location = New System.Drawing.Point(12, 54)
        Me._sampleSolutionLabel.Name = "_sampleSolutionLabel"
        Me._sampleSolutionLabel.Size = New System.Drawing.Size(120, 18)
        Me._sampleSolutionLabel.TabIndex = 2
        Me._sampleSolutionLabel.Text = "Sample s&olution:"
        '
        '_purposeComboBox
        '
        Me._purposeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._purposeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._purposeComboBox.Location = New System.Drawing.Point(113, 22)
        Me._purposeComboBox.Name = "_purposeComboBox"
        Me._purposeComboBox.Size = New System.Drawing.Size(152, 21)
        Me._purposeComboBox.TabIndex = 1
        '
        '_purposeLabel
        '
        Me._purposeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._purposeLabel.Location = New System.Drawing.Point(12, 27)
        Me._purposeLabel.Name = "_purposeLabel"
        Me._purposeLabel.Size = New System.Drawing.Size(64, 18)
        Me._purposeLabel.TabIndex = 0
        Me._purposeLabel.Text = "T&ype:"
        '
        'SampleControl
        '
        Me.Controls.Add(Me._sampleGroupBox)
        Me.Name = "SampleControl"
        Me.Size = New System.Drawing.Size(651, 710)
        Me._sampleGroupBox.ResumeLayout(False)
        Me._sampleGroupBox.PerformLayout()
        Me._flowLayoutPanel.ResumeLayout(False)
        Me._numberOfKineticsPanel.ResumeLayout(False)
        Me._numberOfKineticsPanel.PerformLayout()
        Me._contactTimePanel.ResumeLayout(False)
        Me._contactTimePanel.PerformLayout()
        Me._dissTimeControlsPanel.ResumeLayout(False)
        Me._dissTimeControlsPanel.PerformLayout()
        Me._solutionAPanel.ResumeLayout(False)
        Me._solutionAPanel.PerformLayout()
        Me._mergedInjectionSolutionsControlsPanel.ResumeLayout(False)
        Me._mergedInjectionSolutionsControlsPanel.PerformLayout()
        Me._flowRateAndFlowPathControlsPanel.ResumeLayout(False)
        Me._flowRateAndFlowPathControlsPanel.PerformLayout()
        Me._predipAndMixPanel.ResumeLayout(False)
        Me._predipAndMixPanel.PerformLayout()
        Me._mixPanel.ResumeLayout(False)
        Me._mixPanel.PerformLayout()
        Me._washAndStabilizationControlsPanel.ResumeLayout(False)
        Me._washAndStabilizationControlsPanel.PerformLayout()
        Me._quickSceenPanel.ResumeLayout(False)
        Me._quickSceenPanel.PerformLayout()
        Me._variablesTabControl.ResumeLayout(False)
        Me._methodVariablesTab.ResumeLayout(False)
        Me._evaluationVariablesTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
