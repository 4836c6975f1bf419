Partial Class EnterVariablesView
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

    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _selectBlockLabel As System.Windows.Forms.Label
    Friend WithEvents _selectUserDefVarLabel As System.Windows.Forms.Label
    Friend WithEvents _blocksGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _runSetupVariablesGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _variablesGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _enterVariableDataLabel As System.Windows.Forms.Label
    Friend WithEvents _variableGridContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _removeRowMenuItem As System.Windows.Forms.MenuItem
    Private components As System.ComponentModel.IContainer
    Friend WithEvents _insertRowMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _userViewGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _userViewPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._enterVariableDataLabel = New System.Windows.Forms.Label
        Me._selectBlockLabel = New System.Windows.Forms.Label
        Me._selectUserDefVarLabel = New System.Windows.Forms.Label
        Me._blocksGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._runSetupVariablesGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._variablesGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._variableGridContextMenu = New System.Windows.Forms.ContextMenu
        Me._insertRowMenuItem = New System.Windows.Forms.MenuItem
        Me._removeRowMenuItem = New System.Windows.Forms.MenuItem
        Me._userViewGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me.Label1 = New System.Windows.Forms.Label
        Me._userViewPanel = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._runSetupVariablesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._userViewGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._userViewPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_enterVariableDataLabel
        '
        Me._enterVariableDataLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._enterVariableDataLabel.Location = New System.Drawing.Point(0, 176)
        Me._enterVariableDataLabel.Name = "_enterVariableDataLabel"
        Me._enterVariableDataLabel.Size = New System.Drawing.Size(912, 16)
        Me._enterVariableDataLabel.TabIndex = 4
        Me._enterVariableDataLabel.Text = "Text set by code."
        '
        '_selectBlockLabel
        '
        Me._selectBlockLabel.Location = New System.Drawing.Point(0, 8)
        Me._selectBlockLabel.Name = "_selectBlockLabel"
        Me._selectBlockLabel.Size = New System.Drawing.Size(224, 23)
        Me._selectBlockLabel.TabIndex = 0
        Me._selectBlockLabel.Text = "1. Select assay step."
        '
        '_selectUserDefVarLabel
        '
        Me._selectUserDefVarLabel.Location = New System.Drawing.Point(352, 8)
        Me._selectUserDefVarLabel.Name = "_selectUserDefVarLabel"
        Me._selectUserDefVarLabel.Size = New System.Drawing.Size(552, 23)
        Me._selectUserDefVarLabel.TabIndex = 2
        Me._selectUserDefVarLabel.Text = "2. Select samples and assay settings to be defined by developer."
        '
        '_blocksGridControl
        '
        Me._blocksGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._blocksGridControl.Location = New System.Drawing.Point(0, 32)
        Me._blocksGridControl.Name = "_blocksGridControl"
        Me._blocksGridControl.Size = New System.Drawing.Size(336, 128)
        Me._blocksGridControl.SmartSizeBox = False
        Me._blocksGridControl.TabIndex = 6
        Me._blocksGridControl.Text = "GridControl1"
        '
        '_runSetupVariablesGridControl
        '
        Me._runSetupVariablesGridControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._runSetupVariablesGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._runSetupVariablesGridControl.Location = New System.Drawing.Point(352, 32)
        Me._runSetupVariablesGridControl.Name = "_runSetupVariablesGridControl"
        Me._runSetupVariablesGridControl.Size = New System.Drawing.Size(560, 128)
        Me._runSetupVariablesGridControl.SmartSizeBox = False
        Me._runSetupVariablesGridControl.TabIndex = 3
        Me._runSetupVariablesGridControl.Text = "GridControl1"
        '
        '_variablesGridControl
        '
        Me._variablesGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._variablesGridControl.ContextMenu = Me._variableGridContextMenu
        Me._variablesGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._variablesGridControl.Location = New System.Drawing.Point(0, 0)
        Me._variablesGridControl.Name = "_variablesGridControl"
        Me._variablesGridControl.Size = New System.Drawing.Size(912, 320)
        Me._variablesGridControl.SmartSizeBox = False
        Me._variablesGridControl.TabIndex = 0
        Me._variablesGridControl.Text = "GridControl1"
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
        '_userViewGridControl
        '
        Me._userViewGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._userViewGridControl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._userViewGridControl.Location = New System.Drawing.Point(0, 32)
        Me._userViewGridControl.Name = "_userViewGridControl"
        Me._userViewGridControl.Size = New System.Drawing.Size(912, 104)
        Me._userViewGridControl.SmartSizeBox = False
        Me._userViewGridControl.TabIndex = 1
        Me._userViewGridControl.Text = "GridControl1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(504, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "This is what the 'Sample && Assay Setup' will look like during Run Setup."
        '
        '_userViewPanel
        '
        Me._userViewPanel.Controls.Add(Me._userViewGridControl)
        Me._userViewPanel.Controls.Add(Me.Label1)
        Me._userViewPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._userViewPanel.Location = New System.Drawing.Point(0, 520)
        Me._userViewPanel.Name = "_userViewPanel"
        Me._userViewPanel.Size = New System.Drawing.Size(912, 136)
        Me._userViewPanel.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me._variablesGridControl)
        Me.Panel1.Location = New System.Drawing.Point(0, 200)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(912, 320)
        Me.Panel1.TabIndex = 9
        '
        'EnterVariablesView
        '
        Me.Controls.Add(Me._enterVariableDataLabel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me._userViewPanel)
        Me.Controls.Add(Me._runSetupVariablesGridControl)
        Me.Controls.Add(Me._blocksGridControl)
        Me.Controls.Add(Me._selectUserDefVarLabel)
        Me.Controls.Add(Me._selectBlockLabel)
        Me.Name = "EnterVariablesView"
        Me.Size = New System.Drawing.Size(912, 656)
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._runSetupVariablesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._userViewGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._userViewPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
