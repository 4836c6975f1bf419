Partial Class ReadDipsFromInstrumentForm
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

    Friend WithEvents _ledLastCurrentButton As System.Windows.Forms.Button
    Friend WithEvents _readFromInstrumentButton As System.Windows.Forms.Button
    Friend WithEvents _dipLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _dipChart As AxBchartLib.AxBchart
    Friend WithEvents _dipComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _testButton As System.Windows.Forms.Button
    Friend WithEvents _addDipsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _spotMapLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _settingsButton As System.Windows.Forms.Button
    Friend WithEvents _lightButton As System.Windows.Forms.Button
    Friend WithEvents _statusBar As System.Windows.Forms.StatusBar
    Friend WithEvents _mainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents _dipMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipReadDipMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipSepMenu1 As System.Windows.Forms.MenuItem
    Friend WithEvents _dipAddDipMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipSepMenu2 As System.Windows.Forms.MenuItem
    Friend WithEvents _dipRemoveDipMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipRemoveAllDipsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipSepMenu3 As System.Windows.Forms.MenuItem
    Friend WithEvents _dipSetLightMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _dipDetectorRowsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _curveLabel As System.Windows.Forms.Label
    Friend WithEvents _dipminPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _connectionStatePanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _initiatingPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _aboutMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _aboutMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _overlayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _dipOverlayDisplayModeMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _removeActiveCurveMarkerMenu As System.Windows.Forms.MenuItem
    Friend WithEvents _detectorTypeComLink As AxBCOMLNKLib.AxBComLnk

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReadDipsFromInstrumentForm))
        Me._readFromInstrumentButton = New System.Windows.Forms.Button()
        Me._dipLink = New AxBCOMLNKLib.AxBComLnk()
        Me._dipChart = New AxBchartLib.AxBchart()
        Me._dipComboBox = New System.Windows.Forms.ComboBox()
        Me._testButton = New System.Windows.Forms.Button()
        Me._addDipsCheckBox = New System.Windows.Forms.CheckBox()
        Me._spotMapLink = New AxBCOMLNKLib.AxBComLnk()
        Me._settingsButton = New System.Windows.Forms.Button()
        Me._lightButton = New System.Windows.Forms.Button()
        Me._statusBar = New System.Windows.Forms.StatusBar()
        Me._dipminPanel = New System.Windows.Forms.StatusBarPanel()
        Me._initiatingPanel = New System.Windows.Forms.StatusBarPanel()
        Me._connectionStatePanel = New System.Windows.Forms.StatusBarPanel()
        Me._mainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me._dipMenu = New System.Windows.Forms.MenuItem()
        Me._dipReadDipMenu = New System.Windows.Forms.MenuItem()
        Me._dipSepMenu1 = New System.Windows.Forms.MenuItem()
        Me._dipAddDipMenu = New System.Windows.Forms.MenuItem()
        Me._dipOverlayDisplayModeMenu = New System.Windows.Forms.MenuItem()
        Me._dipSepMenu2 = New System.Windows.Forms.MenuItem()
        Me._dipRemoveDipMenu = New System.Windows.Forms.MenuItem()
        Me._dipRemoveAllDipsMenu = New System.Windows.Forms.MenuItem()
        Me._removeActiveCurveMarkerMenu = New System.Windows.Forms.MenuItem()
        Me._dipSepMenu3 = New System.Windows.Forms.MenuItem()
        Me._dipSetLightMenu = New System.Windows.Forms.MenuItem()
        Me._dipDetectorRowsMenu = New System.Windows.Forms.MenuItem()
        Me._aboutMenu = New System.Windows.Forms.MenuItem()
        Me._aboutMenuItem = New System.Windows.Forms.MenuItem()
        Me._curveLabel = New System.Windows.Forms.Label()
        Me._overlayCheckBox = New System.Windows.Forms.CheckBox()
        Me._detectorTypeComLink = New AxBCOMLNKLib.AxBComLnk()
        Me._ledLastCurrentButton = New System.Windows.Forms.Button()
        CType(Me._dipLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._dipChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._spotMapLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._dipminPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._initiatingPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._connectionStatePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._detectorTypeComLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_readFromInstrumentButton
        '
        Me._readFromInstrumentButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._readFromInstrumentButton.Location = New System.Drawing.Point(608, 392)
        Me._readFromInstrumentButton.Name = "_readFromInstrumentButton"
        Me._readFromInstrumentButton.Size = New System.Drawing.Size(96, 32)
        Me._readFromInstrumentButton.TabIndex = 10
        Me._readFromInstrumentButton.Text = "Read Dip"
        '
        '_dipLink
        '
        Me._dipLink.Enabled = True
        Me._dipLink.Location = New System.Drawing.Point(152, 374)
        Me._dipLink.Name = "_dipLink"
        Me._dipLink.OcxState = CType(resources.GetObject("_dipLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._dipLink.Size = New System.Drawing.Size(24, 23)
        Me._dipLink.TabIndex = 6
        '
        '_dipChart
        '
        Me._dipChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._dipChart.Location = New System.Drawing.Point(4, 38)
        Me._dipChart.Name = "_dipChart"
        Me._dipChart.OcxState = CType(resources.GetObject("_dipChart.OcxState"), System.Windows.Forms.AxHost.State)
        Me._dipChart.Size = New System.Drawing.Size(700, 330)
        Me._dipChart.TabIndex = 2
        '
        '_dipComboBox
        '
        Me._dipComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._dipComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._dipComboBox.Location = New System.Drawing.Point(48, 8)
        Me._dipComboBox.Name = "_dipComboBox"
        Me._dipComboBox.Size = New System.Drawing.Size(656, 21)
        Me._dipComboBox.TabIndex = 1
        '
        '_testButton
        '
        Me._testButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._testButton.Location = New System.Drawing.Point(466, 391)
        Me._testButton.Name = "_testButton"
        Me._testButton.Size = New System.Drawing.Size(96, 32)
        Me._testButton.TabIndex = 9
        Me._testButton.Text = "Show Command..."
        '
        '_addDipsCheckBox
        '
        Me._addDipsCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._addDipsCheckBox.Location = New System.Drawing.Point(16, 384)
        Me._addDipsCheckBox.Name = "_addDipsCheckBox"
        Me._addDipsCheckBox.Size = New System.Drawing.Size(120, 24)
        Me._addDipsCheckBox.TabIndex = 3
        Me._addDipsCheckBox.Text = "Add dips to chart"
        '
        '_spotMapLink
        '
        Me._spotMapLink.Enabled = True
        Me._spotMapLink.Location = New System.Drawing.Point(92, 374)
        Me._spotMapLink.Name = "_spotMapLink"
        Me._spotMapLink.OcxState = CType(resources.GetObject("_spotMapLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._spotMapLink.Size = New System.Drawing.Size(24, 23)
        Me._spotMapLink.TabIndex = 5
        '
        '_settingsButton
        '
        Me._settingsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._settingsButton.Location = New System.Drawing.Point(160, 392)
        Me._settingsButton.Name = "_settingsButton"
        Me._settingsButton.Size = New System.Drawing.Size(96, 32)
        Me._settingsButton.TabIndex = 7
        Me._settingsButton.Text = "Detector Rows..."
        '
        '_lightButton
        '
        Me._lightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._lightButton.Location = New System.Drawing.Point(262, 392)
        Me._lightButton.Name = "_lightButton"
        Me._lightButton.Size = New System.Drawing.Size(96, 32)
        Me._lightButton.TabIndex = 8
        Me._lightButton.Text = "Light..."
        '
        '_statusBar
        '
        Me._statusBar.Location = New System.Drawing.Point(0, 435)
        Me._statusBar.Name = "_statusBar"
        Me._statusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me._dipminPanel, Me._initiatingPanel, Me._connectionStatePanel})
        Me._statusBar.ShowPanels = True
        Me._statusBar.Size = New System.Drawing.Size(712, 22)
        Me._statusBar.TabIndex = 11
        '
        '_dipminPanel
        '
        Me._dipminPanel.Name = "_dipminPanel"
        Me._dipminPanel.Text = "Dipmin"
        Me._dipminPanel.Width = 200
        '
        '_initiatingPanel
        '
        Me._initiatingPanel.Name = "_initiatingPanel"
        Me._initiatingPanel.Text = "Initiating"
        Me._initiatingPanel.Width = 200
        '
        '_connectionStatePanel
        '
        Me._connectionStatePanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me._connectionStatePanel.Name = "_connectionStatePanel"
        Me._connectionStatePanel.Text = "ConnectionState"
        Me._connectionStatePanel.Width = 295
        '
        '_mainMenu
        '
        Me._mainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._dipMenu, Me._aboutMenu})
        '
        '_dipMenu
        '
        Me._dipMenu.Index = 0
        Me._dipMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._dipReadDipMenu, Me._dipSepMenu1, Me._dipAddDipMenu, Me._dipOverlayDisplayModeMenu, Me._dipSepMenu2, Me._dipRemoveDipMenu, Me._dipRemoveAllDipsMenu, Me._removeActiveCurveMarkerMenu, Me._dipSepMenu3, Me._dipSetLightMenu, Me._dipDetectorRowsMenu})
        Me._dipMenu.Text = "&Dip"
        '
        '_dipReadDipMenu
        '
        Me._dipReadDipMenu.Index = 0
        Me._dipReadDipMenu.Shortcut = System.Windows.Forms.Shortcut.F2
        Me._dipReadDipMenu.Text = "Read Dip"
        '
        '_dipSepMenu1
        '
        Me._dipSepMenu1.Index = 1
        Me._dipSepMenu1.Text = "-"
        '
        '_dipAddDipMenu
        '
        Me._dipAddDipMenu.Index = 2
        Me._dipAddDipMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me._dipAddDipMenu.Text = "Add Dips To Chart"
        '
        '_dipOverlayDisplayModeMenu
        '
        Me._dipOverlayDisplayModeMenu.Checked = True
        Me._dipOverlayDisplayModeMenu.Index = 3
        Me._dipOverlayDisplayModeMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me._dipOverlayDisplayModeMenu.Text = "Overlay Display Mode"
        '
        '_dipSepMenu2
        '
        Me._dipSepMenu2.Index = 4
        Me._dipSepMenu2.Text = "-"
        '
        '_dipRemoveDipMenu
        '
        Me._dipRemoveDipMenu.Index = 5
        Me._dipRemoveDipMenu.Shortcut = System.Windows.Forms.Shortcut.Del
        Me._dipRemoveDipMenu.Text = "Remove Dip"
        '
        '_dipRemoveAllDipsMenu
        '
        Me._dipRemoveAllDipsMenu.Index = 6
        Me._dipRemoveAllDipsMenu.Shortcut = System.Windows.Forms.Shortcut.ShiftDel
        Me._dipRemoveAllDipsMenu.Text = "Remove All dips"
        '
        '_removeActiveCurveMarkerMenu
        '
        Me._removeActiveCurveMarkerMenu.Index = 7
        Me._removeActiveCurveMarkerMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me._removeActiveCurveMarkerMenu.Text = "Remove Active Curve Marker"
        '
        '_dipSepMenu3
        '
        Me._dipSepMenu3.Index = 8
        Me._dipSepMenu3.Text = "-"
        '
        '_dipSetLightMenu
        '
        Me._dipSetLightMenu.Index = 9
        Me._dipSetLightMenu.Shortcut = System.Windows.Forms.Shortcut.F3
        Me._dipSetLightMenu.Text = "Set Light..."
        '
        '_dipDetectorRowsMenu
        '
        Me._dipDetectorRowsMenu.Index = 10
        Me._dipDetectorRowsMenu.Shortcut = System.Windows.Forms.Shortcut.F5
        Me._dipDetectorRowsMenu.Text = "Detector Rows..."
        '
        '_aboutMenu
        '
        Me._aboutMenu.Index = 1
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
        '_curveLabel
        '
        Me._curveLabel.Location = New System.Drawing.Point(8, 8)
        Me._curveLabel.Name = "_curveLabel"
        Me._curveLabel.Size = New System.Drawing.Size(40, 23)
        Me._curveLabel.TabIndex = 0
        Me._curveLabel.Text = "Curve"
        '
        '_overlayCheckBox
        '
        Me._overlayCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._overlayCheckBox.Checked = True
        Me._overlayCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me._overlayCheckBox.Location = New System.Drawing.Point(16, 408)
        Me._overlayCheckBox.Name = "_overlayCheckBox"
        Me._overlayCheckBox.Size = New System.Drawing.Size(136, 24)
        Me._overlayCheckBox.TabIndex = 4
        Me._overlayCheckBox.Text = "Overlay display mode"
        '
        '_detectorTypeComLink
        '
        Me._detectorTypeComLink.Enabled = True
        Me._detectorTypeComLink.Location = New System.Drawing.Point(122, 374)
        Me._detectorTypeComLink.Name = "_detectorTypeComLink"
        Me._detectorTypeComLink.OcxState = CType(resources.GetObject("_detectorTypeComLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._detectorTypeComLink.Size = New System.Drawing.Size(24, 23)
        Me._detectorTypeComLink.TabIndex = 12
        '
        '_ledLastCurrentButton
        '
        Me._ledLastCurrentButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._ledLastCurrentButton.Location = New System.Drawing.Point(364, 392)
        Me._ledLastCurrentButton.Name = "_ledLastCurrentButton"
        Me._ledLastCurrentButton.Size = New System.Drawing.Size(96, 32)
        Me._ledLastCurrentButton.TabIndex = 25
        Me._ledLastCurrentButton.Text = "Led Last Current..."
        '
        'ReadDipsFromInstrumentForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(712, 457)
        Me.Controls.Add(Me._ledLastCurrentButton)
        Me.Controls.Add(Me._detectorTypeComLink)
        Me.Controls.Add(Me._overlayCheckBox)
        Me.Controls.Add(Me._curveLabel)
        Me.Controls.Add(Me._statusBar)
        Me.Controls.Add(Me._lightButton)
        Me.Controls.Add(Me._settingsButton)
        Me.Controls.Add(Me._spotMapLink)
        Me.Controls.Add(Me._addDipsCheckBox)
        Me.Controls.Add(Me._testButton)
        Me.Controls.Add(Me._dipComboBox)
        Me.Controls.Add(Me._dipChart)
        Me.Controls.Add(Me._dipLink)
        Me.Controls.Add(Me._readFromInstrumentButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me._mainMenu
        Me.Name = "ReadDipsFromInstrumentForm"
        Me.Text = "Dip Check"
        CType(Me._dipLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._dipChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._spotMapLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._dipminPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._initiatingPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._connectionStatePanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._detectorTypeComLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ' End of InitializeComponent implementation

End Class
