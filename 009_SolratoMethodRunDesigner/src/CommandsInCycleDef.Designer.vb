<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommandsInCycleDef
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents _buttonIconsImageList  As System.Windows.Forms.ImageList
    Friend WithEvents _buttonToolTip  As System.Windows.Forms.ToolTip

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents _removeCommandButton As System.Windows.Forms.Button
    Friend WithEvents _moveDownButton As System.Windows.Forms.Button
    Friend WithEvents _moveUpButton As System.Windows.Forms.Button
    Friend WithEvents _commandSequenceTreeView As System.Windows.Forms.TreeView
    Private WithEvents _availableCommandsComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _insertCommandButton As System.Windows.Forms.Button
    Private WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents _instructionsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CommandPanel As System.Windows.Forms.Panel
    Friend WithEvents SolratoSplitter1 As SolratoSplitter
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CommandsInCycleDef))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Capture")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sample")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Regeneration")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Carry-over")
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._insertCommandButton = New System.Windows.Forms.Button
        Me._buttonIconsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._availableCommandsComboBox = New System.Windows.Forms.ComboBox
        Me._removeCommandButton = New System.Windows.Forms.Button
        Me._moveDownButton = New System.Windows.Forms.Button
        Me._moveUpButton = New System.Windows.Forms.Button
        Me._commandSequenceTreeView = New System.Windows.Forms.TreeView
        Me.Panel2 = New System.Windows.Forms.Panel
        Me._instructionsTextBox = New System.Windows.Forms.TextBox
        Me.CommandPanel = New System.Windows.Forms.Panel
        Me.SolratoSplitter1 = New SolratoSplitter
        Me._buttonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._insertCommandButton)
        Me.Panel1.Controls.Add(Me._availableCommandsComboBox)
        Me.Panel1.Controls.Add(Me._removeCommandButton)
        Me.Panel1.Controls.Add(Me._moveDownButton)
        Me.Panel1.Controls.Add(Me._moveUpButton)
        Me.Panel1.Controls.Add(Me._commandSequenceTreeView)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(188, 352)
        Me.Panel1.TabIndex = 0
        '
        '_insertCommandButton
        '
        Me._insertCommandButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._insertCommandButton.ImageIndex = 0
        Me._insertCommandButton.ImageList = Me._buttonIconsImageList
        Me._insertCommandButton.Location = New System.Drawing.Point(8, 40)
        Me._insertCommandButton.Name = "_insertCommandButton"
        Me._insertCommandButton.Size = New System.Drawing.Size(62, 24)
        Me._insertCommandButton.TabIndex = 1
        Me._insertCommandButton.Text = "Insert"
        Me._insertCommandButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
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
        '_availableCommandsComboBox
        '
        Me._availableCommandsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._availableCommandsComboBox.Location = New System.Drawing.Point(8, 8)
        Me._availableCommandsComboBox.MaxDropDownItems = 12
        Me._availableCommandsComboBox.Name = "_availableCommandsComboBox"
        Me._availableCommandsComboBox.Size = New System.Drawing.Size(144, 21)
        Me._availableCommandsComboBox.TabIndex = 0
        '
        '_removeCommandButton
        '
        Me._removeCommandButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._removeCommandButton.ImageIndex = 1
        Me._removeCommandButton.ImageList = Me._buttonIconsImageList
        Me._removeCommandButton.Location = New System.Drawing.Point(79, 40)
        Me._removeCommandButton.Name = "_removeCommandButton"
        Me._removeCommandButton.Size = New System.Drawing.Size(73, 24)
        Me._removeCommandButton.TabIndex = 2
        Me._removeCommandButton.Text = "Remove"
        Me._removeCommandButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_moveDownButton
        '
        Me._moveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveDownButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveDownButton.ImageIndex = 4
        Me._moveDownButton.ImageList = Me._buttonIconsImageList
        Me._moveDownButton.Location = New System.Drawing.Point(158, 122)
        Me._moveDownButton.Name = "_moveDownButton"
        Me._moveDownButton.Size = New System.Drawing.Size(24, 24)
        Me._moveDownButton.TabIndex = 5
        Me._moveDownButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_moveUpButton
        '
        Me._moveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveUpButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveUpButton.ImageIndex = 3
        Me._moveUpButton.ImageList = Me._buttonIconsImageList
        Me._moveUpButton.Location = New System.Drawing.Point(158, 92)
        Me._moveUpButton.Name = "_moveUpButton"
        Me._moveUpButton.Size = New System.Drawing.Size(24, 24)
        Me._moveUpButton.TabIndex = 4
        Me._moveUpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_commandSequenceTreeView
        '
        Me._commandSequenceTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._commandSequenceTreeView.HideSelection = False
        Me._commandSequenceTreeView.Location = New System.Drawing.Point(8, 70)
        Me._commandSequenceTreeView.Name = "_commandSequenceTreeView"
        TreeNode1.Name = ""
        TreeNode1.Text = "Capture"
        TreeNode2.Name = ""
        TreeNode2.Text = "Sample"
        TreeNode3.Name = ""
        TreeNode3.Text = "Regeneration"
        TreeNode4.Name = ""
        TreeNode4.Text = "Carry-over"
        Me._commandSequenceTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4})
        Me._commandSequenceTreeView.ShowRootLines = False
        Me._commandSequenceTreeView.Size = New System.Drawing.Size(144, 274)
        Me._commandSequenceTreeView.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._instructionsTextBox)
        Me.Panel2.Controls.Add(Me.CommandPanel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(188, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(628, 352)
        Me.Panel2.TabIndex = 1
        '
        '_instructionsTextBox
        '
        Me._instructionsTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._instructionsTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._instructionsTextBox.Cursor = System.Windows.Forms.Cursors.Arrow
        Me._instructionsTextBox.Location = New System.Drawing.Point(24, 40)
        Me._instructionsTextBox.Multiline = True
        Me._instructionsTextBox.Name = "_instructionsTextBox"
        Me._instructionsTextBox.ReadOnly = True
        Me._instructionsTextBox.Size = New System.Drawing.Size(360, 176)
        Me._instructionsTextBox.TabIndex = 1
        Me._instructionsTextBox.Text = resources.GetString("_instructionsTextBox.Text")
        '
        'CommandPanel
        '
        Me.CommandPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandPanel.Location = New System.Drawing.Point(14, 8)
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Size = New System.Drawing.Size(604, 336)
        Me.CommandPanel.TabIndex = 0
        '
        'SolratoSplitter1
        '
        Me.SolratoSplitter1.BorderStyle = SolratoSplitter.Border.Solid
        Me.SolratoSplitter1.Location = New System.Drawing.Point(188, 0)
        Me.SolratoSplitter1.Name = "SolratoSplitter1"
        Me.SolratoSplitter1.Size = New System.Drawing.Size(6, 352)
        Me.SolratoSplitter1.TabIndex = 1
        Me.SolratoSplitter1.TabStop = False
        '
        'CommandsInCycleDef
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.SolratoSplitter1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CommandsInCycleDef"
        Me.Size = New System.Drawing.Size(816, 352)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
