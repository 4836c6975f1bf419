Partial Class CycleDefinitionView
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents _buttonIconsImageList As System.Windows.Forms.ImageList
    Private WithEvents Label1 As System.Windows.Forms.Label

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            _selectedCycle = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CycleDefinitionView))
        Me._newCycleButton = New System.Windows.Forms.Button()
        Me._buttonIconsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._CopyCycleButton = New System.Windows.Forms.Button()
        Me._DeleteCycleButton = New System.Windows.Forms.Button()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._cycleTab = New System.Windows.Forms.TabControl()
        Me._commandsTab = New System.Windows.Forms.TabPage()
        Me._reportPointsTab = New System.Windows.Forms.TabPage()
        Me._variablesTab = New System.Windows.Forms.TabPage()
        Me._cyclesInMethodGrid = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._renameButton = New System.Windows.Forms.Button()
        Me._commentLabel = New System.Windows.Forms.Label()
        Me._commentTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._cycleTab.SuspendLayout()
        CType(Me._cyclesInMethodGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_newCycleButton
        '
        Me._newCycleButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._newCycleButton.ImageIndex = 0
        Me._newCycleButton.ImageList = Me._buttonIconsImageList
        Me._newCycleButton.Location = New System.Drawing.Point(328, 24)
        Me._newCycleButton.Name = "_newCycleButton"
        Me._newCycleButton.Size = New System.Drawing.Size(72, 24)
        Me._newCycleButton.TabIndex = 2
        Me._newCycleButton.Text = "New"
        Me._newCycleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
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
        Me._buttonIconsImageList.Images.SetKeyName(6, "Plus 16x16.ico")
        '
        '_CopyCycleButton
        '
        Me._CopyCycleButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._CopyCycleButton.ImageIndex = 2
        Me._CopyCycleButton.ImageList = Me._buttonIconsImageList
        Me._CopyCycleButton.Location = New System.Drawing.Point(328, 84)
        Me._CopyCycleButton.Name = "_CopyCycleButton"
        Me._CopyCycleButton.Size = New System.Drawing.Size(72, 24)
        Me._CopyCycleButton.TabIndex = 4
        Me._CopyCycleButton.Text = "Copy"
        Me._CopyCycleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_DeleteCycleButton
        '
        Me._DeleteCycleButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._DeleteCycleButton.ImageIndex = 1
        Me._DeleteCycleButton.ImageList = Me._buttonIconsImageList
        Me._DeleteCycleButton.Location = New System.Drawing.Point(328, 54)
        Me._DeleteCycleButton.Name = "_DeleteCycleButton"
        Me._DeleteCycleButton.Size = New System.Drawing.Size(72, 24)
        Me._DeleteCycleButton.TabIndex = 3
        Me._DeleteCycleButton.Text = "Delete"
        Me._DeleteCycleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_cycleTab
        '
        Me._cycleTab.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._cycleTab.Controls.Add(Me._commandsTab)
        Me._cycleTab.Controls.Add(Me._reportPointsTab)
        Me._cycleTab.Controls.Add(Me._variablesTab)
        Me._cycleTab.Location = New System.Drawing.Point(8, 164)
        Me._cycleTab.Name = "_cycleTab"
        Me._cycleTab.SelectedIndex = 0
        Me._cycleTab.Size = New System.Drawing.Size(784, 508)
        Me._cycleTab.TabIndex = 10
        '
        '_commandsTab
        '
        Me._commandsTab.Location = New System.Drawing.Point(4, 22)
        Me._commandsTab.Name = "_commandsTab"
        Me._commandsTab.Size = New System.Drawing.Size(776, 482)
        Me._commandsTab.TabIndex = 0
        Me._commandsTab.Text = "Injections"
        '
        '_reportPointsTab
        '
        Me._reportPointsTab.Location = New System.Drawing.Point(4, 22)
        Me._reportPointsTab.Name = "_reportPointsTab"
        Me._reportPointsTab.Size = New System.Drawing.Size(776, 482)
        Me._reportPointsTab.TabIndex = 2
        Me._reportPointsTab.Text = "Report Points"
        '
        '_variablesTab
        '
        Me._variablesTab.Location = New System.Drawing.Point(4, 22)
        Me._variablesTab.Name = "_variablesTab"
        Me._variablesTab.Size = New System.Drawing.Size(776, 482)
        Me._variablesTab.TabIndex = 1
        Me._variablesTab.Text = "Variables"
        '
        '_cyclesInMethodGrid
        '
        Me._cyclesInMethodGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._cyclesInMethodGrid.ColCount = 1
        Me._cyclesInMethodGrid.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cyclesInMethodGrid.Location = New System.Drawing.Point(8, 24)
        Me._cyclesInMethodGrid.Name = "_cyclesInMethodGrid"
        Me._cyclesInMethodGrid.Properties.ColHeaders = False
        Me._cyclesInMethodGrid.Properties.RowHeaders = False
        Me._cyclesInMethodGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cyclesInMethodGrid.RowCount = 1
        Me._cyclesInMethodGrid.SerializeCellsBehavior = Syncfusion.Windows.Forms.Grid.GridSerializeCellsBehavior.None
        Me._cyclesInMethodGrid.Size = New System.Drawing.Size(312, 134)
        Me._cyclesInMethodGrid.SmartSizeBox = False
        Me._cyclesInMethodGrid.TabIndex = 1
        '
        '_renameButton
        '
        Me._renameButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._renameButton.ImageIndex = 5
        Me._renameButton.ImageList = Me._buttonIconsImageList
        Me._renameButton.Location = New System.Drawing.Point(328, 114)
        Me._renameButton.Name = "_renameButton"
        Me._renameButton.Size = New System.Drawing.Size(72, 24)
        Me._renameButton.TabIndex = 5
        Me._renameButton.Text = "Rename"
        Me._renameButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        '_commentLabel
        '
        Me._commentLabel.AutoSize = True
        Me._commentLabel.Location = New System.Drawing.Point(450, 8)
        Me._commentLabel.Name = "_commentLabel"
        Me._commentLabel.Size = New System.Drawing.Size(166, 13)
        Me._commentLabel.TabIndex = 6
        Me._commentLabel.Text = "Description of selected cycle type"
        '
        '_commentTextBox
        '
        Me._commentTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._commentTextBox.Location = New System.Drawing.Point(453, 24)
        Me._commentTextBox.Multiline = True
        Me._commentTextBox.Name = "_commentTextBox"
        Me._commentTextBox.Size = New System.Drawing.Size(335, 128)
        Me._commentTextBox.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Cycle types"
        '
        'CycleDefinitionView
        '
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._commentTextBox)
        Me.Controls.Add(Me._commentLabel)
        Me.Controls.Add(Me._renameButton)
        Me.Controls.Add(Me._cyclesInMethodGrid)
        Me.Controls.Add(Me._cycleTab)
        Me.Controls.Add(Me._DeleteCycleButton)
        Me.Controls.Add(Me._CopyCycleButton)
        Me.Controls.Add(Me._newCycleButton)
        Me.Name = "CycleDefinitionView"
        Me.Size = New System.Drawing.Size(800, 680)
        Me._cycleTab.ResumeLayout(False)
        CType(Me._cyclesInMethodGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents _newCycleButton As System.Windows.Forms.Button
    Friend WithEvents _CopyCycleButton As System.Windows.Forms.Button
    Friend WithEvents _DeleteCycleButton As System.Windows.Forms.Button
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Private WithEvents _cyclesInMethodGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _commandsTab As System.Windows.Forms.TabPage
    Private WithEvents _reportPointsTab As System.Windows.Forms.TabPage
    Private WithEvents _variablesTab As System.Windows.Forms.TabPage
    Private WithEvents _cycleTab As System.Windows.Forms.TabControl
    Private WithEvents _renameButton As System.Windows.Forms.Button
    Private WithEvents _commentLabel As System.Windows.Forms.Label
    Private WithEvents _commentTextBox As System.Windows.Forms.TextBox
End Class
