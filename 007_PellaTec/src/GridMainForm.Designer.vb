Partial Class GridMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridMainForm))
        Me._dataGridView = New System.Windows.Forms.DataGridView()
        Me._copyPasteContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearSelectedCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._sendButton = New System.Windows.Forms.Button()
        Me._debugButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._aboutButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me._reagenRackLabel = New System.Windows.Forms.Label()
        Me._reagentRackCombo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._sampleRackCombo = New System.Windows.Forms.ComboBox()
        CType(Me._dataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._copyPasteContextMenuStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_dataGridView
        '
        Me._dataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._dataGridView.BackgroundColor = System.Drawing.Color.White
        Me._dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._dataGridView.ContextMenuStrip = Me._copyPasteContextMenuStrip
        Me._dataGridView.Location = New System.Drawing.Point(12, 80)
        Me._dataGridView.Name = "_dataGridView"
        Me._dataGridView.Size = New System.Drawing.Size(1084, 734)
        Me._dataGridView.TabIndex = 2
        '
        '_copyPasteContextMenuStrip
        '
        Me._copyPasteContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ClearSelectedCellsToolStripMenuItem})
        Me._copyPasteContextMenuStrip.Name = "ContextMenuStrip1"
        Me._copyPasteContextMenuStrip.Size = New System.Drawing.Size(174, 70)
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.CopyToolStripMenuItem.Text = "C&opy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'ClearSelectedCellsToolStripMenuItem
        '
        Me.ClearSelectedCellsToolStripMenuItem.Name = "ClearSelectedCellsToolStripMenuItem"
        Me.ClearSelectedCellsToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.ClearSelectedCellsToolStripMenuItem.Text = "C&lear selected cells"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(940, 820)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 6
        Me._cancelButton.Text = "&Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        '_sendButton
        '
        Me._sendButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._sendButton.Location = New System.Drawing.Point(1021, 820)
        Me._sendButton.Name = "_sendButton"
        Me._sendButton.Size = New System.Drawing.Size(75, 23)
        Me._sendButton.TabIndex = 7
        Me._sendButton.Text = "&Send"
        Me._sendButton.UseVisualStyleBackColor = True
        '
        '_debugButton
        '
        Me._debugButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._debugButton.Location = New System.Drawing.Point(523, 820)
        Me._debugButton.Name = "_debugButton"
        Me._debugButton.Size = New System.Drawing.Size(75, 23)
        Me._debugButton.TabIndex = 5
        Me._debugButton.Text = "&Debug"
        Me._debugButton.UseVisualStyleBackColor = True
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(12, 820)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 3
        Me._helpButton.Text = "&Help"
        Me._helpButton.UseVisualStyleBackColor = True
        '
        '_aboutButton
        '
        Me._aboutButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._aboutButton.Location = New System.Drawing.Point(93, 820)
        Me._aboutButton.Name = "_aboutButton"
        Me._aboutButton.Size = New System.Drawing.Size(75, 23)
        Me._aboutButton.TabIndex = 4
        Me._aboutButton.Text = "&About..."
        Me._aboutButton.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me._reagenRackLabel)
        Me.GroupBox1.Controls.Add(Me._reagentRackCombo)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me._sampleRackCombo)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(574, 62)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Rack configuration"
        '
        '_reagenRackLabel
        '
        Me._reagenRackLabel.AutoSize = True
        Me._reagenRackLabel.Location = New System.Drawing.Point(321, 19)
        Me._reagenRackLabel.Name = "_reagenRackLabel"
        Me._reagenRackLabel.Size = New System.Drawing.Size(77, 13)
        Me._reagenRackLabel.TabIndex = 3
        Me._reagenRackLabel.Text = "Reagent Rack"
        '
        '_reagentRackCombo
        '
        Me._reagentRackCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reagentRackCombo.FormattingEnabled = True
        Me._reagentRackCombo.Location = New System.Drawing.Point(324, 35)
        Me._reagentRackCombo.Name = "_reagentRackCombo"
        Me._reagentRackCombo.Size = New System.Drawing.Size(239, 21)
        Me._reagentRackCombo.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Microplate"
        '
        '_sampleRackCombo
        '
        Me._sampleRackCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._sampleRackCombo.FormattingEnabled = True
        Me._sampleRackCombo.Location = New System.Drawing.Point(6, 35)
        Me._sampleRackCombo.Name = "_sampleRackCombo"
        Me._sampleRackCombo.Size = New System.Drawing.Size(239, 21)
        Me._sampleRackCombo.TabIndex = 0
        '
        'GridMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1108, 855)
        Me.Controls.Add(Me._aboutButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._debugButton)
        Me.Controls.Add(Me._sendButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._dataGridView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "GridMainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Solrato S200 position and Sample Import"
        CType(Me._dataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me._copyPasteContextMenuStrip.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _dataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _sendButton As System.Windows.Forms.Button
    Friend WithEvents _debugButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _aboutButton As System.Windows.Forms.Button
    Friend WithEvents _copyPasteContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearSelectedCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _sampleRackCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _reagenRackLabel As System.Windows.Forms.Label
    Friend WithEvents _reagentRackCombo As System.Windows.Forms.ComboBox
End Class
