<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartRunWizardStep
    Inherits Solrato.Windows.Forms.CloseableBaseForm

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

    Friend WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _nextButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _rackTray As Solrato.Windows.Forms.RackTray.RackTray
    Friend WithEvents _reagentRackComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _sampleRackComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _ejectRackButton As System.Windows.Forms.Button
    Friend WithEvents _flowTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _flowpathAndDetectionUserControl As ManualRun.FlowpathAndDetectionUserControl
    Friend WithEvents _flowGroupBox As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Rack1 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack()
        Dim Rack2 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack()
        Dim Rack3 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartRunWizardStep))
        Me._buttonsPanel = New System.Windows.Forms.Panel()
        Me._closeButton = New System.Windows.Forms.Button()
        Me._nextButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._ejectRackButton = New System.Windows.Forms.Button()
        Me._rackTray = New Solrato.Windows.Forms.RackTray.RackTray()
        Me._reagentRackComboBox = New System.Windows.Forms.ComboBox()
        Me._sampleRackComboBox = New System.Windows.Forms.ComboBox()
        Me._flowTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._flowpathAndDetectionUserControl = New ManualRun.FlowpathAndDetectionUserControl()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._flowGroupBox = New System.Windows.Forms.GroupBox()
        Me._buttonsPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._flowGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._ejectRackButton)
        Me._buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 471)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(642, 40)
        Me._buttonsPanel.TabIndex = 5
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(558, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 3
        Me._closeButton.Text = "&Close"
        '
        '_nextButton
        '
        Me._nextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._nextButton.Location = New System.Drawing.Point(480, 8)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 2
        Me._nextButton.Text = "&Start"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 8)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_ejectRackButton
        '
        Me._ejectRackButton.Location = New System.Drawing.Point(92, 8)
        Me._ejectRackButton.Name = "_ejectRackButton"
        Me._ejectRackButton.Size = New System.Drawing.Size(75, 23)
        Me._ejectRackButton.TabIndex = 1
        Me._ejectRackButton.Text = "&Eject Rack"
        '
        '_rackTray
        '
        Me._rackTray.HideSelection = True
        Me._rackTray.Highlight = False
        Me._rackTray.Location = New System.Drawing.Point(428, 0)
        Me._rackTray.Name = "_rackTray"
        Me._rackTray.RackTrayType = Solrato.Windows.Forms.RackTray.RackTrayTypes.NoReagentStation
        Rack1.EnableVialVolumeOveruseProtection = True
        Rack1.IncludeRackIdInVialDisplayNames = True
        Rack1.Locked = False
        Rack1.RackPositionId = "R2"
        Rack1.Tag = Nothing
        Rack1.ToStringValue = Nothing
        Rack1.UserDefinedId = ""
        Me._rackTray.ReagentRack = Rack1
        Rack2.EnableVialVolumeOveruseProtection = True
        Rack2.IncludeRackIdInVialDisplayNames = True
        Rack2.Locked = False
        Rack2.RackPositionId = "S"
        Rack2.Tag = Nothing
        Rack2.ToStringValue = Nothing
        Rack2.UserDefinedId = ""
        Me._rackTray.ReagentStationRack = Rack2
        Me._rackTray.ReservedReagentRackTitleHeight = 21
        Me._rackTray.ReservedSampleRackTitleHeight = 21
        Rack3.EnableVialVolumeOveruseProtection = True
        Rack3.IncludeRackIdInVialDisplayNames = True
        Rack3.Locked = False
        Rack3.RackPositionId = "R1"
        Rack3.Tag = Nothing
        Rack3.ToStringValue = Nothing
        Rack3.UserDefinedId = ""
        Me._rackTray.SampleRack = Rack3
        Me._rackTray.SelectedVial = Nothing
        Me._rackTray.Size = New System.Drawing.Size(216, 468)
        Me._rackTray.TabIndex = 2
        Me._rackTray.TabStop = False
        Me._rackTray.Text = "RackTray1"
        '
        '_reagentRackComboBox
        '
        Me._reagentRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reagentRackComboBox.Location = New System.Drawing.Point(440, 4)
        Me._reagentRackComboBox.Name = "_reagentRackComboBox"
        Me._reagentRackComboBox.Size = New System.Drawing.Size(164, 21)
        Me._reagentRackComboBox.TabIndex = 3
        '
        '_sampleRackComboBox
        '
        Me._sampleRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._sampleRackComboBox.Location = New System.Drawing.Point(444, 164)
        Me._sampleRackComboBox.Name = "_sampleRackComboBox"
        Me._sampleRackComboBox.Size = New System.Drawing.Size(164, 21)
        Me._sampleRackComboBox.TabIndex = 4
        '
        '_flowTextBox
        '
        Me._flowTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowTextBox.Location = New System.Drawing.Point(116, 32)
        Me._flowTextBox.MaxLength = 4
        Me._flowTextBox.Name = "_flowTextBox"
        Me._flowTextBox.Size = New System.Drawing.Size(36, 20)
        Me._flowTextBox.TabIndex = 1
        Me._flowTextBox.Text = "30"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me.Label2.Location = New System.Drawing.Point(56, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "&Flow rate:"
        '
        '_flowpathAndDetectionUserControl
        '
        Me._flowpathAndDetectionUserControl.DetectionMode = ""
        Me._flowpathAndDetectionUserControl.EditDetectionMode = True
        Me._flowpathAndDetectionUserControl.FlowPath = ""
        Me._flowpathAndDetectionUserControl.Location = New System.Drawing.Point(8, 92)
        Me._flowpathAndDetectionUserControl.Name = "_flowpathAndDetectionUserControl"
        Me._flowpathAndDetectionUserControl.Size = New System.Drawing.Size(420, 200)
        Me._flowpathAndDetectionUserControl.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 28)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(36, 32)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me.Label1.Location = New System.Drawing.Point(152, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "(µl/min)"
        '
        '_flowGroupBox
        '
        Me._flowGroupBox.Controls.Add(Me.Label1)
        Me._flowGroupBox.Controls.Add(Me.PictureBox1)
        Me._flowGroupBox.Controls.Add(Me.Label2)
        Me._flowGroupBox.Controls.Add(Me._flowTextBox)
        Me._flowGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._flowGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._flowGroupBox.Name = "_flowGroupBox"
        Me._flowGroupBox.Size = New System.Drawing.Size(416, 76)
        Me._flowGroupBox.TabIndex = 0
        Me._flowGroupBox.TabStop = False
        Me._flowGroupBox.Text = "Flow"
        '
        'StartRunWizardStep
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(642, 511)
        Me.Controls.Add(Me._flowGroupBox)
        Me.Controls.Add(Me._flowpathAndDetectionUserControl)
        Me.Controls.Add(Me._sampleRackComboBox)
        Me.Controls.Add(Me._reagentRackComboBox)
        Me.Controls.Add(Me._rackTray)
        Me.Controls.Add(Me._buttonsPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StartRunWizardStep"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Manual Run"
        Me._buttonsPanel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._flowGroupBox.ResumeLayout(False)
        Me._flowGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
