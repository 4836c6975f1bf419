Partial Class ConditionControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        _conditionReference = Nothing
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Private WithEvents _conditionGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _falseSecondsLabel As System.Windows.Forms.Label
    Private WithEvents _trueSecondsLabel As System.Windows.Forms.Label
    Private WithEvents _falseStabilizationPeriodTextBox As System.Windows.Forms.TextBox
    Private WithEvents _trueStabilizationPeriodTextBox As System.Windows.Forms.TextBox
    Private WithEvents _thenFalseComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _thenFalseLabel As System.Windows.Forms.Label
    Private WithEvents _offSetValueLabel1 As System.Windows.Forms.Label
    Private WithEvents _offSetLabel1 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeLabel2 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeLabel4 As System.Windows.Forms.Label
    Private WithEvents _offSetValueLabel2 As System.Windows.Forms.Label
    Private WithEvents _offsetLabel2 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeLabel3 As System.Windows.Forms.Label
    Private WithEvents _offsetValueTextBox2 As System.Windows.Forms.TextBox
    Private WithEvents _offSetTypeComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointComboBox4 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointLabel4 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeComboBox4 As System.Windows.Forms.ComboBox
    Private WithEvents _comparisionComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents _comparisionLabel2 As System.Windows.Forms.Label
    Private WithEvents _reportPointComboBox3 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointLabel3 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeComboBox3 As System.Windows.Forms.ComboBox
    Private WithEvents _logicalOperatorLabel As System.Windows.Forms.Label
    Private WithEvents _logicalOperatorComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _thenTrueComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _thenTrueLabel As System.Windows.Forms.Label
    Private WithEvents _additionalConditionCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _offsetValueTextBox1 As System.Windows.Forms.TextBox
    Private WithEvents _offSetTypeComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointLabel2 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents _comparisionComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents _comparisionLabel As System.Windows.Forms.Label
    Private WithEvents _reportPointComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents _reportPointLabel1 As System.Windows.Forms.Label
    Private WithEvents _conditionTypeComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents _ifLabel As System.Windows.Forms.Label
    Private WithEvents _constantValue1TextBox As System.Windows.Forms.TextBox
    Private WithEvents _constantValue2TextBox As System.Windows.Forms.TextBox
    Private WithEvents _flowCellComboBox4 As System.Windows.Forms.ComboBox
    Private WithEvents _flowCellLabel4 As System.Windows.Forms.Label
    Private WithEvents _flowCellComboBox3 As System.Windows.Forms.ComboBox
    Private WithEvents _flowCellLabel3 As System.Windows.Forms.Label
    Private WithEvents _flowCellComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents _FlowCellLabel2 As System.Windows.Forms.Label
    Private WithEvents _flowCellComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents _flowCellLabel1 As System.Windows.Forms.Label
    Private WithEvents AdditionalConditionPanel As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._conditionGroupBox = New System.Windows.Forms.GroupBox
        Me._constantValue1TextBox = New System.Windows.Forms.TextBox
        Me._falseSecondsLabel = New System.Windows.Forms.Label
        Me._trueSecondsLabel = New System.Windows.Forms.Label
        Me._falseStabilizationPeriodTextBox = New System.Windows.Forms.TextBox
        Me._trueStabilizationPeriodTextBox = New System.Windows.Forms.TextBox
        Me._thenFalseComboBox = New System.Windows.Forms.ComboBox
        Me._thenFalseLabel = New System.Windows.Forms.Label
        Me._offSetValueLabel1 = New System.Windows.Forms.Label
        Me._offSetLabel1 = New System.Windows.Forms.Label
        Me._conditionTypeLabel2 = New System.Windows.Forms.Label
        Me.AdditionalConditionPanel = New System.Windows.Forms.Panel
        Me._conditionTypeLabel4 = New System.Windows.Forms.Label
        Me._offSetValueLabel2 = New System.Windows.Forms.Label
        Me._offsetLabel2 = New System.Windows.Forms.Label
        Me._conditionTypeLabel3 = New System.Windows.Forms.Label
        Me._offsetValueTextBox2 = New System.Windows.Forms.TextBox
        Me._offSetTypeComboBox2 = New System.Windows.Forms.ComboBox
        Me._flowCellComboBox4 = New System.Windows.Forms.ComboBox
        Me._flowCellLabel4 = New System.Windows.Forms.Label
        Me._reportPointComboBox4 = New System.Windows.Forms.ComboBox
        Me._reportPointLabel4 = New System.Windows.Forms.Label
        Me._conditionTypeComboBox4 = New System.Windows.Forms.ComboBox
        Me._comparisionComboBox2 = New System.Windows.Forms.ComboBox
        Me._comparisionLabel2 = New System.Windows.Forms.Label
        Me._flowCellComboBox3 = New System.Windows.Forms.ComboBox
        Me._flowCellLabel3 = New System.Windows.Forms.Label
        Me._reportPointComboBox3 = New System.Windows.Forms.ComboBox
        Me._reportPointLabel3 = New System.Windows.Forms.Label
        Me._conditionTypeComboBox3 = New System.Windows.Forms.ComboBox
        Me._logicalOperatorLabel = New System.Windows.Forms.Label
        Me._logicalOperatorComboBox = New System.Windows.Forms.ComboBox
        Me._constantValue2TextBox = New System.Windows.Forms.TextBox
        Me._thenTrueComboBox = New System.Windows.Forms.ComboBox
        Me._thenTrueLabel = New System.Windows.Forms.Label
        Me._additionalConditionCheckBox = New System.Windows.Forms.CheckBox
        Me._offsetValueTextBox1 = New System.Windows.Forms.TextBox
        Me._flowCellComboBox2 = New System.Windows.Forms.ComboBox
        Me._FlowCellLabel2 = New System.Windows.Forms.Label
        Me._offSetTypeComboBox1 = New System.Windows.Forms.ComboBox
        Me._reportPointComboBox2 = New System.Windows.Forms.ComboBox
        Me._reportPointLabel2 = New System.Windows.Forms.Label
        Me._conditionTypeComboBox2 = New System.Windows.Forms.ComboBox
        Me._comparisionComboBox1 = New System.Windows.Forms.ComboBox
        Me._comparisionLabel = New System.Windows.Forms.Label
        Me._flowCellComboBox1 = New System.Windows.Forms.ComboBox
        Me._flowCellLabel1 = New System.Windows.Forms.Label
        Me._reportPointComboBox1 = New System.Windows.Forms.ComboBox
        Me._reportPointLabel1 = New System.Windows.Forms.Label
        Me._conditionTypeComboBox1 = New System.Windows.Forms.ComboBox
        Me._ifLabel = New System.Windows.Forms.Label
        Me._conditionGroupBox.SuspendLayout()
        Me.AdditionalConditionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_conditionGroupBox
        '
        Me._conditionGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._conditionGroupBox.Controls.Add(Me._constantValue1TextBox)
        Me._conditionGroupBox.Controls.Add(Me._falseSecondsLabel)
        Me._conditionGroupBox.Controls.Add(Me._trueSecondsLabel)
        Me._conditionGroupBox.Controls.Add(Me._falseStabilizationPeriodTextBox)
        Me._conditionGroupBox.Controls.Add(Me._trueStabilizationPeriodTextBox)
        Me._conditionGroupBox.Controls.Add(Me._thenFalseComboBox)
        Me._conditionGroupBox.Controls.Add(Me._thenFalseLabel)
        Me._conditionGroupBox.Controls.Add(Me._offSetValueLabel1)
        Me._conditionGroupBox.Controls.Add(Me._offSetLabel1)
        Me._conditionGroupBox.Controls.Add(Me._conditionTypeLabel2)
        Me._conditionGroupBox.Controls.Add(Me.AdditionalConditionPanel)
        Me._conditionGroupBox.Controls.Add(Me._thenTrueComboBox)
        Me._conditionGroupBox.Controls.Add(Me._thenTrueLabel)
        Me._conditionGroupBox.Controls.Add(Me._additionalConditionCheckBox)
        Me._conditionGroupBox.Controls.Add(Me._offsetValueTextBox1)
        Me._conditionGroupBox.Controls.Add(Me._flowCellComboBox2)
        Me._conditionGroupBox.Controls.Add(Me._FlowCellLabel2)
        Me._conditionGroupBox.Controls.Add(Me._offSetTypeComboBox1)
        Me._conditionGroupBox.Controls.Add(Me._reportPointComboBox2)
        Me._conditionGroupBox.Controls.Add(Me._reportPointLabel2)
        Me._conditionGroupBox.Controls.Add(Me._conditionTypeComboBox2)
        Me._conditionGroupBox.Controls.Add(Me._comparisionComboBox1)
        Me._conditionGroupBox.Controls.Add(Me._comparisionLabel)
        Me._conditionGroupBox.Controls.Add(Me._flowCellComboBox1)
        Me._conditionGroupBox.Controls.Add(Me._flowCellLabel1)
        Me._conditionGroupBox.Controls.Add(Me._reportPointComboBox1)
        Me._conditionGroupBox.Controls.Add(Me._reportPointLabel1)
        Me._conditionGroupBox.Controls.Add(Me._conditionTypeComboBox1)
        Me._conditionGroupBox.Controls.Add(Me._ifLabel)
        Me._conditionGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._conditionGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._conditionGroupBox.Name = "_conditionGroupBox"
        Me._conditionGroupBox.Size = New System.Drawing.Size(704, 528)
        Me._conditionGroupBox.TabIndex = 10
        Me._conditionGroupBox.TabStop = False
        Me._conditionGroupBox.Text = "Condition"
        '
        '_constantValue1TextBox
        '
        Me._constantValue1TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._constantValue1TextBox.Location = New System.Drawing.Point(584, 160)
        Me._constantValue1TextBox.Name = "_constantValue1TextBox"
        Me._constantValue1TextBox.Size = New System.Drawing.Size(64, 20)
        Me._constantValue1TextBox.TabIndex = 107
        '
        '_falseSecondsLabel
        '
        Me._falseSecondsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._falseSecondsLabel.Location = New System.Drawing.Point(472, 496)
        Me._falseSecondsLabel.Name = "_falseSecondsLabel"
        Me._falseSecondsLabel.Size = New System.Drawing.Size(32, 16)
        Me._falseSecondsLabel.TabIndex = 106
        Me._falseSecondsLabel.Text = "sec"
        '
        '_trueSecondsLabel
        '
        Me._trueSecondsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._trueSecondsLabel.Location = New System.Drawing.Point(472, 456)
        Me._trueSecondsLabel.Name = "_trueSecondsLabel"
        Me._trueSecondsLabel.Size = New System.Drawing.Size(32, 16)
        Me._trueSecondsLabel.TabIndex = 105
        Me._trueSecondsLabel.Text = "sec"
        '
        '_falseStabilizationPeriodTextBox
        '
        Me._falseStabilizationPeriodTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._falseStabilizationPeriodTextBox.Location = New System.Drawing.Point(392, 496)
        Me._falseStabilizationPeriodTextBox.Name = "_falseStabilizationPeriodTextBox"
        Me._falseStabilizationPeriodTextBox.Size = New System.Drawing.Size(72, 20)
        Me._falseStabilizationPeriodTextBox.TabIndex = 104
        '
        '_trueStabilizationPeriodTextBox
        '
        Me._trueStabilizationPeriodTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._trueStabilizationPeriodTextBox.Location = New System.Drawing.Point(392, 456)
        Me._trueStabilizationPeriodTextBox.Name = "_trueStabilizationPeriodTextBox"
        Me._trueStabilizationPeriodTextBox.Size = New System.Drawing.Size(72, 20)
        Me._trueStabilizationPeriodTextBox.TabIndex = 103
        '
        '_thenFalseComboBox
        '
        Me._thenFalseComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._thenFalseComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._thenFalseComboBox.Location = New System.Drawing.Point(168, 496)
        Me._thenFalseComboBox.Name = "_thenFalseComboBox"
        Me._thenFalseComboBox.Size = New System.Drawing.Size(208, 21)
        Me._thenFalseComboBox.TabIndex = 102
        '
        '_thenFalseLabel
        '
        Me._thenFalseLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._thenFalseLabel.Location = New System.Drawing.Point(8, 496)
        Me._thenFalseLabel.Name = "_thenFalseLabel"
        Me._thenFalseLabel.Size = New System.Drawing.Size(160, 16)
        Me._thenFalseLabel.TabIndex = 101
        Me._thenFalseLabel.Text = "If statement is false then:"
        '
        '_offSetValueLabel1
        '
        Me._offSetValueLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offSetValueLabel1.Location = New System.Drawing.Point(592, 112)
        Me._offSetValueLabel1.Name = "_offSetValueLabel1"
        Me._offSetValueLabel1.Size = New System.Drawing.Size(48, 16)
        Me._offSetValueLabel1.TabIndex = 100
        '
        '_offSetLabel1
        '
        Me._offSetLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offSetLabel1.Location = New System.Drawing.Point(544, 112)
        Me._offSetLabel1.Name = "_offSetLabel1"
        Me._offSetLabel1.Size = New System.Drawing.Size(32, 16)
        Me._offSetLabel1.TabIndex = 100
        '
        '_conditionTypeLabel2
        '
        Me._conditionTypeLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeLabel2.Location = New System.Drawing.Point(16, 112)
        Me._conditionTypeLabel2.Name = "_conditionTypeLabel2"
        Me._conditionTypeLabel2.Size = New System.Drawing.Size(136, 16)
        Me._conditionTypeLabel2.TabIndex = 100
        '
        'AdditionalConditionPanel
        '
        Me.AdditionalConditionPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdditionalConditionPanel.Controls.Add(Me._conditionTypeLabel4)
        Me.AdditionalConditionPanel.Controls.Add(Me._offSetValueLabel2)
        Me.AdditionalConditionPanel.Controls.Add(Me._offsetLabel2)
        Me.AdditionalConditionPanel.Controls.Add(Me._conditionTypeLabel3)
        Me.AdditionalConditionPanel.Controls.Add(Me._offsetValueTextBox2)
        Me.AdditionalConditionPanel.Controls.Add(Me._offSetTypeComboBox2)
        Me.AdditionalConditionPanel.Controls.Add(Me._flowCellComboBox4)
        Me.AdditionalConditionPanel.Controls.Add(Me._flowCellLabel4)
        Me.AdditionalConditionPanel.Controls.Add(Me._reportPointComboBox4)
        Me.AdditionalConditionPanel.Controls.Add(Me._reportPointLabel4)
        Me.AdditionalConditionPanel.Controls.Add(Me._conditionTypeComboBox4)
        Me.AdditionalConditionPanel.Controls.Add(Me._comparisionComboBox2)
        Me.AdditionalConditionPanel.Controls.Add(Me._comparisionLabel2)
        Me.AdditionalConditionPanel.Controls.Add(Me._flowCellComboBox3)
        Me.AdditionalConditionPanel.Controls.Add(Me._flowCellLabel3)
        Me.AdditionalConditionPanel.Controls.Add(Me._reportPointComboBox3)
        Me.AdditionalConditionPanel.Controls.Add(Me._reportPointLabel3)
        Me.AdditionalConditionPanel.Controls.Add(Me._conditionTypeComboBox3)
        Me.AdditionalConditionPanel.Controls.Add(Me._logicalOperatorLabel)
        Me.AdditionalConditionPanel.Controls.Add(Me._logicalOperatorComboBox)
        Me.AdditionalConditionPanel.Controls.Add(Me._constantValue2TextBox)
        Me.AdditionalConditionPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me.AdditionalConditionPanel.Location = New System.Drawing.Point(8, 200)
        Me.AdditionalConditionPanel.Name = "AdditionalConditionPanel"
        Me.AdditionalConditionPanel.Size = New System.Drawing.Size(688, 248)
        Me.AdditionalConditionPanel.TabIndex = 10
        '
        '_conditionTypeLabel4
        '
        Me._conditionTypeLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeLabel4.Location = New System.Drawing.Point(8, 176)
        Me._conditionTypeLabel4.Name = "_conditionTypeLabel4"
        Me._conditionTypeLabel4.Size = New System.Drawing.Size(136, 16)
        Me._conditionTypeLabel4.TabIndex = 100
        '
        '_offSetValueLabel2
        '
        Me._offSetValueLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offSetValueLabel2.Location = New System.Drawing.Point(616, 192)
        Me._offSetValueLabel2.Name = "_offSetValueLabel2"
        Me._offSetValueLabel2.Size = New System.Drawing.Size(48, 16)
        Me._offSetValueLabel2.TabIndex = 100
        '
        '_offsetLabel2
        '
        Me._offsetLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offsetLabel2.Location = New System.Drawing.Point(560, 192)
        Me._offsetLabel2.Name = "_offsetLabel2"
        Me._offsetLabel2.Size = New System.Drawing.Size(32, 16)
        Me._offsetLabel2.TabIndex = 100
        '
        '_conditionTypeLabel3
        '
        Me._conditionTypeLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeLabel3.Location = New System.Drawing.Point(8, 64)
        Me._conditionTypeLabel3.Name = "_conditionTypeLabel3"
        Me._conditionTypeLabel3.Size = New System.Drawing.Size(136, 16)
        Me._conditionTypeLabel3.TabIndex = 100
        '
        '_offsetValueTextBox2
        '
        Me._offsetValueTextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offsetValueTextBox2.Location = New System.Drawing.Point(608, 216)
        Me._offsetValueTextBox2.Name = "_offsetValueTextBox2"
        Me._offsetValueTextBox2.Size = New System.Drawing.Size(64, 20)
        Me._offsetValueTextBox2.TabIndex = 20
        '
        '_offSetTypeComboBox2
        '
        Me._offSetTypeComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._offSetTypeComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offSetTypeComboBox2.Location = New System.Drawing.Point(560, 215)
        Me._offSetTypeComboBox2.Name = "_offSetTypeComboBox2"
        Me._offSetTypeComboBox2.Size = New System.Drawing.Size(40, 21)
        Me._offSetTypeComboBox2.TabIndex = 19
        '
        '_flowCellComboBox4
        '
        Me._flowCellComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowCellComboBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellComboBox4.ItemHeight = 13
        Me._flowCellComboBox4.Location = New System.Drawing.Point(392, 215)
        Me._flowCellComboBox4.Name = "_flowCellComboBox4"
        Me._flowCellComboBox4.Size = New System.Drawing.Size(96, 21)
        Me._flowCellComboBox4.TabIndex = 18
        '
        '_flowCellLabel4
        '
        Me._flowCellLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellLabel4.Location = New System.Drawing.Point(392, 184)
        Me._flowCellLabel4.Name = "_flowCellLabel4"
        Me._flowCellLabel4.Size = New System.Drawing.Size(96, 16)
        Me._flowCellLabel4.TabIndex = 100
        Me._flowCellLabel4.Text = "Flow cell:"
        '
        '_reportPointComboBox4
        '
        Me._reportPointComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reportPointComboBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointComboBox4.ItemHeight = 13
        Me._reportPointComboBox4.Location = New System.Drawing.Point(192, 215)
        Me._reportPointComboBox4.Name = "_reportPointComboBox4"
        Me._reportPointComboBox4.Size = New System.Drawing.Size(120, 21)
        Me._reportPointComboBox4.TabIndex = 17
        '
        '_reportPointLabel4
        '
        Me._reportPointLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointLabel4.Location = New System.Drawing.Point(200, 184)
        Me._reportPointLabel4.Name = "_reportPointLabel4"
        Me._reportPointLabel4.Size = New System.Drawing.Size(120, 16)
        Me._reportPointLabel4.TabIndex = 100
        Me._reportPointLabel4.Text = "For Report Point:"
        '
        '_conditionTypeComboBox4
        '
        Me._conditionTypeComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._conditionTypeComboBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeComboBox4.Location = New System.Drawing.Point(8, 215)
        Me._conditionTypeComboBox4.Name = "_conditionTypeComboBox4"
        Me._conditionTypeComboBox4.Size = New System.Drawing.Size(136, 21)
        Me._conditionTypeComboBox4.TabIndex = 16
        '
        '_comparisionComboBox2
        '
        Me._comparisionComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._comparisionComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._comparisionComboBox2.Location = New System.Drawing.Point(8, 144)
        Me._comparisionComboBox2.Name = "_comparisionComboBox2"
        Me._comparisionComboBox2.Size = New System.Drawing.Size(88, 21)
        Me._comparisionComboBox2.TabIndex = 15
        '
        '_comparisionLabel2
        '
        Me._comparisionLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._comparisionLabel2.Location = New System.Drawing.Point(8, 120)
        Me._comparisionLabel2.Name = "_comparisionLabel2"
        Me._comparisionLabel2.Size = New System.Drawing.Size(88, 16)
        Me._comparisionLabel2.TabIndex = 100
        Me._comparisionLabel2.Text = "Comparison:"
        '
        '_flowCellComboBox3
        '
        Me._flowCellComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowCellComboBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellComboBox3.Location = New System.Drawing.Point(392, 88)
        Me._flowCellComboBox3.Name = "_flowCellComboBox3"
        Me._flowCellComboBox3.Size = New System.Drawing.Size(96, 21)
        Me._flowCellComboBox3.TabIndex = 14
        '
        '_flowCellLabel3
        '
        Me._flowCellLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellLabel3.Location = New System.Drawing.Point(392, 64)
        Me._flowCellLabel3.Name = "_flowCellLabel3"
        Me._flowCellLabel3.Size = New System.Drawing.Size(96, 16)
        Me._flowCellLabel3.TabIndex = 100
        Me._flowCellLabel3.Text = "Flow cell:"
        '
        '_reportPointComboBox3
        '
        Me._reportPointComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reportPointComboBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointComboBox3.Location = New System.Drawing.Point(200, 88)
        Me._reportPointComboBox3.Name = "_reportPointComboBox3"
        Me._reportPointComboBox3.Size = New System.Drawing.Size(120, 21)
        Me._reportPointComboBox3.TabIndex = 13
        '
        '_reportPointLabel3
        '
        Me._reportPointLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointLabel3.Location = New System.Drawing.Point(200, 64)
        Me._reportPointLabel3.Name = "_reportPointLabel3"
        Me._reportPointLabel3.Size = New System.Drawing.Size(120, 16)
        Me._reportPointLabel3.TabIndex = 100
        Me._reportPointLabel3.Text = "For Report Point:"
        '
        '_conditionTypeComboBox3
        '
        Me._conditionTypeComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._conditionTypeComboBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeComboBox3.Location = New System.Drawing.Point(8, 88)
        Me._conditionTypeComboBox3.Name = "_conditionTypeComboBox3"
        Me._conditionTypeComboBox3.Size = New System.Drawing.Size(136, 21)
        Me._conditionTypeComboBox3.TabIndex = 12
        '
        '_logicalOperatorLabel
        '
        Me._logicalOperatorLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._logicalOperatorLabel.Location = New System.Drawing.Point(8, 8)
        Me._logicalOperatorLabel.Name = "_logicalOperatorLabel"
        Me._logicalOperatorLabel.Size = New System.Drawing.Size(120, 16)
        Me._logicalOperatorLabel.TabIndex = 100
        Me._logicalOperatorLabel.Text = "Logical Operator:"
        '
        '_logicalOperatorComboBox
        '
        Me._logicalOperatorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._logicalOperatorComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._logicalOperatorComboBox.Location = New System.Drawing.Point(8, 32)
        Me._logicalOperatorComboBox.Name = "_logicalOperatorComboBox"
        Me._logicalOperatorComboBox.Size = New System.Drawing.Size(64, 21)
        Me._logicalOperatorComboBox.TabIndex = 11
        '
        '_constantValue2TextBox
        '
        Me._constantValue2TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._constantValue2TextBox.Location = New System.Drawing.Point(608, 152)
        Me._constantValue2TextBox.Name = "_constantValue2TextBox"
        Me._constantValue2TextBox.Size = New System.Drawing.Size(64, 20)
        Me._constantValue2TextBox.TabIndex = 108
        '
        '_thenTrueComboBox
        '
        Me._thenTrueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._thenTrueComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._thenTrueComboBox.Location = New System.Drawing.Point(168, 456)
        Me._thenTrueComboBox.Name = "_thenTrueComboBox"
        Me._thenTrueComboBox.Size = New System.Drawing.Size(208, 21)
        Me._thenTrueComboBox.TabIndex = 21
        '
        '_thenTrueLabel
        '
        Me._thenTrueLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._thenTrueLabel.Location = New System.Drawing.Point(8, 464)
        Me._thenTrueLabel.Name = "_thenTrueLabel"
        Me._thenTrueLabel.Size = New System.Drawing.Size(160, 16)
        Me._thenTrueLabel.TabIndex = 100
        Me._thenTrueLabel.Text = "If statement is true then:"
        '
        '_additionalConditionCheckBox
        '
        Me._additionalConditionCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._additionalConditionCheckBox.Location = New System.Drawing.Point(16, 176)
        Me._additionalConditionCheckBox.Name = "_additionalConditionCheckBox"
        Me._additionalConditionCheckBox.Size = New System.Drawing.Size(168, 24)
        Me._additionalConditionCheckBox.TabIndex = 9
        Me._additionalConditionCheckBox.Text = "Use additional condition"
        '
        '_offsetValueTextBox1
        '
        Me._offsetValueTextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offsetValueTextBox1.Location = New System.Drawing.Point(584, 136)
        Me._offsetValueTextBox1.Name = "_offsetValueTextBox1"
        Me._offsetValueTextBox1.Size = New System.Drawing.Size(64, 20)
        Me._offsetValueTextBox1.TabIndex = 8
        '
        '_flowCellComboBox2
        '
        Me._flowCellComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowCellComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellComboBox2.Location = New System.Drawing.Point(392, 136)
        Me._flowCellComboBox2.Name = "_flowCellComboBox2"
        Me._flowCellComboBox2.Size = New System.Drawing.Size(96, 21)
        Me._flowCellComboBox2.TabIndex = 6
        '
        '_FlowCellLabel2
        '
        Me._FlowCellLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._FlowCellLabel2.Location = New System.Drawing.Point(392, 112)
        Me._FlowCellLabel2.Name = "_FlowCellLabel2"
        Me._FlowCellLabel2.Size = New System.Drawing.Size(96, 16)
        Me._FlowCellLabel2.TabIndex = 100
        Me._FlowCellLabel2.Text = "Flow cell:"
        '
        '_offSetTypeComboBox1
        '
        Me._offSetTypeComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._offSetTypeComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._offSetTypeComboBox1.Location = New System.Drawing.Point(536, 136)
        Me._offSetTypeComboBox1.Name = "_offSetTypeComboBox1"
        Me._offSetTypeComboBox1.Size = New System.Drawing.Size(40, 21)
        Me._offSetTypeComboBox1.TabIndex = 7
        '
        '_reportPointComboBox2
        '
        Me._reportPointComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reportPointComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointComboBox2.Location = New System.Drawing.Point(192, 136)
        Me._reportPointComboBox2.Name = "_reportPointComboBox2"
        Me._reportPointComboBox2.Size = New System.Drawing.Size(120, 21)
        Me._reportPointComboBox2.TabIndex = 5
        '
        '_reportPointLabel2
        '
        Me._reportPointLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointLabel2.Location = New System.Drawing.Point(192, 112)
        Me._reportPointLabel2.Name = "_reportPointLabel2"
        Me._reportPointLabel2.Size = New System.Drawing.Size(120, 16)
        Me._reportPointLabel2.TabIndex = 100
        Me._reportPointLabel2.Text = "For Report Point:"
        '
        '_conditionTypeComboBox2
        '
        Me._conditionTypeComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._conditionTypeComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeComboBox2.Location = New System.Drawing.Point(16, 136)
        Me._conditionTypeComboBox2.Name = "_conditionTypeComboBox2"
        Me._conditionTypeComboBox2.Size = New System.Drawing.Size(136, 21)
        Me._conditionTypeComboBox2.TabIndex = 4
        '
        '_comparisionComboBox1
        '
        Me._comparisionComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._comparisionComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._comparisionComboBox1.Location = New System.Drawing.Point(16, 88)
        Me._comparisionComboBox1.Name = "_comparisionComboBox1"
        Me._comparisionComboBox1.Size = New System.Drawing.Size(88, 21)
        Me._comparisionComboBox1.TabIndex = 3
        '
        '_comparisionLabel
        '
        Me._comparisionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._comparisionLabel.Location = New System.Drawing.Point(8, 64)
        Me._comparisionLabel.Name = "_comparisionLabel"
        Me._comparisionLabel.Size = New System.Drawing.Size(88, 16)
        Me._comparisionLabel.TabIndex = 100
        Me._comparisionLabel.Text = "Comparison:"
        '
        '_flowCellComboBox1
        '
        Me._flowCellComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowCellComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellComboBox1.Location = New System.Drawing.Point(384, 40)
        Me._flowCellComboBox1.Name = "_flowCellComboBox1"
        Me._flowCellComboBox1.Size = New System.Drawing.Size(96, 21)
        Me._flowCellComboBox1.TabIndex = 2
        '
        '_flowCellLabel1
        '
        Me._flowCellLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowCellLabel1.Location = New System.Drawing.Point(384, 24)
        Me._flowCellLabel1.Name = "_flowCellLabel1"
        Me._flowCellLabel1.Size = New System.Drawing.Size(96, 16)
        Me._flowCellLabel1.TabIndex = 100
        Me._flowCellLabel1.Text = "Flow cell:"
        '
        '_reportPointComboBox1
        '
        Me._reportPointComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reportPointComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointComboBox1.Location = New System.Drawing.Point(192, 40)
        Me._reportPointComboBox1.Name = "_reportPointComboBox1"
        Me._reportPointComboBox1.Size = New System.Drawing.Size(120, 21)
        Me._reportPointComboBox1.TabIndex = 1
        '
        '_reportPointLabel1
        '
        Me._reportPointLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointLabel1.Location = New System.Drawing.Point(192, 24)
        Me._reportPointLabel1.Name = "_reportPointLabel1"
        Me._reportPointLabel1.Size = New System.Drawing.Size(120, 16)
        Me._reportPointLabel1.TabIndex = 100
        Me._reportPointLabel1.Text = "For Report Point:"
        '
        '_conditionTypeComboBox1
        '
        Me._conditionTypeComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._conditionTypeComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._conditionTypeComboBox1.Location = New System.Drawing.Point(16, 40)
        Me._conditionTypeComboBox1.Name = "_conditionTypeComboBox1"
        Me._conditionTypeComboBox1.Size = New System.Drawing.Size(136, 21)
        Me._conditionTypeComboBox1.TabIndex = 0
        '
        '_ifLabel
        '
        Me._ifLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._ifLabel.Location = New System.Drawing.Point(16, 24)
        Me._ifLabel.Name = "_ifLabel"
        Me._ifLabel.Size = New System.Drawing.Size(136, 16)
        Me._ifLabel.TabIndex = 100
        Me._ifLabel.Text = "If:"
        '
        'ConditionControl
        '
        Me.Controls.Add(Me._conditionGroupBox)
        Me.Name = "ConditionControl"
        Me.Size = New System.Drawing.Size(720, 544)
        Me._conditionGroupBox.ResumeLayout(False)
        Me._conditionGroupBox.PerformLayout()
        Me.AdditionalConditionPanel.ResumeLayout(False)
        Me.AdditionalConditionPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
