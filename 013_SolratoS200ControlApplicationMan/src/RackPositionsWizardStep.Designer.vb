Partial Class RackPositionsWizardStep
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not _vialMappingIssues Is Nothing Then
                _vialMappingIssues = Nothing
            End If
            If Not _lastActiveMethodPosition Is Nothing Then
                _lastActiveMethodPosition = Nothing
            End If
            If Not _customColumns Is Nothing Then
                _customColumns = Nothing
            End If
            If Not _instrumentManager Is Nothing Then
                _instrumentManager = Nothing
            End If
            If Not _rackTray Is Nothing Then
                _rackTray.Dispose()
                _rackTray = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _grid As Syncfusion.Windows.Forms.Grid.GridControl

    Private WithEvents _rackTray As Solrato.Windows.Forms.RackTray.RackTray
    Private WithEvents _reagentRackComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _sampleRackComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _menuButton As Solrato.S200.SharedModules.MenuButton
    Private WithEvents _backButton As System.Windows.Forms.Button
    Private WithEvents _nextButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _menuButtonContextMenu As System.Windows.Forms.ContextMenu


    Private WithEvents _clearPositionsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _autoPositioningMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _toolTip As System.Windows.Forms.ToolTip
    Private WithEvents _saveSeparatorMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _saveAsButton As System.Windows.Forms.Button
    Private WithEvents _ejectRackButton As System.Windows.Forms.Button
    Private WithEvents _saveMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _saveAsMenuItem As System.Windows.Forms.MenuItem

    Private WithEvents _printRackPositionsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _printWizardTemplateMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _defaultPositionsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents _printSeparatorMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _importExportSeparatorMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _importPositionFileMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _exportPositionsMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents _automaticPositionImportMenuItem As System.Windows.Forms.MenuItem

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Rack4 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack
        Dim Rack1 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack
        Dim Rack2 As Solrato.Windows.Forms.RackTray.Rack = New Solrato.Windows.Forms.RackTray.Rack
        Me._rackTray = New Solrato.Windows.Forms.RackTray.RackTray
        Me._grid = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._reagentRackComboBox = New System.Windows.Forms.ComboBox
        Me._sampleRackComboBox = New System.Windows.Forms.ComboBox
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._ejectRackButton = New System.Windows.Forms.Button
        Me._saveAsButton = New System.Windows.Forms.Button
        Me._menuButton = New Solrato.S200.SharedModules.MenuButton
        Me._menuButtonContextMenu = New System.Windows.Forms.ContextMenu
        Me._clearPositionsMenuItem = New System.Windows.Forms.MenuItem
        Me._defaultPositionsMenuItem = New System.Windows.Forms.MenuItem
        Me._autoPositioningMenuItem = New System.Windows.Forms.MenuItem
        Me._saveSeparatorMenuItem = New System.Windows.Forms.MenuItem
        Me._saveMenuItem = New System.Windows.Forms.MenuItem
        Me._saveAsMenuItem = New System.Windows.Forms.MenuItem
        Me._importExportSeparatorMenuItem = New System.Windows.Forms.MenuItem
        Me._automaticPositionImportMenuItem = New System.Windows.Forms.MenuItem
        Me._importPositionFileMenuItem = New System.Windows.Forms.MenuItem
        Me._exportPositionsMenuItem = New System.Windows.Forms.MenuItem
        Me._printSeparatorMenuItem = New System.Windows.Forms.MenuItem
        Me._printRackPositionsMenuItem = New System.Windows.Forms.MenuItem
        Me._printWizardTemplateMenuItem = New System.Windows.Forms.MenuItem
        Me._closeButton = New System.Windows.Forms.Button
        Me._nextButton = New System.Windows.Forms.Button
        Me._backButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me._grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_rackTray
        '
        Me._rackTray.Highlight = False
        Me._rackTray.Location = New System.Drawing.Point(4, 4)
        Me._rackTray.Name = "_rackTray"
        Me._rackTray.RackTrayType = Solrato.Windows.Forms.RackTray.RackTrayTypes.NoReagentStation
        Rack4.EnableVialVolumeOveruseProtection = True
        Rack4.IncludeRackIdInVialDisplayNames = True
        Rack4.Locked = False
        Rack4.RackPositionId = "R2"
        Rack4.Tag = Nothing
        Rack4.ToStringValue = Nothing
        Rack4.UserDefinedId = ""
        Me._rackTray.ReagentRack = Rack4
        Rack1.EnableVialVolumeOveruseProtection = True
        Rack1.IncludeRackIdInVialDisplayNames = True
        Rack1.Locked = False
        Rack1.RackPositionId = "S"
        Rack1.Tag = Nothing
        Rack1.ToStringValue = Nothing
        Rack1.UserDefinedId = ""
        Me._rackTray.ReagentStationRack = Rack1
        Me._rackTray.ReservedReagentRackTitleHeight = 21
        Me._rackTray.ReservedSampleRackTitleHeight = 21
        Rack2.EnableVialVolumeOveruseProtection = True
        Rack2.IncludeRackIdInVialDisplayNames = True
        Rack2.Locked = False
        Rack2.RackPositionId = "R1"
        Rack2.Tag = Nothing
        Rack2.ToStringValue = Nothing
        Rack2.UserDefinedId = ""
        Me._rackTray.SampleRack = Rack2
        Me._rackTray.SelectedVial = Nothing
        Me._rackTray.Size = New System.Drawing.Size(288, 532)
        Me._rackTray.TabIndex = 4
        Me._rackTray.TabStop = False
        Me._rackTray.Text = "RackTray1"
        '
        '_grid
        '
        Me._grid.Location = New System.Drawing.Point(232, 8)
        Me._grid.Name = "_grid"
        Me._grid.Size = New System.Drawing.Size(516, 484)
        Me._grid.SmartSizeBox = False
        Me._grid.TabIndex = 0
        Me._grid.Text = "GridControl1"
        '
        '_reagentRackComboBox
        '
        Me._reagentRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._reagentRackComboBox.Location = New System.Drawing.Point(8, 8)
        Me._reagentRackComboBox.Name = "_reagentRackComboBox"
        Me._reagentRackComboBox.Size = New System.Drawing.Size(196, 21)
        Me._reagentRackComboBox.TabIndex = 2
        '
        '_sampleRackComboBox
        '
        Me._sampleRackComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._sampleRackComboBox.Location = New System.Drawing.Point(8, 188)
        Me._sampleRackComboBox.Name = "_sampleRackComboBox"
        Me._sampleRackComboBox.Size = New System.Drawing.Size(196, 21)
        Me._sampleRackComboBox.TabIndex = 3
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._ejectRackButton)
        Me._buttonsPanel.Controls.Add(Me._saveAsButton)
        Me._buttonsPanel.Controls.Add(Me._menuButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._backButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 566)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(774, 40)
        Me._buttonsPanel.TabIndex = 1
        '
        '_ejectRackButton
        '
        Me._ejectRackButton.Location = New System.Drawing.Point(176, 8)
        Me._ejectRackButton.Name = "_ejectRackButton"
        Me._ejectRackButton.Size = New System.Drawing.Size(75, 23)
        Me._ejectRackButton.TabIndex = 2
        Me._ejectRackButton.Text = "&Eject Rack"
        '
        '_saveAsButton
        '
        Me._saveAsButton.Location = New System.Drawing.Point(424, 8)
        Me._saveAsButton.Name = "_saveAsButton"
        Me._saveAsButton.Size = New System.Drawing.Size(75, 23)
        Me._saveAsButton.TabIndex = 4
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
        Me._menuButtonContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._clearPositionsMenuItem, Me._defaultPositionsMenuItem, Me._autoPositioningMenuItem, Me._saveSeparatorMenuItem, Me._saveMenuItem, Me._saveAsMenuItem, Me._importExportSeparatorMenuItem, Me._automaticPositionImportMenuItem, Me._importPositionFileMenuItem, Me._exportPositionsMenuItem, Me._printSeparatorMenuItem, Me._printRackPositionsMenuItem, Me._printWizardTemplateMenuItem})
        '
        '_clearPositionsMenuItem
        '
        Me._clearPositionsMenuItem.Index = 0
        Me._clearPositionsMenuItem.Text = "&Clear Positions..."
        '
        '_defaultPositionsMenuItem
        '
        Me._defaultPositionsMenuItem.Index = 1
        Me._defaultPositionsMenuItem.Text = "&Default Positions..."
        '
        '_autoPositioningMenuItem
        '
        Me._autoPositioningMenuItem.Index = 2
        Me._autoPositioningMenuItem.Text = "A&utomatic Positioning..."
        '
        '_saveSeparatorMenuItem
        '
        Me._saveSeparatorMenuItem.Index = 3
        Me._saveSeparatorMenuItem.Text = "-"
        '
        '_saveMenuItem
        '
        Me._saveMenuItem.Index = 4
        Me._saveMenuItem.Text = "&Save Method"
        '
        '_saveAsMenuItem
        '
        Me._saveAsMenuItem.Index = 5
        Me._saveAsMenuItem.Text = "Save Method &As..."
        '
        '_importExportSeparatorMenuItem
        '
        Me._importExportSeparatorMenuItem.Index = 6
        Me._importExportSeparatorMenuItem.Text = "-"
        '
        '_automaticPositionImportMenuItem
        '
        Me._automaticPositionImportMenuItem.Index = 7
        Me._automaticPositionImportMenuItem.Text = "Custom Position Import"
        '
        '_importPositionFileMenuItem
        '
        Me._importPositionFileMenuItem.Index = 8
        Me._importPositionFileMenuItem.Text = "Simple Position Import..."
        '
        '_exportPositionsMenuItem
        '
        Me._exportPositionsMenuItem.Index = 9
        Me._exportPositionsMenuItem.Text = "Export Positions..."
        '
        '_printSeparatorMenuItem
        '
        Me._printSeparatorMenuItem.Index = 10
        Me._printSeparatorMenuItem.Text = "-"
        '
        '_printRackPositionsMenuItem
        '
        Me._printRackPositionsMenuItem.Index = 11
        Me._printRackPositionsMenuItem.Text = "Print Rack Positions..."
        '
        '_printWizardTemplateMenuItem
        '
        Me._printWizardTemplateMenuItem.Index = 12
        Me._printWizardTemplateMenuItem.Text = "Print Method..."
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(692, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 6
        Me._closeButton.Text = "&Close"
        '
        '_nextButton
        '
        Me._nextButton.Location = New System.Drawing.Point(584, 8)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 5
        Me._nextButton.Text = "&Start"
        '
        '_backButton
        '
        Me._backButton.Location = New System.Drawing.Point(508, 8)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 3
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
        'RackPositionsWizardStep
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 606)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._sampleRackComboBox)
        Me.Controls.Add(Me._reagentRackComboBox)
        Me.Controls.Add(Me._grid)
        Me.Controls.Add(Me._rackTray)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "RackPositionsWizardStep"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rack Positions"
        CType(Me._grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
