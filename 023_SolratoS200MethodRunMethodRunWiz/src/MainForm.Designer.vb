Option Explicit On 
Option Strict On

Partial Class MainForm
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents _workAreaBackPanel As System.Windows.Forms.Panel
    Friend WithEvents _workAreaPanel As System.Windows.Forms.Panel
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _upperPanel As System.Windows.Forms.Panel
    Friend WithEvents PanelNav As System.Windows.Forms.Panel
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _saveAsButton As System.Windows.Forms.Button
    Friend WithEvents _saveButton As System.Windows.Forms.Button
    Friend WithEvents _runButton As System.Windows.Forms.Button
    Friend WithEvents _verificationButton As System.Windows.Forms.Button
    Friend WithEvents _defineCyclesButton As System.Windows.Forms.Button
    Friend WithEvents _defineBlocksButton As System.Windows.Forms.Button
    Friend WithEvents _methodSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _overviewButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents _buttonArrowImage As System.Windows.Forms.PictureBox
    Friend WithEvents _buttonsPanel As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me._workAreaBackPanel = New System.Windows.Forms.Panel()
        Me._workAreaPanel = New System.Windows.Forms.Panel()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._upperPanel = New System.Windows.Forms.Panel()
        Me.PanelNav = New System.Windows.Forms.Panel()
        Me._runButton = New System.Windows.Forms.Button()
        Me._verificationButton = New System.Windows.Forms.Button()
        Me._defineCyclesButton = New System.Windows.Forms.Button()
        Me._defineBlocksButton = New System.Windows.Forms.Button()
        Me._methodSettingsButton = New System.Windows.Forms.Button()
        Me._overviewButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me._buttonArrowImage = New System.Windows.Forms.PictureBox()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._closeButton = New System.Windows.Forms.Button()
        Me._saveAsButton = New System.Windows.Forms.Button()
        Me._saveButton = New System.Windows.Forms.Button()
        Me._buttonsPanel = New System.Windows.Forms.Panel()
        Me._workAreaBackPanel.SuspendLayout()
        Me._upperPanel.SuspendLayout()
        Me.PanelNav.SuspendLayout()
        CType(Me._buttonArrowImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        '
        '_workAreaBackPanel
        '
        Me._workAreaBackPanel.BackColor = System.Drawing.SystemColors.Control
        Me._workAreaBackPanel.Controls.Add(Me._workAreaPanel)
        Me._workAreaBackPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._workAreaBackPanel.Location = New System.Drawing.Point(129, 6)
        Me._workAreaBackPanel.Name = "_workAreaBackPanel"
        Me._workAreaBackPanel.Padding = New System.Windows.Forms.Padding(4)
        Me._workAreaBackPanel.Size = New System.Drawing.Size(856, 664)
        Me._workAreaBackPanel.TabIndex = 1
        '
        '_workAreaPanel
        '
        Me._workAreaPanel.BackColor = System.Drawing.SystemColors.Control
        Me._workAreaPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._workAreaPanel.Location = New System.Drawing.Point(4, 4)
        Me._workAreaPanel.Name = "_workAreaPanel"
        Me._workAreaPanel.Size = New System.Drawing.Size(848, 656)
        Me._workAreaPanel.TabIndex = 0
        '
        '_upperPanel
        '
        Me._upperPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._upperPanel.Controls.Add(Me._workAreaBackPanel)
        Me._upperPanel.Controls.Add(Me.PanelNav)
        Me._upperPanel.Location = New System.Drawing.Point(0, 0)
        Me._upperPanel.Name = "_upperPanel"
        Me._upperPanel.Padding = New System.Windows.Forms.Padding(6)
        Me._upperPanel.Size = New System.Drawing.Size(991, 676)
        Me._upperPanel.TabIndex = 0
        '
        'PanelNav
        '
        Me.PanelNav.BackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(155, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.PanelNav.Controls.Add(Me._runButton)
        Me.PanelNav.Controls.Add(Me._verificationButton)
        Me.PanelNav.Controls.Add(Me._defineCyclesButton)
        Me.PanelNav.Controls.Add(Me._defineBlocksButton)
        Me.PanelNav.Controls.Add(Me._methodSettingsButton)
        Me.PanelNav.Controls.Add(Me._overviewButton)
        Me.PanelNav.Controls.Add(Me.GroupBox2)
        Me.PanelNav.Controls.Add(Me._buttonArrowImage)
        Me.PanelNav.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelNav.Location = New System.Drawing.Point(6, 6)
        Me.PanelNav.Name = "PanelNav"
        Me.PanelNav.Padding = New System.Windows.Forms.Padding(9, 0, 0, 0)
        Me.PanelNav.Size = New System.Drawing.Size(123, 664)
        Me.PanelNav.TabIndex = 0
        '
        '_runButton
        '
        Me._runButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._runButton.Location = New System.Drawing.Point(4, 233)
        Me._runButton.Name = "_runButton"
        Me._runButton.Size = New System.Drawing.Size(100, 23)
        Me._runButton.TabIndex = 7
        Me._runButton.Text = "Setup &Run"
        Me._runButton.UseVisualStyleBackColor = True
        '
        '_verificationButton
        '
        Me._verificationButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._verificationButton.BackColor = System.Drawing.Color.Transparent
        Me._verificationButton.Location = New System.Drawing.Point(4, 151)
        Me._verificationButton.Name = "_verificationButton"
        Me._verificationButton.Size = New System.Drawing.Size(100, 23)
        Me._verificationButton.TabIndex = 5
        Me._verificationButton.Text = "&Verification"
        Me._verificationButton.UseVisualStyleBackColor = False
        '
        '_defineCyclesButton
        '
        Me._defineCyclesButton.Location = New System.Drawing.Point(5, 115)
        Me._defineCyclesButton.Name = "_defineCyclesButton"
        Me._defineCyclesButton.Size = New System.Drawing.Size(100, 23)
        Me._defineCyclesButton.TabIndex = 3
        Me._defineCyclesButton.Text = "Cycle &Types"
        Me._defineCyclesButton.UseVisualStyleBackColor = True
        '
        '_defineBlocksButton
        '
        Me._defineBlocksButton.Location = New System.Drawing.Point(5, 79)
        Me._defineBlocksButton.Name = "_defineBlocksButton"
        Me._defineBlocksButton.Size = New System.Drawing.Size(100, 23)
        Me._defineBlocksButton.TabIndex = 2
        Me._defineBlocksButton.Text = "Assa&y Steps"
        Me._defineBlocksButton.UseVisualStyleBackColor = True
        '
        '_methodSettingsButton
        '
        Me._methodSettingsButton.Location = New System.Drawing.Point(5, 43)
        Me._methodSettingsButton.Name = "_methodSettingsButton"
        Me._methodSettingsButton.Size = New System.Drawing.Size(100, 23)
        Me._methodSettingsButton.TabIndex = 1
        Me._methodSettingsButton.Text = "&General Settings"
        Me._methodSettingsButton.UseVisualStyleBackColor = True
        '
        '_overviewButton
        '
        Me._overviewButton.Location = New System.Drawing.Point(5, 7)
        Me._overviewButton.Name = "_overviewButton"
        Me._overviewButton.Size = New System.Drawing.Size(100, 23)
        Me._overviewButton.TabIndex = 0
        Me._overviewButton.Text = "Overvie&w"
        Me._overviewButton.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.White
        Me.GroupBox2.Location = New System.Drawing.Point(4, 203)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(100, 1)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        '
        '_buttonArrowImage
        '
        Me._buttonArrowImage.Image = CType(resources.GetObject("_buttonArrowImage.Image"), System.Drawing.Image)
        Me._buttonArrowImage.Location = New System.Drawing.Point(99, 42)
        Me._buttonArrowImage.Margin = New System.Windows.Forms.Padding(0)
        Me._buttonArrowImage.Name = "_buttonArrowImage"
        Me._buttonArrowImage.Size = New System.Drawing.Size(23, 23)
        Me._buttonArrowImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me._buttonArrowImage.TabIndex = 24
        Me._buttonArrowImage.TabStop = False
        '
        '_helpButton
        '
        Me._helpButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._helpButton.Location = New System.Drawing.Point(10, 11)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        Me._helpButton.UseVisualStyleBackColor = True
        '
        '_closeButton
        '
        Me._closeButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.Location = New System.Drawing.Point(889, 13)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 3
        Me._closeButton.Text = "&Close"
        Me._closeButton.UseVisualStyleBackColor = True
        '
        '_saveAsButton
        '
        Me._saveAsButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._saveAsButton.Location = New System.Drawing.Point(208, 12)
        Me._saveAsButton.Name = "_saveAsButton"
        Me._saveAsButton.Size = New System.Drawing.Size(75, 23)
        Me._saveAsButton.TabIndex = 2
        Me._saveAsButton.Text = "Save &As..."
        Me._saveAsButton.UseVisualStyleBackColor = True
        '
        '_saveButton
        '
        Me._saveButton.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me._saveButton.Location = New System.Drawing.Point(127, 12)
        Me._saveButton.Name = "_saveButton"
        Me._saveButton.Size = New System.Drawing.Size(75, 23)
        Me._saveButton.TabIndex = 1
        Me._saveButton.Text = "&Save"
        Me._saveButton.UseVisualStyleBackColor = True
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.BackColor = System.Drawing.SystemColors.Control
        Me._buttonsPanel.Controls.Add(Me._saveAsButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._saveButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 678)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(992, 44)
        Me._buttonsPanel.TabIndex = 1
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(155, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(992, 722)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._upperPanel)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1000, 760)
        Me.Name = "MainForm"
        Me.ShowInTaskbar = False
        Me.Text = "Main"
        Me._workAreaBackPanel.ResumeLayout(False)
        Me._upperPanel.ResumeLayout(False)
        Me.PanelNav.ResumeLayout(False)
        CType(Me._buttonArrowImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
