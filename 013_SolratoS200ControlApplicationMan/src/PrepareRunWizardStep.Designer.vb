Partial Class PrepareRunWizardStep
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Private components As System.ComponentModel.IContainer

    Friend WithEvents _fontStyleToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents _fontsToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents _fontSizeToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents _toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _boldToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _italicToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _underlineToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _estimatedRuntimeLabel As System.Windows.Forms.Label
    Friend WithEvents _estimatedTimeLabel As System.Windows.Forms.Label
    Friend WithEvents _estimatedBufferLabel As System.Windows.Forms.Label
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _saveAsButton As System.Windows.Forms.Button
    Private WithEvents _menuButton As Solrato.S200.SharedModules.MenuButton
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _nextButton As System.Windows.Forms.Button
    Private WithEvents _backButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _imageList As System.Windows.Forms.ImageList
    Private WithEvents _protocolRichTextBox As System.Windows.Forms.RichTextBox
    Private WithEvents _menuButtonContextMenu As System.Windows.Forms.ContextMenu
    Private WithEvents _saveMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _saveAsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _separatorMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _printWizardTemplateMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _buffersPanel As System.Windows.Forms.Panel
    Friend WithEvents _richTextBoxPanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferAPanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferANameLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferAPositionLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferBPanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferBPositionLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferBNameLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferDPanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferDPositionLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferDNameLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferCPanel As System.Windows.Forms.Panel
    Friend WithEvents _bufferCPositionLabel As System.Windows.Forms.Label
    Friend WithEvents _bufferCNameLabel As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If _instrumentManager IsNot Nothing Then _instrumentManager = Nothing '(Removes event handler)

        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrepareRunWizardStep))
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._saveAsButton = New System.Windows.Forms.Button
        Me._menuButton = New Solrato.S200.SharedModules.MenuButton
        Me._menuButtonContextMenu = New System.Windows.Forms.ContextMenu
        Me._saveMenuItem = New System.Windows.Forms.MenuItem
        Me._saveAsMenuItem = New System.Windows.Forms.MenuItem
        Me._separatorMenuItem = New System.Windows.Forms.MenuItem
        Me._printWizardTemplateMenuItem = New System.Windows.Forms.MenuItem
        Me._closeButton = New System.Windows.Forms.Button
        Me._nextButton = New System.Windows.Forms.Button
        Me._backButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._protocolRichTextBox = New System.Windows.Forms.RichTextBox
        Me._buffersPanel = New System.Windows.Forms.Panel
        Me._estimatedBufferLabel = New System.Windows.Forms.Label
        Me._estimatedRuntimeLabel = New System.Windows.Forms.Label
        Me._estimatedTimeLabel = New System.Windows.Forms.Label
        Me._bufferDPanel = New System.Windows.Forms.Panel
        Me._bufferDPositionLabel = New System.Windows.Forms.Label
        Me._bufferDNameLabel = New System.Windows.Forms.Label
        Me._bufferCPanel = New System.Windows.Forms.Panel
        Me._bufferCPositionLabel = New System.Windows.Forms.Label
        Me._bufferCNameLabel = New System.Windows.Forms.Label
        Me._bufferBPanel = New System.Windows.Forms.Panel
        Me._bufferBPositionLabel = New System.Windows.Forms.Label
        Me._bufferBNameLabel = New System.Windows.Forms.Label
        Me._bufferAPanel = New System.Windows.Forms.Panel
        Me._bufferAPositionLabel = New System.Windows.Forms.Label
        Me._bufferANameLabel = New System.Windows.Forms.Label
        Me._richTextBoxPanel = New System.Windows.Forms.Panel
        Me._fontStyleToolStrip = New System.Windows.Forms.ToolStrip
        Me._fontsToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        Me._fontSizeToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        Me._toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me._boldToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._italicToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._underlineToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._buttonsPanel.SuspendLayout()
        Me._buffersPanel.SuspendLayout()
        Me._bufferDPanel.SuspendLayout()
        Me._bufferCPanel.SuspendLayout()
        Me._bufferBPanel.SuspendLayout()
        Me._bufferAPanel.SuspendLayout()
        Me._richTextBoxPanel.SuspendLayout()
        Me._fontStyleToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.BackColor = System.Drawing.Color.Transparent
        Me._buttonsPanel.Controls.Add(Me._saveAsButton)
        Me._buttonsPanel.Controls.Add(Me._menuButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._backButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 527)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(616, 40)
        Me._buttonsPanel.TabIndex = 1
        '
        '_saveAsButton
        '
        Me._saveAsButton.Location = New System.Drawing.Point(264, 8)
        Me._saveAsButton.Name = "_saveAsButton"
        Me._saveAsButton.Size = New System.Drawing.Size(75, 23)
        Me._saveAsButton.TabIndex = 3
        Me._saveAsButton.Text = "&Save As..."
        Me._saveAsButton.Visible = False
        '
        '_menuButton
        '
        Me._menuButton.Caption = "&Menu"
        Me._menuButton.Location = New System.Drawing.Point(96, 8)
        Me._menuButton.Menu = Me._menuButtonContextMenu
        Me._menuButton.Name = "_menuButton"
        Me._menuButton.Size = New System.Drawing.Size(75, 23)
        Me._menuButton.TabIndex = 1
        '
        '_menuButtonContextMenu
        '
        Me._menuButtonContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._saveMenuItem, Me._saveAsMenuItem, Me._separatorMenuItem, Me._printWizardTemplateMenuItem})
        '
        '_saveMenuItem
        '
        Me._saveMenuItem.Index = 0
        Me._saveMenuItem.Text = "&Save Method"
        '
        '_saveAsMenuItem
        '
        Me._saveAsMenuItem.Index = 1
        Me._saveAsMenuItem.Text = "Save Method &As..."
        '
        '_separatorMenuItem
        '
        Me._separatorMenuItem.Index = 2
        Me._separatorMenuItem.Text = "-"
        '
        '_printWizardTemplateMenuItem
        '
        Me._printWizardTemplateMenuItem.Index = 3
        Me._printWizardTemplateMenuItem.Text = "Print Method..."
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(532, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 5
        Me._closeButton.Text = "&Close"
        '
        '_nextButton
        '
        Me._nextButton.Location = New System.Drawing.Point(424, 8)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 4
        Me._nextButton.Text = "&Start"
        '
        '_backButton
        '
        Me._backButton.Location = New System.Drawing.Point(348, 8)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 2
        Me._backButton.Text = "< &Back"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 8)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        '
        '_protocolRichTextBox
        '
        Me._protocolRichTextBox.AcceptsTab = True
        Me._protocolRichTextBox.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._protocolRichTextBox.HideSelection = False
        Me._protocolRichTextBox.Location = New System.Drawing.Point(0, 25)
        Me._protocolRichTextBox.Name = "_protocolRichTextBox"
        Me._protocolRichTextBox.Size = New System.Drawing.Size(616, 341)
        Me._protocolRichTextBox.TabIndex = 0
        Me._protocolRichTextBox.TabStop = False
        Me._protocolRichTextBox.Text = "Enter run preparation instructions here"
        '
        '_buffersPanel
        '
        Me._buffersPanel.Controls.Add(Me._estimatedBufferLabel)
        Me._buffersPanel.Controls.Add(Me._estimatedRuntimeLabel)
        Me._buffersPanel.Controls.Add(Me._estimatedTimeLabel)
        Me._buffersPanel.Controls.Add(Me._bufferDPanel)
        Me._buffersPanel.Controls.Add(Me._bufferCPanel)
        Me._buffersPanel.Controls.Add(Me._bufferBPanel)
        Me._buffersPanel.Controls.Add(Me._bufferAPanel)
        Me._buffersPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._buffersPanel.Location = New System.Drawing.Point(0, 372)
        Me._buffersPanel.Name = "_buffersPanel"
        Me._buffersPanel.Size = New System.Drawing.Size(616, 155)
        Me._buffersPanel.TabIndex = 3
        '
        '_estimatedBufferLabel
        '
        Me._estimatedBufferLabel.AutoSize = True
        Me._estimatedBufferLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._estimatedBufferLabel.Location = New System.Drawing.Point(12, 33)
        Me._estimatedBufferLabel.Name = "_estimatedBufferLabel"
        Me._estimatedBufferLabel.Size = New System.Drawing.Size(149, 13)
        Me._estimatedBufferLabel.TabIndex = 6
        Me._estimatedBufferLabel.Text = "Estimated buffer consumption:"
        '
        '_estimatedRuntimeLabel
        '
        Me._estimatedRuntimeLabel.AutoSize = True
        Me._estimatedRuntimeLabel.Location = New System.Drawing.Point(107, 7)
        Me._estimatedRuntimeLabel.Name = "_estimatedRuntimeLabel"
        Me._estimatedRuntimeLabel.Size = New System.Drawing.Size(0, 13)
        Me._estimatedRuntimeLabel.TabIndex = 5
        '
        '_estimatedTimeLabel
        '
        Me._estimatedTimeLabel.AutoSize = True
        Me._estimatedTimeLabel.Location = New System.Drawing.Point(11, 7)
        Me._estimatedTimeLabel.Name = "_estimatedTimeLabel"
        Me._estimatedTimeLabel.Size = New System.Drawing.Size(96, 13)
        Me._estimatedTimeLabel.TabIndex = 4
        Me._estimatedTimeLabel.Text = "Estimated run time:"
        '
        '_bufferDPanel
        '
        Me._bufferDPanel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me._bufferDPanel.Controls.Add(Me._bufferDPositionLabel)
        Me._bufferDPanel.Controls.Add(Me._bufferDNameLabel)
        Me._bufferDPanel.Location = New System.Drawing.Point(438, 49)
        Me._bufferDPanel.Name = "_bufferDPanel"
        Me._bufferDPanel.Size = New System.Drawing.Size(148, 94)
        Me._bufferDPanel.TabIndex = 3
        '
        '_bufferDPositionLabel
        '
        Me._bufferDPositionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._bufferDPositionLabel.Image = CType(resources.GetObject("_bufferDPositionLabel.Image"), System.Drawing.Image)
        Me._bufferDPositionLabel.Location = New System.Drawing.Point(8, 14)
        Me._bufferDPositionLabel.Name = "_bufferDPositionLabel"
        Me._bufferDPositionLabel.Size = New System.Drawing.Size(32, 48)
        Me._bufferDPositionLabel.TabIndex = 2
        Me._bufferDPositionLabel.Text = "D"
        Me._bufferDPositionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_bufferDNameLabel
        '
        Me._bufferDNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._bufferDNameLabel.Location = New System.Drawing.Point(40, 0)
        Me._bufferDNameLabel.Name = "_bufferDNameLabel"
        Me._bufferDNameLabel.Size = New System.Drawing.Size(100, 97)
        Me._bufferDNameLabel.TabIndex = 1
        Me._bufferDNameLabel.Text = "Buffer D"
        Me._bufferDNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_bufferCPanel
        '
        Me._bufferCPanel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me._bufferCPanel.Controls.Add(Me._bufferCPositionLabel)
        Me._bufferCPanel.Controls.Add(Me._bufferCNameLabel)
        Me._bufferCPanel.Location = New System.Drawing.Point(292, 49)
        Me._bufferCPanel.Name = "_bufferCPanel"
        Me._bufferCPanel.Size = New System.Drawing.Size(148, 94)
        Me._bufferCPanel.TabIndex = 2
        '
        '_bufferCPositionLabel
        '
        Me._bufferCPositionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._bufferCPositionLabel.Image = CType(resources.GetObject("_bufferCPositionLabel.Image"), System.Drawing.Image)
        Me._bufferCPositionLabel.Location = New System.Drawing.Point(8, 14)
        Me._bufferCPositionLabel.Name = "_bufferCPositionLabel"
        Me._bufferCPositionLabel.Size = New System.Drawing.Size(32, 48)
        Me._bufferCPositionLabel.TabIndex = 2
        Me._bufferCPositionLabel.Text = "C"
        Me._bufferCPositionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_bufferCNameLabel
        '
        Me._bufferCNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._bufferCNameLabel.Location = New System.Drawing.Point(40, 0)
        Me._bufferCNameLabel.Name = "_bufferCNameLabel"
        Me._bufferCNameLabel.Size = New System.Drawing.Size(100, 97)
        Me._bufferCNameLabel.TabIndex = 1
        Me._bufferCNameLabel.Text = "Buffer C"
        Me._bufferCNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_bufferBPanel
        '
        Me._bufferBPanel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me._bufferBPanel.Controls.Add(Me._bufferBPositionLabel)
        Me._bufferBPanel.Controls.Add(Me._bufferBNameLabel)
        Me._bufferBPanel.Location = New System.Drawing.Point(146, 49)
        Me._bufferBPanel.Name = "_bufferBPanel"
        Me._bufferBPanel.Size = New System.Drawing.Size(148, 94)
        Me._bufferBPanel.TabIndex = 1
        '
        '_bufferBPositionLabel
        '
        Me._bufferBPositionLabel.BackColor = System.Drawing.Color.Transparent
        Me._bufferBPositionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._bufferBPositionLabel.Image = CType(resources.GetObject("_bufferBPositionLabel.Image"), System.Drawing.Image)
        Me._bufferBPositionLabel.Location = New System.Drawing.Point(8, 14)
        Me._bufferBPositionLabel.Name = "_bufferBPositionLabel"
        Me._bufferBPositionLabel.Size = New System.Drawing.Size(32, 48)
        Me._bufferBPositionLabel.TabIndex = 2
        Me._bufferBPositionLabel.Text = "B"
        Me._bufferBPositionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_bufferBNameLabel
        '
        Me._bufferBNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._bufferBNameLabel.Location = New System.Drawing.Point(40, 0)
        Me._bufferBNameLabel.Name = "_bufferBNameLabel"
        Me._bufferBNameLabel.Size = New System.Drawing.Size(100, 97)
        Me._bufferBNameLabel.TabIndex = 1
        Me._bufferBNameLabel.Text = "Buffer B"
        Me._bufferBNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_bufferAPanel
        '
        Me._bufferAPanel.Controls.Add(Me._bufferAPositionLabel)
        Me._bufferAPanel.Controls.Add(Me._bufferANameLabel)
        Me._bufferAPanel.Location = New System.Drawing.Point(0, 49)
        Me._bufferAPanel.Name = "_bufferAPanel"
        Me._bufferAPanel.Size = New System.Drawing.Size(148, 106)
        Me._bufferAPanel.TabIndex = 0
        '
        '_bufferAPositionLabel
        '
        Me._bufferAPositionLabel.BackColor = System.Drawing.Color.Transparent
        Me._bufferAPositionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._bufferAPositionLabel.Image = CType(resources.GetObject("_bufferAPositionLabel.Image"), System.Drawing.Image)
        Me._bufferAPositionLabel.Location = New System.Drawing.Point(8, 14)
        Me._bufferAPositionLabel.Name = "_bufferAPositionLabel"
        Me._bufferAPositionLabel.Size = New System.Drawing.Size(32, 48)
        Me._bufferAPositionLabel.TabIndex = 2
        Me._bufferAPositionLabel.Text = "A"
        Me._bufferAPositionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_bufferANameLabel
        '
        Me._bufferANameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._bufferANameLabel.Location = New System.Drawing.Point(40, 0)
        Me._bufferANameLabel.Name = "_bufferANameLabel"
        Me._bufferANameLabel.Size = New System.Drawing.Size(100, 103)
        Me._bufferANameLabel.TabIndex = 1
        Me._bufferANameLabel.Text = "Buffer A"
        Me._bufferANameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_richTextBoxPanel
        '
        Me._richTextBoxPanel.Controls.Add(Me._fontStyleToolStrip)
        Me._richTextBoxPanel.Controls.Add(Me._protocolRichTextBox)
        Me._richTextBoxPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._richTextBoxPanel.Location = New System.Drawing.Point(0, 0)
        Me._richTextBoxPanel.Name = "_richTextBoxPanel"
        Me._richTextBoxPanel.Size = New System.Drawing.Size(616, 372)
        Me._richTextBoxPanel.TabIndex = 4
        '
        '_fontStyleToolStrip
        '
        Me._fontStyleToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me._fontStyleToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._fontsToolStripComboBox, Me._fontSizeToolStripComboBox, Me._toolStripSeparator1, Me._boldToolStripButton, Me._italicToolStripButton, Me._underlineToolStripButton})
        Me._fontStyleToolStrip.Location = New System.Drawing.Point(0, 0)
        Me._fontStyleToolStrip.Name = "_fontStyleToolStrip"
        Me._fontStyleToolStrip.Size = New System.Drawing.Size(616, 25)
        Me._fontStyleToolStrip.TabIndex = 1
        Me._fontStyleToolStrip.Text = "ToolStrip1"
        '
        '_fontsToolStripComboBox
        '
        Me._fontsToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._fontsToolStripComboBox.Name = "_fontsToolStripComboBox"
        Me._fontsToolStripComboBox.Size = New System.Drawing.Size(156, 25)
        '
        '_fontSizeToolStripComboBox
        '
        Me._fontSizeToolStripComboBox.AutoSize = False
        Me._fontSizeToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._fontSizeToolStripComboBox.Name = "_fontSizeToolStripComboBox"
        Me._fontSizeToolStripComboBox.Size = New System.Drawing.Size(50, 21)
        '
        '_toolStripSeparator1
        '
        Me._toolStripSeparator1.Name = "_toolStripSeparator1"
        Me._toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        '_boldToolStripButton
        '
        Me._boldToolStripButton.CheckOnClick = True
        Me._boldToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._boldToolStripButton.Image = CType(resources.GetObject("_boldToolStripButton.Image"), System.Drawing.Image)
        Me._boldToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._boldToolStripButton.Name = "_boldToolStripButton"
        Me._boldToolStripButton.Size = New System.Drawing.Size(23, 22)
        '
        '_italicToolStripButton
        '
        Me._italicToolStripButton.CheckOnClick = True
        Me._italicToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._italicToolStripButton.Image = CType(resources.GetObject("_italicToolStripButton.Image"), System.Drawing.Image)
        Me._italicToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._italicToolStripButton.Name = "_italicToolStripButton"
        Me._italicToolStripButton.Size = New System.Drawing.Size(23, 22)
        '
        '_underlineToolStripButton
        '
        Me._underlineToolStripButton.CheckOnClick = True
        Me._underlineToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._underlineToolStripButton.Image = CType(resources.GetObject("_underlineToolStripButton.Image"), System.Drawing.Image)
        Me._underlineToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._underlineToolStripButton.Name = "_underlineToolStripButton"
        Me._underlineToolStripButton.Size = New System.Drawing.Size(23, 22)
        '
        'PrepareRunWizardStep
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 567)
        Me.Controls.Add(Me._richTextBoxPanel)
        Me.Controls.Add(Me._buffersPanel)
        Me.Controls.Add(Me._buttonsPanel)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 280)
        Me.Name = "PrepareRunWizardStep"
        Me.ShowInTaskbar = False
        Me.Text = "Prepare Run Protocol"
        Me._buttonsPanel.ResumeLayout(False)
        Me._buffersPanel.ResumeLayout(False)
        Me._buffersPanel.PerformLayout()
        Me._bufferDPanel.ResumeLayout(False)
        Me._bufferCPanel.ResumeLayout(False)
        Me._bufferBPanel.ResumeLayout(False)
        Me._bufferAPanel.ResumeLayout(False)
        Me._richTextBoxPanel.ResumeLayout(False)
        Me._richTextBoxPanel.PerformLayout()
        Me._fontStyleToolStrip.ResumeLayout(False)
        Me._fontStyleToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
