Option Strict Off

Partial Class MethodVariablesView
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

    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _selectBlockLabel As System.Windows.Forms.Label
    Friend WithEvents _selectUserDefVarLabel As System.Windows.Forms.Label
    Friend WithEvents _blocksGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _variableGridContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _removeRowMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _insertRowMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _selectTableDefinitionGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _runModeOption As System.Windows.Forms.RadioButton
    Private WithEvents _methodModeOption As System.Windows.Forms.RadioButton
    Private WithEvents _mixedModeOption As System.Windows.Forms.RadioButton
    Private WithEvents _mixedVariableGrids As MixedModeVariables
    Private WithEvents _runModeVariablesGrid As StaticRunModeVariables
    Private WithEvents _assayStepDefinitionPanel As System.Windows.Forms.Panel
    Private WithEvents _middlePanel As System.Windows.Forms.Panel
    Friend WithEvents _methodVariablesPanel As System.Windows.Forms.Panel
    Friend WithEvents _methodVariableTable As VariableTable
    Private WithEvents _noVariablesLabel As System.Windows.Forms.Label
    Private WithEvents _noAssayStepsLabel As System.Windows.Forms.Label
    Friend WithEvents _sortAlphabeticallyCheckBox As System.Windows.Forms.CheckBox

    'NOTE: Do not personally change or edit this procedure using the code editor; it is 
    'maintained using the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim BaseStyle1_3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim BaseStyle2_3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim BaseStyle3_3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim BaseStyle4_3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._selectBlockLabel = New System.Windows.Forms.Label()
        Me._selectUserDefVarLabel = New System.Windows.Forms.Label()
        Me._blocksGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._variableGridContextMenu = New System.Windows.Forms.ContextMenu()
        Me._insertRowMenuItem = New System.Windows.Forms.MenuItem()
        Me._removeRowMenuItem = New System.Windows.Forms.MenuItem()
        Me._selectTableDefinitionGroupBox = New System.Windows.Forms.GroupBox()
        Me._mixedModeOption = New System.Windows.Forms.RadioButton()
        Me._methodModeOption = New System.Windows.Forms.RadioButton()
        Me._runModeOption = New System.Windows.Forms.RadioButton()
        Me._assayStepDefinitionPanel = New System.Windows.Forms.Panel()
        Me._noAssayStepsLabel = New System.Windows.Forms.Label()
        Me._noVariablesLabel = New System.Windows.Forms.Label()
        Me._middlePanel = New System.Windows.Forms.Panel()
        Me._mixedPanel = New System.Windows.Forms.Panel()
        Me._mixedVariableGrids = New Solrato.MethodRun.Designer.MixedModeVariables()
        Me._runVariablesPanel = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._runModeVariablesGrid = New Solrato.MethodRun.Designer.StaticRunModeVariables()
        Me._methodVariablesPanel = New System.Windows.Forms.Panel()
        Me._assaySampleSetupPanel = New System.Windows.Forms.Panel()
        Me._allCyleValuesLabel = New System.Windows.Forms.Label()
        Me._methodVariableTable = New Solrato.MethodRun.Designer.VariableTable()
        Me._sortAlphabeticallyCheckBox = New System.Windows.Forms.CheckBox()
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._selectTableDefinitionGroupBox.SuspendLayout()
        Me._assayStepDefinitionPanel.SuspendLayout()
        Me._middlePanel.SuspendLayout()
        Me._mixedPanel.SuspendLayout()
        Me._runVariablesPanel.SuspendLayout()
        Me._methodVariablesPanel.SuspendLayout()
        Me._assaySampleSetupPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_selectBlockLabel
        '
        Me._selectBlockLabel.AutoSize = True
        Me._selectBlockLabel.Location = New System.Drawing.Point(6, 7)
        Me._selectBlockLabel.Name = "_selectBlockLabel"
        Me._selectBlockLabel.Size = New System.Drawing.Size(63, 13)
        Me._selectBlockLabel.TabIndex = 0
        Me._selectBlockLabel.Text = "Assay steps"
        '
        '_selectUserDefVarLabel
        '
        Me._selectUserDefVarLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._selectUserDefVarLabel.AutoSize = True
        Me._selectUserDefVarLabel.Location = New System.Drawing.Point(371, 7)
        Me._selectUserDefVarLabel.Name = "_selectUserDefVarLabel"
        Me._selectUserDefVarLabel.Size = New System.Drawing.Size(219, 13)
        Me._selectUserDefVarLabel.TabIndex = 3
        Me._selectUserDefVarLabel.Text = "Define variable handling for each Assay Step"
        '
        '_blocksGridControl
        '
        BaseStyle1_3.Name = "Header"
        BaseStyle1_3.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        BaseStyle1_3.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        BaseStyle1_3.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        BaseStyle1_3.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        BaseStyle1_3.StyleInfo.CellType = "Header"
        BaseStyle1_3.StyleInfo.Font.Bold = True
        BaseStyle1_3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(CType(4, Syncfusion.Drawing.GradientStyle), System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(184, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(216, Byte), Integer)))
        BaseStyle1_3.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        BaseStyle2_3.Name = "Standard"
        BaseStyle2_3.StyleInfo.Font.Facename = "Tahoma"
        BaseStyle2_3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        BaseStyle3_3.Name = "Column Header"
        BaseStyle3_3.StyleInfo.BaseStyle = "Header"
        BaseStyle3_3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        BaseStyle4_3.Name = "Row Header"
        BaseStyle4_3.StyleInfo.BaseStyle = "Header"
        BaseStyle4_3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        BaseStyle4_3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(CType(3, Syncfusion.Drawing.GradientStyle), System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(184, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(216, Byte), Integer)))
        Me._blocksGridControl.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {BaseStyle1_3, BaseStyle2_3, BaseStyle3_3, BaseStyle4_3})
        Me._blocksGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._blocksGridControl.ColWidthEntries.AddRange(New Syncfusion.Windows.Forms.Grid.GridColWidth() {New Syncfusion.Windows.Forms.Grid.GridColWidth(0, 35)})
        Me._blocksGridControl.Location = New System.Drawing.Point(9, 23)
        Me._blocksGridControl.Name = "_blocksGridControl"
        Me._blocksGridControl.RowHeightEntries.AddRange(New Syncfusion.Windows.Forms.Grid.GridRowHeight() {New Syncfusion.Windows.Forms.Grid.GridRowHeight(0, 21)})
        Me._blocksGridControl.Size = New System.Drawing.Size(356, 130)
        Me._blocksGridControl.SmartSizeBox = False
        Me._blocksGridControl.TabIndex = 2
        Me._blocksGridControl.Text = "GridControl1"
        '
        '_variableGridContextMenu
        '
        Me._variableGridContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._insertRowMenuItem, Me._removeRowMenuItem})
        '
        '_insertRowMenuItem
        '
        Me._insertRowMenuItem.Index = 0
        Me._insertRowMenuItem.Text = "&Insert Row"
        '
        '_removeRowMenuItem
        '
        Me._removeRowMenuItem.Index = 1
        Me._removeRowMenuItem.Text = "&Remove Row(s)"
        '
        '_selectTableDefinitionGroupBox
        '
        Me._selectTableDefinitionGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._selectTableDefinitionGroupBox.Controls.Add(Me._mixedModeOption)
        Me._selectTableDefinitionGroupBox.Controls.Add(Me._methodModeOption)
        Me._selectTableDefinitionGroupBox.Controls.Add(Me._runModeOption)
        Me._selectTableDefinitionGroupBox.Location = New System.Drawing.Point(374, 16)
        Me._selectTableDefinitionGroupBox.Name = "_selectTableDefinitionGroupBox"
        Me._selectTableDefinitionGroupBox.Size = New System.Drawing.Size(1151, 137)
        Me._selectTableDefinitionGroupBox.TabIndex = 5
        Me._selectTableDefinitionGroupBox.TabStop = False
        '
        '_mixedModeOption
        '
        Me._mixedModeOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._mixedModeOption.AutoSize = True
        Me._mixedModeOption.Location = New System.Drawing.Point(6, 87)
        Me._mixedModeOption.Name = "_mixedModeOption"
        Me._mixedModeOption.Size = New System.Drawing.Size(275, 17)
        Me._mixedModeOption.TabIndex = 2
        Me._mixedModeOption.Text = "Define some values in method and others at run time."
        '
        '_methodModeOption
        '
        Me._methodModeOption.Checked = False
        Me._methodModeOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._methodModeOption.AutoSize = True
        Me._methodModeOption.Location = New System.Drawing.Point(6, 54)
        Me._methodModeOption.Name = "_methodModeOption"
        Me._methodModeOption.Size = New System.Drawing.Size(155, 17)
        Me._methodModeOption.TabIndex = 1
        Me._methodModeOption.Text = "Define all values in method."
        Me._methodModeOption.Checked = False
        '
        '_runModeOption
        '
        Me._runModeOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._runModeOption.AutoSize = True
        Me._runModeOption.Location = New System.Drawing.Point(6, 19)
        Me._runModeOption.Name = "_runModeOption"
        Me._runModeOption.Size = New System.Drawing.Size(158, 17)
        Me._runModeOption.TabIndex = 0
        Me._runModeOption.Text = "Define all values at run time."
        Me._runModeOption.Checked = True
        '
        '_assayStepDefinitionPanel
        '
        Me._assayStepDefinitionPanel.Controls.Add(Me._selectUserDefVarLabel)
        Me._assayStepDefinitionPanel.Controls.Add(Me._noAssayStepsLabel)
        Me._assayStepDefinitionPanel.Controls.Add(Me._blocksGridControl)
        Me._assayStepDefinitionPanel.Controls.Add(Me._selectTableDefinitionGroupBox)
        Me._assayStepDefinitionPanel.Controls.Add(Me._selectBlockLabel)
        Me._assayStepDefinitionPanel.Controls.Add(Me._noVariablesLabel)
        Me._assayStepDefinitionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._assayStepDefinitionPanel.Location = New System.Drawing.Point(0, 0)
        Me._assayStepDefinitionPanel.Name = "_assayStepDefinitionPanel"
        Me._assayStepDefinitionPanel.Size = New System.Drawing.Size(1525, 160)
        Me._assayStepDefinitionPanel.TabIndex = 0
        '
        '_noAssayStepsLabel
        '
        Me._noAssayStepsLabel.AutoSize = True
        Me._noAssayStepsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._noAssayStepsLabel.Location = New System.Drawing.Point(4, 21)
        Me._noAssayStepsLabel.Name = "_noAssayStepsLabel"
        Me._noAssayStepsLabel.Size = New System.Drawing.Size(353, 26)
        Me._noAssayStepsLabel.TabIndex = 1
        Me._noAssayStepsLabel.Text = "No Assay Step needs input data"
        '
        '_noVariablesLabel
        '
        Me._noVariablesLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._noVariablesLabel.Location = New System.Drawing.Point(371, 7)
        Me._noVariablesLabel.Name = "_noVariablesLabel"
        Me._noVariablesLabel.Size = New System.Drawing.Size(1123, 28)
        Me._noVariablesLabel.TabIndex = 4
        Me._noVariablesLabel.Text = "There are no variables for the selected Assay Step."
        '
        '_middlePanel
        '
        Me._middlePanel.Controls.Add(Me._mixedPanel)
        Me._middlePanel.Controls.Add(Me._runVariablesPanel)
        Me._middlePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._middlePanel.Location = New System.Drawing.Point(0, 160)
        Me._middlePanel.Name = "_middlePanel"
        Me._middlePanel.Size = New System.Drawing.Size(1525, 280)
        Me._middlePanel.TabIndex = 1
        '
        '_mixedPanel
        '
        Me._mixedPanel.Controls.Add(Me._mixedVariableGrids)
        Me._mixedPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mixedPanel.Location = New System.Drawing.Point(273, 0)
        Me._mixedPanel.Name = "_mixedPanel"
        Me._mixedPanel.Size = New System.Drawing.Size(1252, 280)
        Me._mixedPanel.TabIndex = 2
        '
        '_mixedVariableGrids
        '
        Me._mixedVariableGrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mixedVariableGrids.Location = New System.Drawing.Point(0, 0)
        Me._mixedVariableGrids.Name = "_mixedVariableGrids"
        Me._mixedVariableGrids.Size = New System.Drawing.Size(1252, 280)
        Me._mixedVariableGrids.TabIndex = 0
        '
        '_runVariablesPanel
        '
        Me._runVariablesPanel.Controls.Add(Me.Label1)
        Me._runVariablesPanel.Controls.Add(Me._runModeVariablesGrid)
        Me._runVariablesPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._runVariablesPanel.Location = New System.Drawing.Point(0, 0)
        Me._runVariablesPanel.Name = "_runVariablesPanel"
        Me._runVariablesPanel.Size = New System.Drawing.Size(273, 280)
        Me._runVariablesPanel.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(253, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Values for these variables will be defined at run time."
        '
        '_runModeVariablesGrid
        '
        Me._runModeVariablesGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._runModeVariablesGrid.Location = New System.Drawing.Point(9, 19)
        Me._runModeVariablesGrid.Name = "_runModeVariablesGrid"
        Me._runModeVariablesGrid.Size = New System.Drawing.Size(258, 251)
        Me._runModeVariablesGrid.TabIndex = 0
        '
        '_methodVariablesPanel
        '
        Me._methodVariablesPanel.Controls.Add(Me._assaySampleSetupPanel)
        Me._methodVariablesPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._methodVariablesPanel.Location = New System.Drawing.Point(0, 440)
        Me._methodVariablesPanel.Name = "_methodVariablesPanel"
        Me._methodVariablesPanel.Size = New System.Drawing.Size(1525, 512)
        Me._methodVariablesPanel.TabIndex = 2
        '
        '_assaySampleSetupPanel
        '
        Me._assaySampleSetupPanel.Controls.Add(Me._allCyleValuesLabel)
        Me._assaySampleSetupPanel.Controls.Add(Me._methodVariableTable)
        Me._assaySampleSetupPanel.Controls.Add(Me._sortAlphabeticallyCheckBox)
        Me._assaySampleSetupPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._assaySampleSetupPanel.Location = New System.Drawing.Point(0, 0)
        Me._assaySampleSetupPanel.Name = "_assaySampleSetupPanel"
        Me._assaySampleSetupPanel.Size = New System.Drawing.Size(1525, 512)
        Me._assaySampleSetupPanel.TabIndex = 2
        '
        '_allCyleValuesLabel
        '
        Me._allCyleValuesLabel.AutoSize = True
        Me._allCyleValuesLabel.Location = New System.Drawing.Point(6, 3)
        Me._allCyleValuesLabel.Name = "_allCyleValuesLabel"
        Me._allCyleValuesLabel.Size = New System.Drawing.Size(123, 13)
        Me._allCyleValuesLabel.TabIndex = 2
        Me._allCyleValuesLabel.Text = "Run time variable values"
        '
        '_methodVariableTable
        '
        Me._methodVariableTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._methodVariableTable.ColumnOrder = Solrato.MethodRun.Model.CycleDataTableAdapter.FieldDataOrder.Group
        Me._methodVariableTable.CurrentGUIPurpose = Solrato.MethodRun.Designer.EnterVariablesViewPurpose.Development
        Me._methodVariableTable.Location = New System.Drawing.Point(9, 42)
        Me._methodVariableTable.Name = "_methodVariableTable"
        Me._methodVariableTable.Size = New System.Drawing.Size(1507, 462)
        Me._methodVariableTable.TabIndex = 1
        '
        '_sortAlphabeticallyCheckBox
        '
        Me._sortAlphabeticallyCheckBox.AutoSize = True
        Me._sortAlphabeticallyCheckBox.Location = New System.Drawing.Point(9, 19)
        Me._sortAlphabeticallyCheckBox.Name = "_sortAlphabeticallyCheckBox"
        Me._sortAlphabeticallyCheckBox.Size = New System.Drawing.Size(146, 17)
        Me._sortAlphabeticallyCheckBox.TabIndex = 0
        Me._sortAlphabeticallyCheckBox.Text = "Sort in alphabetical order."
        '
        'MethodVariablesView
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me._methodVariablesPanel)
        Me.Controls.Add(Me._middlePanel)
        Me.Controls.Add(Me._assayStepDefinitionPanel)
        Me.Name = "MethodVariablesView"
        Me.Size = New System.Drawing.Size(1525, 952)
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._selectTableDefinitionGroupBox.ResumeLayout(False)
        Me._selectTableDefinitionGroupBox.PerformLayout()
        Me._assayStepDefinitionPanel.ResumeLayout(False)
        Me._assayStepDefinitionPanel.PerformLayout()
        Me._middlePanel.ResumeLayout(False)
        Me._mixedPanel.ResumeLayout(False)
        Me._runVariablesPanel.ResumeLayout(False)
        Me._runVariablesPanel.PerformLayout()
        Me._methodVariablesPanel.ResumeLayout(False)
        Me._assaySampleSetupPanel.ResumeLayout(False)
        Me._assaySampleSetupPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#Region " Wizard controls "
    Friend WithEvents _runVariablesPanel As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _mixedPanel As System.Windows.Forms.Panel
    Friend WithEvents _assaySampleSetupPanel As System.Windows.Forms.Panel
    Friend WithEvents _allCyleValuesLabel As System.Windows.Forms.Label

#End Region

End Class
