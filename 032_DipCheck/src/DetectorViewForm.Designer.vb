Partial Class DetectorViewForm
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents _pixelChart As AxBchartLib.AxBchart
    Friend WithEvents _rowChart As AxBchartLib.AxBchart
    Friend WithEvents _dipLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _dipLink2 As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _statusBar As System.Windows.Forms.StatusBar
    Friend WithEvents _informationPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _rowsPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _pixelsPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _ReadButton As System.Windows.Forms.Button
    Friend WithEvents _detectPanel As System.Windows.Forms.Panel
    Friend WithEvents _detectorSplitter As System.Windows.Forms.Splitter
    Friend WithEvents _pixelPanel As System.Windows.Forms.Panel
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _chartPanel As System.Windows.Forms.Panel
    Friend WithEvents _chartSplitter As System.Windows.Forms.Splitter
    Friend WithEvents _rowPanel As System.Windows.Forms.Panel
    Friend WithEvents _spotMapLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _settingsButton As System.Windows.Forms.Button
    Friend WithEvents _lightButton As System.Windows.Forms.Button
    Friend WithEvents _testButton As System.Windows.Forms.Button
    Friend WithEvents _initiatingPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents _optionsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _optionsShowGridlinesMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _optionsShowtooltipsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _aboutMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _aboutMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _fileMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _fileExportMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _editMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _editCopyMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _editCopyAsTextMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _fileSaveAsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _fileOpenMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsReadDetectorMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsDetectorRowsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _toolsSepMenu1 As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsStoreSlot1Menu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsStoreSlot2Menu As System.Windows.Forms.MenuItem
    Friend WithEvents _toolsSubtractSlotsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _detectorTypeComLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _repeatReadingCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _autoScaleRowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _autoScalePixelCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents detectorViewPanel As System.Windows.Forms.Panel
    Friend WithEvents detectorViewControl As DipCheck.DetectorViewUserControl
    Friend WithEvents _ledLastCurrentButton As System.Windows.Forms.Button
    Friend WithEvents _serviceCheckBox As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DipCheck.DetectorViewForm))
        Me._pixelChart = New AxBchartLib.AxBchart
        Me._rowChart = New AxBchartLib.AxBchart
        Me._dipLink = New AxBCOMLNKLib.AxBComLnk
        Me._dipLink2 = New AxBCOMLNKLib.AxBComLnk
        Me._statusBar = New System.Windows.Forms.StatusBar
        Me._informationPanel = New System.Windows.Forms.StatusBarPanel
        Me._initiatingPanel = New System.Windows.Forms.StatusBarPanel
        Me._rowsPanel = New System.Windows.Forms.StatusBarPanel
        Me._pixelsPanel = New System.Windows.Forms.StatusBarPanel
        Me._ReadButton = New System.Windows.Forms.Button
        Me._detectPanel = New System.Windows.Forms.Panel
        Me.detectorViewPanel = New System.Windows.Forms.Panel
        Me.detectorViewControl = New DipCheck.DetectorViewUserControl
        Me._detectorSplitter = New System.Windows.Forms.Splitter
        Me._pixelPanel = New System.Windows.Forms.Panel
        Me._autoScalePixelCheckBox = New System.Windows.Forms.CheckBox
        Me._bottomPanel = New System.Windows.Forms.Panel
        Me._serviceCheckBox = New System.Windows.Forms.CheckBox
        Me._ledLastCurrentButton = New System.Windows.Forms.Button
        Me._repeatReadingCheckBox = New System.Windows.Forms.CheckBox
        Me._testButton = New System.Windows.Forms.Button
        Me._lightButton = New System.Windows.Forms.Button
        Me._settingsButton = New System.Windows.Forms.Button
        Me._detectorTypeComLink = New AxBCOMLNKLib.AxBComLnk
        Me._spotMapLink = New AxBCOMLNKLib.AxBComLnk
        Me._chartPanel = New System.Windows.Forms.Panel
        Me._rowPanel = New System.Windows.Forms.Panel
        Me._autoScaleRowCheckBox = New System.Windows.Forms.CheckBox
        Me._chartSplitter = New System.Windows.Forms.Splitter
        Me._MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me._fileMenu = New System.Windows.Forms.MenuItem
        Me._fileOpenMenu = New System.Windows.Forms.MenuItem
        Me._fileSaveAsMenu = New System.Windows.Forms.MenuItem
        Me._fileExportMenu = New System.Windows.Forms.MenuItem
        Me._editMenu = New System.Windows.Forms.MenuItem
        Me._editCopyMenu = New System.Windows.Forms.MenuItem
        Me._editCopyAsTextMenu = New System.Windows.Forms.MenuItem
        Me._toolsMenu = New System.Windows.Forms.MenuItem
        Me._toolsReadDetectorMenu = New System.Windows.Forms.MenuItem
        Me._toolsDetectorRowsMenu = New System.Windows.Forms.MenuItem
        Me._toolsSepMenu1 = New System.Windows.Forms.MenuItem
        Me._toolsStoreSlot1Menu = New System.Windows.Forms.MenuItem
        Me._toolsStoreSlot2Menu = New System.Windows.Forms.MenuItem
        Me._toolsSubtractSlotsMenu = New System.Windows.Forms.MenuItem
        Me._optionsMenu = New System.Windows.Forms.MenuItem
        Me._optionsShowGridlinesMenu = New System.Windows.Forms.MenuItem
        Me._optionsShowtooltipsMenu = New System.Windows.Forms.MenuItem
        Me._aboutMenu = New System.Windows.Forms.MenuItem
        Me._aboutMenuItem = New System.Windows.Forms.MenuItem
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me._pixelChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._rowChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._dipLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._dipLink2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._informationPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._initiatingPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._rowsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._pixelsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._detectPanel.SuspendLayout()
        Me.detectorViewPanel.SuspendLayout()
        Me._pixelPanel.SuspendLayout()
        Me._bottomPanel.SuspendLayout()
        CType(Me._detectorTypeComLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._spotMapLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._chartPanel.SuspendLayout()
        Me._rowPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_pixelChart
        '
        Me._pixelChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me._pixelChart.Location = New System.Drawing.Point(0, 0)
        Me._pixelChart.Name = "_pixelChart"
        Me._pixelChart.OcxState = CType(resources.GetObject("_pixelChart.OcxState"), System.Windows.Forms.AxHost.State)
        Me._pixelChart.Size = New System.Drawing.Size(376, 151)
        Me._pixelChart.TabIndex = 8
        '
        '_rowChart
        '
        Me._rowChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me._rowChart.Location = New System.Drawing.Point(0, 0)
        Me._rowChart.Name = "_rowChart"
        Me._rowChart.OcxState = CType(resources.GetObject("_rowChart.OcxState"), System.Windows.Forms.AxHost.State)
        Me._rowChart.Size = New System.Drawing.Size(400, 151)
        Me._rowChart.TabIndex = 9
        '
        '_dipLink
        '
        Me._dipLink.Enabled = True
        Me._dipLink.Location = New System.Drawing.Point(168, 16)
        Me._dipLink.Name = "_dipLink"
        Me._dipLink.OcxState = CType(resources.GetObject("_dipLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._dipLink.Size = New System.Drawing.Size(24, 23)
        Me._dipLink.TabIndex = 15
        '
        '_dipLink2
        '
        Me._dipLink2.Enabled = True
        Me._dipLink2.Location = New System.Drawing.Point(258, 16)
        Me._dipLink2.Name = "_dipLink2"
        Me._dipLink2.OcxState = CType(resources.GetObject("_dipLink2.OcxState"), System.Windows.Forms.AxHost.State)
        Me._dipLink2.Size = New System.Drawing.Size(24, 23)
        Me._dipLink2.TabIndex = 23
        '
        '_statusBar
        '
        Me._statusBar.Location = New System.Drawing.Point(0, 631)
        Me._statusBar.Name = "_statusBar"
        Me._statusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me._informationPanel, Me._initiatingPanel, Me._rowsPanel, Me._pixelsPanel})
        Me._statusBar.ShowPanels = True
        Me._statusBar.Size = New System.Drawing.Size(784, 22)
        Me._statusBar.TabIndex = 16
        '
        '_informationPanel
        '
        Me._informationPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me._informationPanel.MinWidth = 100
        Me._informationPanel.Name = "_informationPanel"
        Me._informationPanel.Text = "Information"
        Me._informationPanel.Width = 367
        '
        '_initiatingPanel
        '
        Me._initiatingPanel.MinWidth = 100
        Me._initiatingPanel.Name = "_initiatingPanel"
        Me._initiatingPanel.Text = "Initiating:"
        Me._initiatingPanel.Width = 200
        '
        '_rowsPanel
        '
        Me._rowsPanel.Name = "_rowsPanel"
        Me._rowsPanel.Text = "Rows:"
        '
        '_pixelsPanel
        '
        Me._pixelsPanel.Name = "_pixelsPanel"
        Me._pixelsPanel.Text = "Pixels:"
        '
        '_ReadButton
        '
        Me._ReadButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._ReadButton.Location = New System.Drawing.Point(677, 17)
        Me._ReadButton.Name = "_ReadButton"
        Me._ReadButton.Size = New System.Drawing.Size(96, 32)
        Me._ReadButton.TabIndex = 6
        Me._ReadButton.Text = "Read"
        '
        '_detectPanel
        '
        Me._detectPanel.Controls.Add(Me.detectorViewPanel)
        Me._detectPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._detectPanel.Location = New System.Drawing.Point(0, 0)
        Me._detectPanel.Name = "_detectPanel"
        Me._detectPanel.Size = New System.Drawing.Size(784, 416)
        Me._detectPanel.TabIndex = 18
        '
        'detectorViewPanel
        '
        Me.detectorViewPanel.BackColor = System.Drawing.Color.Black
        Me.detectorViewPanel.Controls.Add(Me.detectorViewControl)
        Me.detectorViewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.detectorViewPanel.Location = New System.Drawing.Point(0, 0)
        Me.detectorViewPanel.Name = "detectorViewPanel"
        Me.detectorViewPanel.Size = New System.Drawing.Size(784, 416)
        Me.detectorViewPanel.TabIndex = 8
        '
        'detectorViewControl
        '
        Me.detectorViewControl.BackColor = System.Drawing.Color.Transparent
        Me.detectorViewControl.Location = New System.Drawing.Point(37, 26)
        Me.detectorViewControl.Name = "detectorViewControl"
        Me.detectorViewControl.NumberOfPixels = 136
        Me.detectorViewControl.NumberOfRows = 240
        Me.detectorViewControl.SelectedPixel = -1
        Me.detectorViewControl.SelectedRow = -1
        Me.detectorViewControl.Separator = ";"
        Me.detectorViewControl.ShowProgressMark = False
        Me.detectorViewControl.ShowToolTip = True
        Me.detectorViewControl.Size = New System.Drawing.Size(697, 354)
        Me.detectorViewControl.TabIndex = 1
        Me._toolTip.SetToolTip(Me.detectorViewControl, "True")
        Me.detectorViewControl.UseGridLines = False
        '
        '_detectorSplitter
        '
        Me._detectorSplitter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._detectorSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me._detectorSplitter.Location = New System.Drawing.Point(0, 416)
        Me._detectorSplitter.MinSize = 376
        Me._detectorSplitter.Name = "_detectorSplitter"
        Me._detectorSplitter.Size = New System.Drawing.Size(784, 8)
        Me._detectorSplitter.TabIndex = 19
        Me._detectorSplitter.TabStop = False
        '
        '_pixelPanel
        '
        Me._pixelPanel.Controls.Add(Me._autoScalePixelCheckBox)
        Me._pixelPanel.Controls.Add(Me._pixelChart)
        Me._pixelPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._pixelPanel.Location = New System.Drawing.Point(0, 0)
        Me._pixelPanel.Name = "_pixelPanel"
        Me._pixelPanel.Size = New System.Drawing.Size(376, 151)
        Me._pixelPanel.TabIndex = 20
        '
        '_autoScalePixelCheckBox
        '
        Me._autoScalePixelCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._autoScalePixelCheckBox.AutoSize = True
        Me._autoScalePixelCheckBox.BackColor = System.Drawing.SystemColors.Window
        Me._autoScalePixelCheckBox.Location = New System.Drawing.Point(303, 0)
        Me._autoScalePixelCheckBox.Name = "_autoScalePixelCheckBox"
        Me._autoScalePixelCheckBox.Size = New System.Drawing.Size(73, 17)
        Me._autoScalePixelCheckBox.TabIndex = 22
        Me._autoScalePixelCheckBox.Text = "Autoscale"
        Me._autoScalePixelCheckBox.UseVisualStyleBackColor = False
        '
        '_bottomPanel
        '
        Me._bottomPanel.Controls.Add(Me._serviceCheckBox)
        Me._bottomPanel.Controls.Add(Me._ledLastCurrentButton)
        Me._bottomPanel.Controls.Add(Me._repeatReadingCheckBox)
        Me._bottomPanel.Controls.Add(Me._testButton)
        Me._bottomPanel.Controls.Add(Me._lightButton)
        Me._bottomPanel.Controls.Add(Me._settingsButton)
        Me._bottomPanel.Controls.Add(Me._ReadButton)
        Me._bottomPanel.Controls.Add(Me._detectorTypeComLink)
        Me._bottomPanel.Controls.Add(Me._spotMapLink)
        Me._bottomPanel.Controls.Add(Me._dipLink2)
        Me._bottomPanel.Controls.Add(Me._dipLink)
        Me._bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._bottomPanel.Location = New System.Drawing.Point(0, 575)
        Me._bottomPanel.Name = "_bottomPanel"
        Me._bottomPanel.Size = New System.Drawing.Size(784, 56)
        Me._bottomPanel.TabIndex = 21
        '
        '_serviceCheckBox
        '
        Me._serviceCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._serviceCheckBox.AutoSize = True
        Me._serviceCheckBox.Location = New System.Drawing.Point(115, 26)
        Me._serviceCheckBox.Name = "_serviceCheckBox"
        Me._serviceCheckBox.Size = New System.Drawing.Size(92, 17)
        Me._serviceCheckBox.TabIndex = 25
        Me._serviceCheckBox.Text = "Service Mode"
        Me._serviceCheckBox.UseVisualStyleBackColor = True
        '
        '_ledLastCurrentButton
        '
        Me._ledLastCurrentButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._ledLastCurrentButton.Location = New System.Drawing.Point(423, 17)
        Me._ledLastCurrentButton.Name = "_ledLastCurrentButton"
        Me._ledLastCurrentButton.Size = New System.Drawing.Size(96, 32)
        Me._ledLastCurrentButton.TabIndex = 24
        Me._ledLastCurrentButton.Text = "Led Last Current..."
        '
        '_repeatReadingCheckBox
        '
        Me._repeatReadingCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._repeatReadingCheckBox.AutoSize = True
        Me._repeatReadingCheckBox.Location = New System.Drawing.Point(679, 0)
        Me._repeatReadingCheckBox.Name = "_repeatReadingCheckBox"
        Me._repeatReadingCheckBox.Size = New System.Drawing.Size(69, 17)
        Me._repeatReadingCheckBox.TabIndex = 22
        Me._repeatReadingCheckBox.Text = "Autoread"
        Me._repeatReadingCheckBox.UseVisualStyleBackColor = True
        '
        '_testButton
        '
        Me._testButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._testButton.Location = New System.Drawing.Point(525, 17)
        Me._testButton.Name = "_testButton"
        Me._testButton.Size = New System.Drawing.Size(96, 32)
        Me._testButton.TabIndex = 5
        Me._testButton.Text = "Show Command..."
        '
        '_lightButton
        '
        Me._lightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._lightButton.Location = New System.Drawing.Point(321, 17)
        Me._lightButton.Name = "_lightButton"
        Me._lightButton.Size = New System.Drawing.Size(96, 32)
        Me._lightButton.TabIndex = 4
        Me._lightButton.Text = "Light..."
        '
        '_settingsButton
        '
        Me._settingsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._settingsButton.Location = New System.Drawing.Point(219, 17)
        Me._settingsButton.Name = "_settingsButton"
        Me._settingsButton.Size = New System.Drawing.Size(96, 32)
        Me._settingsButton.TabIndex = 3
        Me._settingsButton.Text = "Read Options..."
        '
        '_detectorTypeComLink
        '
        Me._detectorTypeComLink.Enabled = True
        Me._detectorTypeComLink.Location = New System.Drawing.Point(213, 16)
        Me._detectorTypeComLink.Name = "_detectorTypeComLink"
        Me._detectorTypeComLink.OcxState = CType(resources.GetObject("_detectorTypeComLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._detectorTypeComLink.Size = New System.Drawing.Size(24, 23)
        Me._detectorTypeComLink.TabIndex = 20
        '
        '_spotMapLink
        '
        Me._spotMapLink.Enabled = True
        Me._spotMapLink.Location = New System.Drawing.Point(120, 16)
        Me._spotMapLink.Name = "_spotMapLink"
        Me._spotMapLink.OcxState = CType(resources.GetObject("_spotMapLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._spotMapLink.Size = New System.Drawing.Size(24, 23)
        Me._spotMapLink.TabIndex = 19
        '
        '_chartPanel
        '
        Me._chartPanel.Controls.Add(Me._rowPanel)
        Me._chartPanel.Controls.Add(Me._chartSplitter)
        Me._chartPanel.Controls.Add(Me._pixelPanel)
        Me._chartPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._chartPanel.Location = New System.Drawing.Point(0, 424)
        Me._chartPanel.Name = "_chartPanel"
        Me._chartPanel.Size = New System.Drawing.Size(784, 151)
        Me._chartPanel.TabIndex = 23
        '
        '_rowPanel
        '
        Me._rowPanel.Controls.Add(Me._autoScaleRowCheckBox)
        Me._rowPanel.Controls.Add(Me._rowChart)
        Me._rowPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._rowPanel.Location = New System.Drawing.Point(384, 0)
        Me._rowPanel.Name = "_rowPanel"
        Me._rowPanel.Size = New System.Drawing.Size(400, 151)
        Me._rowPanel.TabIndex = 24
        '
        '_autoScaleRowCheckBox
        '
        Me._autoScaleRowCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._autoScaleRowCheckBox.AutoSize = True
        Me._autoScaleRowCheckBox.BackColor = System.Drawing.SystemColors.Window
        Me._autoScaleRowCheckBox.Location = New System.Drawing.Point(257, 0)
        Me._autoScaleRowCheckBox.Name = "_autoScaleRowCheckBox"
        Me._autoScaleRowCheckBox.Size = New System.Drawing.Size(73, 17)
        Me._autoScaleRowCheckBox.TabIndex = 21
        Me._autoScaleRowCheckBox.Text = "Autoscale"
        Me._autoScaleRowCheckBox.UseVisualStyleBackColor = False
        '
        '_chartSplitter
        '
        Me._chartSplitter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._chartSplitter.Location = New System.Drawing.Point(376, 0)
        Me._chartSplitter.Name = "_chartSplitter"
        Me._chartSplitter.Size = New System.Drawing.Size(8, 151)
        Me._chartSplitter.TabIndex = 23
        Me._chartSplitter.TabStop = False
        '
        '_MainMenu
        '
        Me._MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._fileMenu, Me._editMenu, Me._toolsMenu, Me._optionsMenu, Me._aboutMenu})
        '
        '_fileMenu
        '
        Me._fileMenu.Index = 0
        Me._fileMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._fileOpenMenu, Me._fileSaveAsMenu, Me._fileExportMenu})
        Me._fileMenu.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me._fileMenu.Text = "&File"
        '
        '_fileOpenMenu
        '
        Me._fileOpenMenu.Index = 0
        Me._fileOpenMenu.Text = "Open..."
        '
        '_fileSaveAsMenu
        '
        Me._fileSaveAsMenu.Index = 1
        Me._fileSaveAsMenu.Text = "Save As..."
        '
        '_fileExportMenu
        '
        Me._fileExportMenu.Index = 2
        Me._fileExportMenu.Text = "Export..."
        '
        '_editMenu
        '
        Me._editMenu.Index = 1
        Me._editMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._editCopyMenu, Me._editCopyAsTextMenu})
        Me._editMenu.Text = "&Edit"
        '
        '_editCopyMenu
        '
        Me._editCopyMenu.Index = 0
        Me._editCopyMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me._editCopyMenu.Text = "Copy"
        '
        '_editCopyAsTextMenu
        '
        Me._editCopyAsTextMenu.Index = 1
        Me._editCopyAsTextMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me._editCopyAsTextMenu.Text = "Copy As Text"
        '
        '_toolsMenu
        '
        Me._toolsMenu.Index = 2
        Me._toolsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._toolsReadDetectorMenu, Me._toolsDetectorRowsMenu, Me._toolsSepMenu1, Me._toolsStoreSlot1Menu, Me._toolsStoreSlot2Menu, Me._toolsSubtractSlotsMenu})
        Me._toolsMenu.Text = "Tools"
        '
        '_toolsReadDetectorMenu
        '
        Me._toolsReadDetectorMenu.Index = 0
        Me._toolsReadDetectorMenu.Shortcut = System.Windows.Forms.Shortcut.F2
        Me._toolsReadDetectorMenu.Text = "Read Detector"
        '
        '_toolsDetectorRowsMenu
        '
        Me._toolsDetectorRowsMenu.Index = 1
        Me._toolsDetectorRowsMenu.Shortcut = System.Windows.Forms.Shortcut.F3
        Me._toolsDetectorRowsMenu.Text = "Read Options..."
        '
        '_toolsSepMenu1
        '
        Me._toolsSepMenu1.Index = 2
        Me._toolsSepMenu1.Text = "-"
        '
        '_toolsStoreSlot1Menu
        '
        Me._toolsStoreSlot1Menu.Index = 3
        Me._toolsStoreSlot1Menu.Text = "Store Image (slot 1)"
        '
        '_toolsStoreSlot2Menu
        '
        Me._toolsStoreSlot2Menu.Index = 4
        Me._toolsStoreSlot2Menu.Text = "Store Image (slot 2)"
        '
        '_toolsSubtractSlotsMenu
        '
        Me._toolsSubtractSlotsMenu.Index = 5
        Me._toolsSubtractSlotsMenu.Text = "Subtract Image Abs(slot 1 - slot 2)"
        '
        '_optionsMenu
        '
        Me._optionsMenu.Index = 3
        Me._optionsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._optionsShowGridlinesMenu, Me._optionsShowtooltipsMenu})
        Me._optionsMenu.Text = "&Options"
        '
        '_optionsShowGridlinesMenu
        '
        Me._optionsShowGridlinesMenu.Index = 0
        Me._optionsShowGridlinesMenu.Text = "Show Gridlines"
        '
        '_optionsShowtooltipsMenu
        '
        Me._optionsShowtooltipsMenu.Checked = True
        Me._optionsShowtooltipsMenu.Index = 1
        Me._optionsShowtooltipsMenu.Text = "Show Tooltips"
        '
        '_aboutMenu
        '
        Me._aboutMenu.Index = 4
        Me._aboutMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._aboutMenuItem})
        Me._aboutMenu.MergeOrder = 1
        Me._aboutMenu.MergeType = System.Windows.Forms.MenuMerge.Replace
        Me._aboutMenu.Text = "&About"
        '
        '_aboutMenuItem
        '
        Me._aboutMenuItem.Index = 0
        Me._aboutMenuItem.Text = "About"
        '
        'DetectorViewForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(784, 653)
        Me.Controls.Add(Me._chartPanel)
        Me.Controls.Add(Me._bottomPanel)
        Me.Controls.Add(Me._detectorSplitter)
        Me.Controls.Add(Me._detectPanel)
        Me.Controls.Add(Me._statusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me._MainMenu
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "DetectorViewForm"
        Me.Text = "Detector View"
        CType(Me._pixelChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._rowChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._dipLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._dipLink2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._informationPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._initiatingPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._rowsPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._pixelsPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me._detectPanel.ResumeLayout(False)
        Me.detectorViewPanel.ResumeLayout(False)
        Me._pixelPanel.ResumeLayout(False)
        Me._pixelPanel.PerformLayout()
        Me._bottomPanel.ResumeLayout(False)
        Me._bottomPanel.PerformLayout()
        CType(Me._detectorTypeComLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._spotMapLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me._chartPanel.ResumeLayout(False)
        Me._rowPanel.ResumeLayout(False)
        Me._rowPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
