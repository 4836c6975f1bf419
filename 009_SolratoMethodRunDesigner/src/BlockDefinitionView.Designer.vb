Partial Class BlockDefinitionView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents _buttonIconsImageList As System.Windows.Forms.ImageList
    Friend WithEvents _newBlockButton As System.Windows.Forms.Button
    Friend WithEvents _removeBlockButton As System.Windows.Forms.Button
    Friend WithEvents _moveBlockUpButton As System.Windows.Forms.Button
    Friend WithEvents _moveBlockDownButton As System.Windows.Forms.Button
    Friend WithEvents _blockNameLabel As System.Windows.Forms.Label
    Friend WithEvents _blockNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _blockTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _blockModifieresGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _beforeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _afterCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _timesSuffixLabel2 As System.Windows.Forms.Label
    Friend WithEvents _InOrderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _freqDistrRadioButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents _timesSuffixLabel1 As System.Windows.Forms.Label
    Friend WithEvents _cyclesSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents _distributionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _stepRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _randomRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _frequencyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _frequencyNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _distributionNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _imageList As System.Windows.Forms.ImageList
    Friend WithEvents _blockTypesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _reoccurringInComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _blockDetailsPanelPanel As System.Windows.Forms.Panel
    Friend WithEvents SettingsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _connectToCycleComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _refreshCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _temperatureLabel As System.Windows.Forms.Label
    Private WithEvents _normalizeOnTemperatureChangeCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _baseSettingsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _numberOfReplicates As System.Windows.Forms.GroupBox
    Private WithEvents _repeatAssayStepCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _timesNumericUpDown As System.Windows.Forms.NumericUpDown
    Private WithEvents _blockLayoutControl As BlockLayoutControl
    Private WithEvents _copyAssayStepButton As System.Windows.Forms.Button
    Private WithEvents _bufferChangeLabel As System.Windows.Forms.Label
    Private WithEvents _bufferChangeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _simulateCycleRunList As System.Windows.Forms.Button
    Private WithEvents _temperatureTextBox As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BlockDefinitionView))
        Me._newBlockButton = New System.Windows.Forms.Button
        Me._buttonIconsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._removeBlockButton = New System.Windows.Forms.Button
        Me._moveBlockUpButton = New System.Windows.Forms.Button
        Me._moveBlockDownButton = New System.Windows.Forms.Button
        Me._blockNameLabel = New System.Windows.Forms.Label
        Me._blockNameTextBox = New System.Windows.Forms.TextBox
        Me._blockTypeLabel = New System.Windows.Forms.Label
        Me._blockModifieresGroupBox = New System.Windows.Forms.GroupBox
        Me._repeatAssayStepCheckBox = New System.Windows.Forms.CheckBox
        Me._reoccurringInComboBox = New System.Windows.Forms.ComboBox
        Me._freqDistrRadioButtonPanel = New System.Windows.Forms.Panel
        Me._frequencyNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me._distributionNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me._frequencyRadioButton = New System.Windows.Forms.RadioButton
        Me._timesSuffixLabel1 = New System.Windows.Forms.Label
        Me._cyclesSuffixLabel = New System.Windows.Forms.Label
        Me._distributionRadioButton = New System.Windows.Forms.RadioButton
        Me._beforeCheckBox = New System.Windows.Forms.CheckBox
        Me._afterCheckBox = New System.Windows.Forms.CheckBox
        Me._InOrderRadioButton = New System.Windows.Forms.RadioButton
        Me._stepRadioButton = New System.Windows.Forms.RadioButton
        Me._randomRadioButton = New System.Windows.Forms.RadioButton
        Me._timesSuffixLabel2 = New System.Windows.Forms.Label
        Me._timesNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._blockTypesComboBox = New System.Windows.Forms.ComboBox
        Me._blockDetailsPanelPanel = New System.Windows.Forms.Panel
        Me._numberOfReplicates = New System.Windows.Forms.GroupBox
        Me._baseSettingsGroupBox = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._connectToCycleComboBox = New System.Windows.Forms.ComboBox
        Me.SettingsGroupBox = New System.Windows.Forms.GroupBox
        Me._temperatureTextBox = New System.Windows.Forms.TextBox
        Me._bufferChangeComboBox = New System.Windows.Forms.ComboBox
        Me._bufferChangeLabel = New System.Windows.Forms.Label
        Me._normalizeOnTemperatureChangeCheckBox = New System.Windows.Forms.CheckBox
        Me._temperatureLabel = New System.Windows.Forms.Label
        Me._refreshCheckBox = New System.Windows.Forms.CheckBox
        Me._copyAssayStepButton = New System.Windows.Forms.Button
        Me._simulateCycleRunList = New System.Windows.Forms.Button
        Me._blockLayoutControl = New BlockLayoutControl
        Me._blockModifieresGroupBox.SuspendLayout()
        Me._freqDistrRadioButtonPanel.SuspendLayout()
        CType(Me._frequencyNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._distributionNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._timesNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._blockDetailsPanelPanel.SuspendLayout()
        Me._numberOfReplicates.SuspendLayout()
        Me._baseSettingsGroupBox.SuspendLayout()
        Me.SettingsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_newBlockButton
        '
        Me._newBlockButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._newBlockButton.ImageIndex = 0
        Me._newBlockButton.ImageList = Me._buttonIconsImageList
        Me._newBlockButton.Location = New System.Drawing.Point(3, 8)
        Me._newBlockButton.Name = "_newBlockButton"
        Me._newBlockButton.Size = New System.Drawing.Size(100, 24)
        Me._newBlockButton.TabIndex = 0
        Me._newBlockButton.Text = "New"
        Me._newBlockButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._newBlockButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_buttonIconsImageList
        '
        Me._buttonIconsImageList.ImageStream = CType(resources.GetObject("_buttonIconsImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._buttonIconsImageList.TransparentColor = System.Drawing.Color.Transparent
        Me._buttonIconsImageList.Images.SetKeyName(0, "Plus 16x16.ico")
        Me._buttonIconsImageList.Images.SetKeyName(1, "Delete 16x16.ico")
        Me._buttonIconsImageList.Images.SetKeyName(2, "Copy 16x16.ico")
        Me._buttonIconsImageList.Images.SetKeyName(3, "Up.ico")
        Me._buttonIconsImageList.Images.SetKeyName(4, "Down.ico")
        Me._buttonIconsImageList.Images.SetKeyName(5, "Rename 16x16.ico")
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        Me._imageList.Images.SetKeyName(4, "")
        Me._imageList.Images.SetKeyName(5, "")
        Me._imageList.Images.SetKeyName(6, "")
        '
        '_removeBlockButton
        '
        Me._removeBlockButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._removeBlockButton.ImageIndex = 1
        Me._removeBlockButton.ImageList = Me._buttonIconsImageList
        Me._removeBlockButton.Location = New System.Drawing.Point(3, 37)
        Me._removeBlockButton.Name = "_removeBlockButton"
        Me._removeBlockButton.Size = New System.Drawing.Size(100, 24)
        Me._removeBlockButton.TabIndex = 1
        Me._removeBlockButton.Text = "Delete"
        Me._removeBlockButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_moveBlockUpButton
        '
        Me._moveBlockUpButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveBlockUpButton.ImageIndex = 3
        Me._moveBlockUpButton.ImageList = Me._buttonIconsImageList
        Me._moveBlockUpButton.Location = New System.Drawing.Point(3, 125)
        Me._moveBlockUpButton.Name = "_moveBlockUpButton"
        Me._moveBlockUpButton.Size = New System.Drawing.Size(100, 24)
        Me._moveBlockUpButton.TabIndex = 3
        Me._moveBlockUpButton.Text = "Move Up"
        Me._moveBlockUpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_moveBlockDownButton
        '
        Me._moveBlockDownButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveBlockDownButton.ImageIndex = 4
        Me._moveBlockDownButton.ImageList = Me._buttonIconsImageList
        Me._moveBlockDownButton.Location = New System.Drawing.Point(3, 154)
        Me._moveBlockDownButton.Name = "_moveBlockDownButton"
        Me._moveBlockDownButton.Size = New System.Drawing.Size(100, 24)
        Me._moveBlockDownButton.TabIndex = 4
        Me._moveBlockDownButton.Text = "Move Down"
        Me._moveBlockDownButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_blockNameLabel
        '
        Me._blockNameLabel.AutoSize = True
        Me._blockNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._blockNameLabel.Location = New System.Drawing.Point(6, 25)
        Me._blockNameLabel.Name = "_blockNameLabel"
        Me._blockNameLabel.Size = New System.Drawing.Size(38, 13)
        Me._blockNameLabel.TabIndex = 0
        Me._blockNameLabel.Text = "Name:"
        Me._blockNameLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        '_blockNameTextBox
        '
        Me._blockNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._blockNameTextBox.Location = New System.Drawing.Point(96, 22)
        Me._blockNameTextBox.Name = "_blockNameTextBox"
        Me._blockNameTextBox.Size = New System.Drawing.Size(176, 20)
        Me._blockNameTextBox.TabIndex = 1
        '
        '_blockTypeLabel
        '
        Me._blockTypeLabel.AutoSize = True
        Me._blockTypeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._blockTypeLabel.Location = New System.Drawing.Point(6, 51)
        Me._blockTypeLabel.Name = "_blockTypeLabel"
        Me._blockTypeLabel.Size = New System.Drawing.Size(49, 13)
        Me._blockTypeLabel.TabIndex = 2
        Me._blockTypeLabel.Text = "Purpose:"
        Me._blockTypeLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        '_blockModifieresGroupBox
        '
        Me._blockModifieresGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._blockModifieresGroupBox.Controls.Add(Me._repeatAssayStepCheckBox)
        Me._blockModifieresGroupBox.Controls.Add(Me._reoccurringInComboBox)
        Me._blockModifieresGroupBox.Controls.Add(Me._freqDistrRadioButtonPanel)
        Me._blockModifieresGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._blockModifieresGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._blockModifieresGroupBox.Location = New System.Drawing.Point(304, 16)
        Me._blockModifieresGroupBox.Name = "_blockModifieresGroupBox"
        Me._blockModifieresGroupBox.Size = New System.Drawing.Size(488, 132)
        Me._blockModifieresGroupBox.TabIndex = 2
        Me._blockModifieresGroupBox.TabStop = False
        Me._blockModifieresGroupBox.Text = "Recurrence"
        '
        '_repeatAssayStepCheckBox
        '
        Me._repeatAssayStepCheckBox.AutoSize = True
        Me._repeatAssayStepCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._repeatAssayStepCheckBox.Location = New System.Drawing.Point(16, 24)
        Me._repeatAssayStepCheckBox.Name = "_repeatAssayStepCheckBox"
        Me._repeatAssayStepCheckBox.Size = New System.Drawing.Size(147, 17)
        Me._repeatAssayStepCheckBox.TabIndex = 0
        Me._repeatAssayStepCheckBox.Text = "Repeat assay step within:"
        '
        '_reoccurringInComboBox
        '
        Me._reoccurringInComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reoccurringInComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reoccurringInComboBox.Location = New System.Drawing.Point(166, 22)
        Me._reoccurringInComboBox.Name = "_reoccurringInComboBox"
        Me._reoccurringInComboBox.Size = New System.Drawing.Size(160, 21)
        Me._reoccurringInComboBox.TabIndex = 1
        '
        '_freqDistrRadioButtonPanel
        '
        Me._freqDistrRadioButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._frequencyNumericUpDown)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._distributionNumericUpDown)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._frequencyRadioButton)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._timesSuffixLabel1)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._cyclesSuffixLabel)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._distributionRadioButton)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._beforeCheckBox)
        Me._freqDistrRadioButtonPanel.Controls.Add(Me._afterCheckBox)
        Me._freqDistrRadioButtonPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._freqDistrRadioButtonPanel.Location = New System.Drawing.Point(32, 47)
        Me._freqDistrRadioButtonPanel.Name = "_freqDistrRadioButtonPanel"
        Me._freqDistrRadioButtonPanel.Size = New System.Drawing.Size(440, 77)
        Me._freqDistrRadioButtonPanel.TabIndex = 2
        '
        '_frequencyNumericUpDown
        '
        Me._frequencyNumericUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frequencyNumericUpDown.Location = New System.Drawing.Point(134, 6)
        Me._frequencyNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._frequencyNumericUpDown.Name = "_frequencyNumericUpDown"
        Me._frequencyNumericUpDown.Size = New System.Drawing.Size(48, 19)
        Me._frequencyNumericUpDown.TabIndex = 2
        Me._frequencyNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        '_distributionNumericUpDown
        '
        Me._distributionNumericUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._distributionNumericUpDown.Location = New System.Drawing.Point(134, 31)
        Me._distributionNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._distributionNumericUpDown.Name = "_distributionNumericUpDown"
        Me._distributionNumericUpDown.Size = New System.Drawing.Size(48, 19)
        Me._distributionNumericUpDown.TabIndex = 4
        Me._distributionNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        '_frequencyRadioButton
        '
        Me._frequencyRadioButton.AutoSize = True
        Me._frequencyRadioButton.BackColor = System.Drawing.SystemColors.Control
        Me._frequencyRadioButton.Location = New System.Drawing.Point(3, 6)
        Me._frequencyRadioButton.Name = "_frequencyRadioButton"
        Me._frequencyRadioButton.Size = New System.Drawing.Size(52, 17)
        Me._frequencyRadioButton.TabIndex = 0
        Me._frequencyRadioButton.Text = "Every"
        Me._frequencyRadioButton.UseVisualStyleBackColor = False
        '
        '_timesSuffixLabel1
        '
        Me._timesSuffixLabel1.AutoSize = True
        Me._timesSuffixLabel1.BackColor = System.Drawing.SystemColors.Control
        Me._timesSuffixLabel1.Location = New System.Drawing.Point(188, 33)
        Me._timesSuffixLabel1.Name = "_timesSuffixLabel1"
        Me._timesSuffixLabel1.Size = New System.Drawing.Size(100, 13)
        Me._timesSuffixLabel1.TabIndex = 5
        Me._timesSuffixLabel1.Text = "occurrences evenly"
        Me._timesSuffixLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cyclesSuffixLabel
        '
        Me._cyclesSuffixLabel.AutoSize = True
        Me._cyclesSuffixLabel.BackColor = System.Drawing.SystemColors.Control
        Me._cyclesSuffixLabel.Location = New System.Drawing.Point(188, 8)
        Me._cyclesSuffixLabel.Name = "_cyclesSuffixLabel"
        Me._cyclesSuffixLabel.Size = New System.Drawing.Size(32, 13)
        Me._cyclesSuffixLabel.TabIndex = 3
        Me._cyclesSuffixLabel.Text = "cycle"
        Me._cyclesSuffixLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_distributionRadioButton
        '
        Me._distributionRadioButton.AutoSize = True
        Me._distributionRadioButton.BackColor = System.Drawing.SystemColors.Control
        Me._distributionRadioButton.Location = New System.Drawing.Point(3, 31)
        Me._distributionRadioButton.Name = "_distributionRadioButton"
        Me._distributionRadioButton.Size = New System.Drawing.Size(69, 17)
        Me._distributionRadioButton.TabIndex = 1
        Me._distributionRadioButton.Text = "Distribute"
        Me._distributionRadioButton.UseVisualStyleBackColor = False
        '
        '_beforeCheckBox
        '
        Me._beforeCheckBox.AutoSize = True
        Me._beforeCheckBox.Location = New System.Drawing.Point(3, 56)
        Me._beforeCheckBox.Name = "_beforeCheckBox"
        Me._beforeCheckBox.Size = New System.Drawing.Size(145, 17)
        Me._beforeCheckBox.TabIndex = 6
        Me._beforeCheckBox.Text = "Run assay step once first"
        '
        '_afterCheckBox
        '
        Me._afterCheckBox.AutoSize = True
        Me._afterCheckBox.Location = New System.Drawing.Point(191, 56)
        Me._afterCheckBox.Name = "_afterCheckBox"
        Me._afterCheckBox.Size = New System.Drawing.Size(145, 17)
        Me._afterCheckBox.TabIndex = 7
        Me._afterCheckBox.Text = "Run assay step once last"
        '
        '_InOrderRadioButton
        '
        Me._InOrderRadioButton.AutoSize = True
        Me._InOrderRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._InOrderRadioButton.Location = New System.Drawing.Point(35, 72)
        Me._InOrderRadioButton.Name = "_InOrderRadioButton"
        Me._InOrderRadioButton.Size = New System.Drawing.Size(111, 17)
        Me._InOrderRadioButton.TabIndex = 3
        Me._InOrderRadioButton.Text = "Order (1,1,2,2,3,3)"
        '
        '_stepRadioButton
        '
        Me._stepRadioButton.AutoSize = True
        Me._stepRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._stepRadioButton.Location = New System.Drawing.Point(35, 49)
        Me._stepRadioButton.Name = "_stepRadioButton"
        Me._stepRadioButton.Size = New System.Drawing.Size(136, 17)
        Me._stepRadioButton.TabIndex = 2
        Me._stepRadioButton.Text = "As entered (1,2,3,1,2,3)"
        '
        '_randomRadioButton
        '
        Me._randomRadioButton.AutoSize = True
        Me._randomRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._randomRadioButton.Location = New System.Drawing.Point(35, 95)
        Me._randomRadioButton.Name = "_randomRadioButton"
        Me._randomRadioButton.Size = New System.Drawing.Size(65, 17)
        Me._randomRadioButton.TabIndex = 4
        Me._randomRadioButton.Text = "Random"
        '
        '_timesSuffixLabel2
        '
        Me._timesSuffixLabel2.AutoSize = True
        Me._timesSuffixLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._timesSuffixLabel2.Location = New System.Drawing.Point(72, 24)
        Me._timesSuffixLabel2.Name = "_timesSuffixLabel2"
        Me._timesSuffixLabel2.Size = New System.Drawing.Size(31, 13)
        Me._timesSuffixLabel2.TabIndex = 1
        Me._timesSuffixLabel2.Text = "times"
        Me._timesSuffixLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_timesNumericUpDown
        '
        Me._timesNumericUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._timesNumericUpDown.Location = New System.Drawing.Point(16, 22)
        Me._timesNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._timesNumericUpDown.Name = "_timesNumericUpDown"
        Me._timesNumericUpDown.Size = New System.Drawing.Size(48, 20)
        Me._timesNumericUpDown.TabIndex = 0
        Me._timesNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        '_blockTypesComboBox
        '
        Me._blockTypesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._blockTypesComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._blockTypesComboBox.Location = New System.Drawing.Point(96, 48)
        Me._blockTypesComboBox.Name = "_blockTypesComboBox"
        Me._blockTypesComboBox.Size = New System.Drawing.Size(176, 21)
        Me._blockTypesComboBox.TabIndex = 3
        '
        '_blockDetailsPanelPanel
        '
        Me._blockDetailsPanelPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._blockDetailsPanelPanel.Controls.Add(Me._numberOfReplicates)
        Me._blockDetailsPanelPanel.Controls.Add(Me._baseSettingsGroupBox)
        Me._blockDetailsPanelPanel.Controls.Add(Me.SettingsGroupBox)
        Me._blockDetailsPanelPanel.Controls.Add(Me._blockModifieresGroupBox)
        Me._blockDetailsPanelPanel.Location = New System.Drawing.Point(0, 350)
        Me._blockDetailsPanelPanel.Name = "_blockDetailsPanelPanel"
        Me._blockDetailsPanelPanel.Size = New System.Drawing.Size(800, 282)
        Me._blockDetailsPanelPanel.TabIndex = 7
        '
        '_numberOfReplicates
        '
        Me._numberOfReplicates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._numberOfReplicates.Controls.Add(Me._timesSuffixLabel2)
        Me._numberOfReplicates.Controls.Add(Me._timesNumericUpDown)
        Me._numberOfReplicates.Controls.Add(Me._InOrderRadioButton)
        Me._numberOfReplicates.Controls.Add(Me._stepRadioButton)
        Me._numberOfReplicates.Controls.Add(Me._randomRadioButton)
        Me._numberOfReplicates.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._numberOfReplicates.Location = New System.Drawing.Point(304, 154)
        Me._numberOfReplicates.Name = "_numberOfReplicates"
        Me._numberOfReplicates.Size = New System.Drawing.Size(488, 125)
        Me._numberOfReplicates.TabIndex = 4
        Me._numberOfReplicates.TabStop = False
        Me._numberOfReplicates.Text = "Number of replicates"
        '
        '_baseSettingsGroupBox
        '
        Me._baseSettingsGroupBox.Controls.Add(Me.Label1)
        Me._baseSettingsGroupBox.Controls.Add(Me._connectToCycleComboBox)
        Me._baseSettingsGroupBox.Controls.Add(Me._blockTypeLabel)
        Me._baseSettingsGroupBox.Controls.Add(Me._blockTypesComboBox)
        Me._baseSettingsGroupBox.Controls.Add(Me._blockNameLabel)
        Me._baseSettingsGroupBox.Controls.Add(Me._blockNameTextBox)
        Me._baseSettingsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._baseSettingsGroupBox.Location = New System.Drawing.Point(0, 16)
        Me._baseSettingsGroupBox.Name = "_baseSettingsGroupBox"
        Me._baseSettingsGroupBox.Size = New System.Drawing.Size(298, 132)
        Me._baseSettingsGroupBox.TabIndex = 1
        Me._baseSettingsGroupBox.TabStop = False
        Me._baseSettingsGroupBox.Text = "Base settings"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me.Label1.Location = New System.Drawing.Point(6, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 32)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Connect to cycle type:"
        '
        '_connectToCycleComboBox
        '
        Me._connectToCycleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._connectToCycleComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._connectToCycleComboBox.Location = New System.Drawing.Point(96, 75)
        Me._connectToCycleComboBox.Name = "_connectToCycleComboBox"
        Me._connectToCycleComboBox.Size = New System.Drawing.Size(176, 21)
        Me._connectToCycleComboBox.TabIndex = 5
        '
        'SettingsGroupBox
        '
        Me.SettingsGroupBox.Controls.Add(Me._temperatureTextBox)
        Me.SettingsGroupBox.Controls.Add(Me._bufferChangeComboBox)
        Me.SettingsGroupBox.Controls.Add(Me._bufferChangeLabel)
        Me.SettingsGroupBox.Controls.Add(Me._normalizeOnTemperatureChangeCheckBox)
        Me.SettingsGroupBox.Controls.Add(Me._temperatureLabel)
        Me.SettingsGroupBox.Controls.Add(Me._refreshCheckBox)
        Me.SettingsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.SettingsGroupBox.Location = New System.Drawing.Point(0, 154)
        Me.SettingsGroupBox.Name = "SettingsGroupBox"
        Me.SettingsGroupBox.Size = New System.Drawing.Size(298, 125)
        Me.SettingsGroupBox.TabIndex = 3
        Me.SettingsGroupBox.TabStop = False
        Me.SettingsGroupBox.Text = "Assay step preparations"
        '
        '_temperatureTextBox
        '
        Me._temperatureTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._temperatureTextBox.Location = New System.Drawing.Point(96, 21)
        Me._temperatureTextBox.Name = "_temperatureTextBox"
        Me._temperatureTextBox.Size = New System.Drawing.Size(24, 20)
        Me._temperatureTextBox.TabIndex = 1
        '
        '_bufferChangeComboBox
        '
        Me._bufferChangeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._bufferChangeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._bufferChangeComboBox.Location = New System.Drawing.Point(96, 94)
        Me._bufferChangeComboBox.Name = "_bufferChangeComboBox"
        Me._bufferChangeComboBox.Size = New System.Drawing.Size(48, 21)
        Me._bufferChangeComboBox.TabIndex = 5
        Me._bufferChangeComboBox.Visible = False
        '
        '_bufferChangeLabel
        '
        Me._bufferChangeLabel.AutoSize = True
        Me._bufferChangeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._bufferChangeLabel.Location = New System.Drawing.Point(6, 97)
        Me._bufferChangeLabel.Name = "_bufferChangeLabel"
        Me._bufferChangeLabel.Size = New System.Drawing.Size(38, 13)
        Me._bufferChangeLabel.TabIndex = 4
        Me._bufferChangeLabel.Text = "Buffer:"
        Me._bufferChangeLabel.Visible = False
        '
        '_normalizeOnTemperatureChangeCheckBox
        '
        Me._normalizeOnTemperatureChangeCheckBox.AutoSize = True
        Me._normalizeOnTemperatureChangeCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._normalizeOnTemperatureChangeCheckBox.Location = New System.Drawing.Point(9, 50)
        Me._normalizeOnTemperatureChangeCheckBox.Name = "_normalizeOnTemperatureChangeCheckBox"
        Me._normalizeOnTemperatureChangeCheckBox.Size = New System.Drawing.Size(194, 17)
        Me._normalizeOnTemperatureChangeCheckBox.TabIndex = 2
        Me._normalizeOnTemperatureChangeCheckBox.Text = "Normalize after temperature change"
        Me._normalizeOnTemperatureChangeCheckBox.Visible = False
        '
        '_temperatureLabel
        '
        Me._temperatureLabel.AutoSize = True
        Me._temperatureLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._temperatureLabel.Location = New System.Drawing.Point(5, 24)
        Me._temperatureLabel.Name = "_temperatureLabel"
        Me._temperatureLabel.Size = New System.Drawing.Size(70, 13)
        Me._temperatureLabel.TabIndex = 0
        Me._temperatureLabel.Text = "Temperature:"
        '
        '_refreshCheckBox
        '
        Me._refreshCheckBox.AutoSize = True
        Me._refreshCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._refreshCheckBox.Location = New System.Drawing.Point(9, 73)
        Me._refreshCheckBox.Name = "_refreshCheckBox"
        Me._refreshCheckBox.Size = New System.Drawing.Size(63, 17)
        Me._refreshCheckBox.TabIndex = 3
        Me._refreshCheckBox.Text = "Refresh"
        Me._refreshCheckBox.Visible = False
        '
        '_copyAssayStepButton
        '
        Me._copyAssayStepButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._copyAssayStepButton.ImageIndex = 2
        Me._copyAssayStepButton.ImageList = Me._buttonIconsImageList
        Me._copyAssayStepButton.Location = New System.Drawing.Point(3, 66)
        Me._copyAssayStepButton.Name = "_copyAssayStepButton"
        Me._copyAssayStepButton.Size = New System.Drawing.Size(100, 24)
        Me._copyAssayStepButton.TabIndex = 2
        Me._copyAssayStepButton.Text = "Copy"
        Me._copyAssayStepButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_simulateCycleRunList
        '
        Me._simulateCycleRunList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._simulateCycleRunList.Location = New System.Drawing.Point(3, 304)
        Me._simulateCycleRunList.Name = "_simulateCycleRunList"
        Me._simulateCycleRunList.Size = New System.Drawing.Size(100, 24)
        Me._simulateCycleRunList.TabIndex = 5
        Me._simulateCycleRunList.Text = "Cycle Run List..."
        Me._simulateCycleRunList.Visible = True
        '
        '_blockLayoutControl
        '
        Me._blockLayoutControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._blockLayoutControl.Location = New System.Drawing.Point(109, 8)
        Me._blockLayoutControl.Name = "_blockLayoutControl"
        Me._blockLayoutControl.Size = New System.Drawing.Size(683, 336)
        Me._blockLayoutControl.TabIndex = 6
        '
        'BlockDefinitionView
        '
        Me.Controls.Add(Me._simulateCycleRunList)
        Me.Controls.Add(Me._copyAssayStepButton)
        Me.Controls.Add(Me._moveBlockUpButton)
        Me.Controls.Add(Me._moveBlockDownButton)
        Me.Controls.Add(Me._removeBlockButton)
        Me.Controls.Add(Me._newBlockButton)
        Me.Controls.Add(Me._blockLayoutControl)
        Me.Controls.Add(Me._blockDetailsPanelPanel)
        Me.Name = "BlockDefinitionView"
        Me.Size = New System.Drawing.Size(800, 640)
        Me._blockModifieresGroupBox.ResumeLayout(False)
        Me._blockModifieresGroupBox.PerformLayout()
        Me._freqDistrRadioButtonPanel.ResumeLayout(False)
        Me._freqDistrRadioButtonPanel.PerformLayout()
        CType(Me._frequencyNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._distributionNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._timesNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me._blockDetailsPanelPanel.ResumeLayout(False)
        Me._numberOfReplicates.ResumeLayout(False)
        Me._numberOfReplicates.PerformLayout()
        Me._baseSettingsGroupBox.ResumeLayout(False)
        Me._baseSettingsGroupBox.PerformLayout()
        Me.SettingsGroupBox.ResumeLayout(False)
        Me.SettingsGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
