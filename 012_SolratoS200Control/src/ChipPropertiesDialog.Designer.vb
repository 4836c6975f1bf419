Imports Solrato.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChipPropertiesDialog
    Inherits CloseableBaseForm

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _instrumentChipGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _ifcTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _ifcTypeTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _chipTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _chipTypeTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _firstUseDateLabel As System.Windows.Forms.Label
    Friend WithEvents _firstUseDateTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _chipLotNrLabel As System.Windows.Forms.Label
    Friend WithEvents _chipLotNrTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _chipIdLabel As System.Windows.Forms.Label
    Friend WithEvents _chipIdTitleLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._helpButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._instrumentChipGrid = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._ifcTypeLabel = New System.Windows.Forms.Label
        Me._ifcTypeTitleLabel = New System.Windows.Forms.Label
        Me._chipTypeLabel = New System.Windows.Forms.Label
        Me._chipTypeTitleLabel = New System.Windows.Forms.Label
        Me._firstUseDateLabel = New System.Windows.Forms.Label
        Me._firstUseDateTitleLabel = New System.Windows.Forms.Label
        Me._chipLotNrLabel = New System.Windows.Forms.Label
        Me._chipLotNrTitleLabel = New System.Windows.Forms.Label
        Me._chipIdLabel = New System.Windows.Forms.Label
        Me._chipIdTitleLabel = New System.Windows.Forms.Label
        CType(Me._instrumentChipGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 289)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 11
        Me._helpButton.Text = "&Help"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(682, 289)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 12
        Me._closeButton.Text = "Close"
        '
        '_instrumentChipGrid
        '
        Me._instrumentChipGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._instrumentChipGrid.Location = New System.Drawing.Point(8, 88)
        Me._instrumentChipGrid.Name = "_instrumentChipGrid"
        Me._instrumentChipGrid.Size = New System.Drawing.Size(744, 192)
        Me._instrumentChipGrid.SmartSizeBox = False
        Me._instrumentChipGrid.TabIndex = 10
        '
        '_ifcTypeLabel
        '
        Me._ifcTypeLabel.Location = New System.Drawing.Point(288, 64)
        Me._ifcTypeLabel.Name = "_ifcTypeLabel"
        Me._ifcTypeLabel.Size = New System.Drawing.Size(136, 16)
        Me._ifcTypeLabel.TabIndex = 9
        Me._ifcTypeLabel.Text = "Label9"
        '
        '_ifcTypeTitleLabel
        '
        Me._ifcTypeTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._ifcTypeTitleLabel.Location = New System.Drawing.Point(288, 48)
        Me._ifcTypeTitleLabel.Name = "_ifcTypeTitleLabel"
        Me._ifcTypeTitleLabel.Size = New System.Drawing.Size(101, 16)
        Me._ifcTypeTitleLabel.TabIndex = 8
        Me._ifcTypeTitleLabel.Text = "IFC type:"
        '
        '_chipTypeLabel
        '
        Me._chipTypeLabel.Location = New System.Drawing.Point(8, 64)
        Me._chipTypeLabel.Name = "_chipTypeLabel"
        Me._chipTypeLabel.Size = New System.Drawing.Size(176, 16)
        Me._chipTypeLabel.TabIndex = 7
        Me._chipTypeLabel.Text = "Label7"
        '
        '_chipTypeTitleLabel
        '
        Me._chipTypeTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chipTypeTitleLabel.Location = New System.Drawing.Point(8, 48)
        Me._chipTypeTitleLabel.Name = "_chipTypeTitleLabel"
        Me._chipTypeTitleLabel.Size = New System.Drawing.Size(176, 16)
        Me._chipTypeTitleLabel.TabIndex = 6
        Me._chipTypeTitleLabel.Text = "Chip type:"
        '
        '_firstUseDateLabel
        '
        Me._firstUseDateLabel.Location = New System.Drawing.Point(576, 24)
        Me._firstUseDateLabel.Name = "_firstUseDateLabel"
        Me._firstUseDateLabel.Size = New System.Drawing.Size(168, 16)
        Me._firstUseDateLabel.TabIndex = 5
        Me._firstUseDateLabel.Text = "Label5"
        '
        '_firstUseDateTitleLabel
        '
        Me._firstUseDateTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._firstUseDateTitleLabel.Location = New System.Drawing.Point(576, 8)
        Me._firstUseDateTitleLabel.Name = "_firstUseDateTitleLabel"
        Me._firstUseDateTitleLabel.Size = New System.Drawing.Size(157, 16)
        Me._firstUseDateTitleLabel.TabIndex = 4
        Me._firstUseDateTitleLabel.Text = "First dock date:"
        '
        '_chipLotNrLabel
        '
        Me._chipLotNrLabel.Location = New System.Drawing.Point(288, 24)
        Me._chipLotNrLabel.Name = "_chipLotNrLabel"
        Me._chipLotNrLabel.Size = New System.Drawing.Size(280, 16)
        Me._chipLotNrLabel.TabIndex = 3
        Me._chipLotNrLabel.Text = "Label3"
        '
        '_chipLotNrTitleLabel
        '
        Me._chipLotNrTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chipLotNrTitleLabel.Location = New System.Drawing.Point(288, 8)
        Me._chipLotNrTitleLabel.Name = "_chipLotNrTitleLabel"
        Me._chipLotNrTitleLabel.Size = New System.Drawing.Size(136, 16)
        Me._chipLotNrTitleLabel.TabIndex = 2
        Me._chipLotNrTitleLabel.Text = "Chip lot no:"
        '
        '_chipIdLabel
        '
        Me._chipIdLabel.Location = New System.Drawing.Point(8, 24)
        Me._chipIdLabel.Name = "_chipIdLabel"
        Me._chipIdLabel.Size = New System.Drawing.Size(280, 16)
        Me._chipIdLabel.TabIndex = 1
        Me._chipIdLabel.Text = "WWWWWWWWWWWWWWWWWWWWWWWWW"
        '
        '_chipIdTitleLabel
        '
        Me._chipIdTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chipIdTitleLabel.Location = New System.Drawing.Point(8, 8)
        Me._chipIdTitleLabel.Name = "_chipIdTitleLabel"
        Me._chipIdTitleLabel.Size = New System.Drawing.Size(64, 16)
        Me._chipIdTitleLabel.TabIndex = 0
        Me._chipIdTitleLabel.Text = "Chip id:"
        '
        'ChipPropertiesDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(762, 319)
        Me.Controls.Add(Me._instrumentChipGrid)
        Me.Controls.Add(Me._ifcTypeLabel)
        Me.Controls.Add(Me._ifcTypeTitleLabel)
        Me.Controls.Add(Me._chipTypeLabel)
        Me.Controls.Add(Me._chipTypeTitleLabel)
        Me.Controls.Add(Me._firstUseDateLabel)
        Me.Controls.Add(Me._firstUseDateTitleLabel)
        Me.Controls.Add(Me._chipLotNrLabel)
        Me.Controls.Add(Me._chipLotNrTitleLabel)
        Me.Controls.Add(Me._chipIdLabel)
        Me.Controls.Add(Me._chipIdTitleLabel)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._closeButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChipPropertiesDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Chip Properties"
        CType(Me._instrumentChipGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
