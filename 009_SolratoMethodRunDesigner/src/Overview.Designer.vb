Option Strict On
Option Explicit On 

Partial Class Overview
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

    Private WithEvents _blockLayoutControl As Solrato.MethodRun.Designer.BlockLayoutControl
    Private WithEvents _assayStepSettingsTextBox As System.Windows.Forms.TextBox
    Private WithEvents _cycleTypeSettingsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _assayStepsLabel As System.Windows.Forms.Label
    Friend WithEvents _assayStepSettingsLabel As System.Windows.Forms.Label
    Friend WithEvents _cycleTypeSettingsLabel As System.Windows.Forms.Label
    Friend WithEvents _collapseAllButton As System.Windows.Forms.Button
    Friend WithEvents _expandAllButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents SolratoSplitter1 As SolratoSplitter
    Friend WithEvents SolratoSplitter2 As SolratoSplitter

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._blockLayoutControl = New Solrato.MethodRun.Designer.BlockLayoutControl
        Me._assayStepSettingsTextBox = New System.Windows.Forms.TextBox
        Me._cycleTypeSettingsTreeView = New System.Windows.Forms.TreeView
        Me._assayStepsLabel = New System.Windows.Forms.Label
        Me._assayStepSettingsLabel = New System.Windows.Forms.Label
        Me._cycleTypeSettingsLabel = New System.Windows.Forms.Label
        Me._collapseAllButton = New System.Windows.Forms.Button
        Me._expandAllButton = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me._generalSettingsLabel = New System.Windows.Forms.Label
        Me._generalSettingsTextBox = New System.Windows.Forms.TextBox
        Me.SolratoSplitter2 = New SolratoSplitter
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        '_blockLayoutControl
        '
        Me._blockLayoutControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._blockLayoutControl.Location = New System.Drawing.Point(8, 24)
        Me._blockLayoutControl.Name = "_blockLayoutControl"
        Me._blockLayoutControl.Size = New System.Drawing.Size(512, 608)
        Me._blockLayoutControl.TabIndex = 1
        '
        '_assayStepSettingsTextBox
        '
        Me._assayStepSettingsTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._assayStepSettingsTextBox.Location = New System.Drawing.Point(16, 132)
        Me._assayStepSettingsTextBox.Multiline = True
        Me._assayStepSettingsTextBox.Name = "_assayStepSettingsTextBox"
        Me._assayStepSettingsTextBox.ReadOnly = True
        Me._assayStepSettingsTextBox.Size = New System.Drawing.Size(248, 64)
        Me._assayStepSettingsTextBox.TabIndex = 3
        '
        '_cycleTypeSettingsTreeView
        '
        Me._cycleTypeSettingsTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cycleTypeSettingsTreeView.BackColor = System.Drawing.SystemColors.Control
        Me._cycleTypeSettingsTreeView.Location = New System.Drawing.Point(16, 232)
        Me._cycleTypeSettingsTreeView.Name = "_cycleTypeSettingsTreeView"
        Me._cycleTypeSettingsTreeView.Size = New System.Drawing.Size(248, 368)
        Me._cycleTypeSettingsTreeView.TabIndex = 5
        '
        '_assayStepsLabel
        '
        Me._assayStepsLabel.AutoSize = True
        Me._assayStepsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._assayStepsLabel.Location = New System.Drawing.Point(8, 8)
        Me._assayStepsLabel.Name = "_assayStepsLabel"
        Me._assayStepsLabel.Size = New System.Drawing.Size(74, 13)
        Me._assayStepsLabel.TabIndex = 0
        Me._assayStepsLabel.Text = "Assay steps"
        '
        '_assayStepSettingsLabel
        '
        Me._assayStepSettingsLabel.AutoSize = True
        Me._assayStepSettingsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._assayStepSettingsLabel.Location = New System.Drawing.Point(16, 116)
        Me._assayStepSettingsLabel.Name = "_assayStepSettingsLabel"
        Me._assayStepSettingsLabel.Size = New System.Drawing.Size(145, 13)
        Me._assayStepSettingsLabel.TabIndex = 2
        Me._assayStepSettingsLabel.Text = "Label text set by code..."
        '
        '_cycleTypeSettingsLabel
        '
        Me._cycleTypeSettingsLabel.AutoSize = True
        Me._cycleTypeSettingsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cycleTypeSettingsLabel.Location = New System.Drawing.Point(16, 216)
        Me._cycleTypeSettingsLabel.Name = "_cycleTypeSettingsLabel"
        Me._cycleTypeSettingsLabel.Size = New System.Drawing.Size(145, 13)
        Me._cycleTypeSettingsLabel.TabIndex = 4
        Me._cycleTypeSettingsLabel.Text = "Label text set by code..."
        '
        '_collapseAllButton
        '
        Me._collapseAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._collapseAllButton.Location = New System.Drawing.Point(162, 608)
        Me._collapseAllButton.Name = "_collapseAllButton"
        Me._collapseAllButton.Size = New System.Drawing.Size(96, 23)
        Me._collapseAllButton.TabIndex = 7
        Me._collapseAllButton.Text = "Collapse All"
        '
        '_expandAllButton
        '
        Me._expandAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._expandAllButton.Location = New System.Drawing.Point(50, 608)
        Me._expandAllButton.Name = "_expandAllButton"
        Me._expandAllButton.Size = New System.Drawing.Size(96, 23)
        Me._expandAllButton.TabIndex = 6
        Me._expandAllButton.Text = "Expand All"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._blockLayoutControl)
        Me.Panel1.Controls.Add(Me._assayStepsLabel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(528, 640)
        Me.Panel1.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._generalSettingsLabel)
        Me.Panel2.Controls.Add(Me._generalSettingsTextBox)
        Me.Panel2.Controls.Add(Me._assayStepSettingsTextBox)
        Me.Panel2.Controls.Add(Me._cycleTypeSettingsTreeView)
        Me.Panel2.Controls.Add(Me._cycleTypeSettingsLabel)
        Me.Panel2.Controls.Add(Me._collapseAllButton)
        Me.Panel2.Controls.Add(Me._expandAllButton)
        Me.Panel2.Controls.Add(Me._assayStepSettingsLabel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(528, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(272, 640)
        Me.Panel2.TabIndex = 2
        '
        '_generalSettingsLabel
        '
        Me._generalSettingsLabel.AutoSize = True
        Me._generalSettingsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._generalSettingsLabel.Location = New System.Drawing.Point(16, 8)
        Me._generalSettingsLabel.Name = "_generalSettingsLabel"
        Me._generalSettingsLabel.Size = New System.Drawing.Size(99, 13)
        Me._generalSettingsLabel.TabIndex = 0
        Me._generalSettingsLabel.Text = "General settings"
        '
        '_generalSettingsTextBox
        '
        Me._generalSettingsTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._generalSettingsTextBox.Location = New System.Drawing.Point(16, 24)
        Me._generalSettingsTextBox.Multiline = True
        Me._generalSettingsTextBox.Name = "_generalSettingsTextBox"
        Me._generalSettingsTextBox.ReadOnly = True
        Me._generalSettingsTextBox.Size = New System.Drawing.Size(248, 72)
        Me._generalSettingsTextBox.TabIndex = 1
        '
        'SolratoSplitter2
        '
        Me.SolratoSplitter2.BorderStyle = SolratoSplitter.Border.Solid
        Me.SolratoSplitter2.Location = New System.Drawing.Point(528, 0)
        Me.SolratoSplitter2.Name = "SolratoSplitter2"
        Me.SolratoSplitter2.Size = New System.Drawing.Size(6, 640)
        Me.SolratoSplitter2.TabIndex = 1
        Me.SolratoSplitter2.TabStop = False
        '
        'Overview
        '
        Me.Controls.Add(Me.SolratoSplitter2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "Overview"
        Me.Size = New System.Drawing.Size(800, 640)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _generalSettingsTextBox As System.Windows.Forms.TextBox
    Private WithEvents _generalSettingsLabel As System.Windows.Forms.Label

End Class
