Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me._toolBarImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._mainMenu = New System.Windows.Forms.MenuStrip
        Me._filePopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._newMDLMethodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorAfterNewMDLMethodToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._fileNewMethodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorAfterNewWizardToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._openToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorBeforePrintToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._printToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorBeforePublishedProcedures = New System.Windows.Forms.ToolStripSeparator
        Me._publishedProceduresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorBeforeRecentFileToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._recentFile1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile7ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._recentFile8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._fileSeparatorBeforeExitToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._exitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._viewPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._chipPropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._runPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._manualRunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._manualRunSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._runTemplateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._runSeparatorBeforePublishedProcedureToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._runPublishedProcedureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._stopRunSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._stopRunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._dynamicallyLoadedToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._afterDynamicallyLoadedSeparator = New System.Windows.Forms.ToolStripSeparator
        Me._evaluationSoftareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._afterEvaluationSoftwareMenuSeparatorItem = New System.Windows.Forms.ToolStripSeparator
        Me._standbyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._stopStandbyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsStandbySeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._ejectRackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._rackIlluminationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsEjectRackSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._insertChipToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._ejectChipToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsChipSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._setTemperatureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsTemperatureSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._preferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._toolsSeparatorAfterPreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._moreToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._windowPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._cascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._tileHorizontallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._tileVerticallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._arrangeWindowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._helpPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._helpContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._helpIndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._beforeAboutSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._aboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._servicePopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._serviceToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._openToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._traceSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._viewMethodTraceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._serviceLevel4SeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._degasserInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._vacuumUnitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._reloadCommandConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._gcCollectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._serviceRemindersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._serviceSettingsSeparatorToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me._autoExportReportPointTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugViewWizardMethodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugPopupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugEnableOfflineWizardRunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        _exitServiceModeSeparatorToolStripMenuItem = New ToolStripSeparator()
        Me._exitServiceModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugThrowExceptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me._debugAutoCreateT1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        ToggleMainPanelToolStripMenuItem = New ToolStripMenuItem
        Me._exitSoftwareTimer = New System.Windows.Forms.Timer(Me.components)
        Me._wizardControlPanel = New System.Windows.Forms.Panel
        Me._toolStripPanel = New System.Windows.Forms.ToolStripPanel
        Me._mainToolStrip = New System.Windows.Forms.ToolStrip
        Me._openToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._saveToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me._insertChipToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._ejectChipToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._ejectRackTrayToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me._referenceLineToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._addReportPointToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me._manualRunToolstripButton = New System.Windows.Forms.ToolStripButton
        Me._runPublishedToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._homeToolStripButton = New System.Windows.Forms.ToolStripButton
        Me._mainPanel = New System.Windows.Forms.Panel
        Me._startOptionsControl = New Solrato.S200.Control.CreateMethodStartOptionsControl
        Me._mainMenu.SuspendLayout()
        Me._toolStripPanel.SuspendLayout()
        Me._mainToolStrip.SuspendLayout()
        Me._mainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_toolBarImageList
        '
        Me._toolBarImageList.ImageStream = CType(resources.GetObject("_toolBarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._toolBarImageList.TransparentColor = System.Drawing.Color.Lime
        Me._toolBarImageList.Images.SetKeyName(0, "OpenFileButton.png")
        Me._toolBarImageList.Images.SetKeyName(1, "SaveFileButton.png")
        Me._toolBarImageList.Images.SetKeyName(2, "")
        Me._toolBarImageList.Images.SetKeyName(3, "")
        Me._toolBarImageList.Images.SetKeyName(4, "")
        Me._toolBarImageList.Images.SetKeyName(5, "")
        Me._toolBarImageList.Images.SetKeyName(6, "")
        Me._toolBarImageList.Images.SetKeyName(7, "")
        Me._toolBarImageList.Images.SetKeyName(8, "")
        Me._toolBarImageList.Images.SetKeyName(9, "")
        Me._toolBarImageList.Images.SetKeyName(10, "")
        Me._toolBarImageList.Images.SetKeyName(11, "home_16x16.png")
        '
        '_mainMenu
        '
        Me._mainMenu.Dock = System.Windows.Forms.DockStyle.None
        Me._mainMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me._mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._filePopupToolStripMenuItem, Me._viewPopupToolStripMenuItem, Me._runPopupToolStripMenuItem, Me._toolsPopupToolStripMenuItem, Me._windowPopupToolStripMenuItem, Me._helpPopupToolStripMenuItem, Me._servicePopupMenuItem, Me._debugPopupMenuItem})
        Me._mainMenu.Location = New System.Drawing.Point(0, 0)
        Me._mainMenu.Name = "_mainMenu"
        Me._mainMenu.Size = New System.Drawing.Size(927, 24)
        Me._mainMenu.TabIndex = 5
        '
        '_filePopupToolStripMenuItem
        '
        Me._filePopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._newMDLMethodToolStripMenuItem, Me._fileSeparatorAfterNewMDLMethodToolStripMenuItem, Me._fileNewMethodToolStripMenuItem, Me._fileSeparatorAfterNewWizardToolStripMenuItem, Me._openToolStripMenuItem, Me._fileSeparatorBeforePrintToolStripMenuItem, Me._printToolStripMenuItem, Me._fileSeparatorBeforePublishedProcedures, Me._publishedProceduresToolStripMenuItem, Me._fileSeparatorBeforeRecentFileToolStripMenuItem, Me._recentFile1ToolStripMenuItem, Me._recentFile2ToolStripMenuItem, Me._recentFile3ToolStripMenuItem, Me._recentFile4ToolStripMenuItem, Me._recentFile5ToolStripMenuItem, Me._recentFile6ToolStripMenuItem, Me._recentFile7ToolStripMenuItem, Me._recentFile8ToolStripMenuItem, Me._fileSeparatorBeforeExitToolStripMenuItem, Me._exitToolStripMenuItem})
        Me._filePopupToolStripMenuItem.MergeIndex = 0
        Me._filePopupToolStripMenuItem.Name = "_filePopupToolStripMenuItem"
        Me._filePopupToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me._filePopupToolStripMenuItem.Text = "&File"
        '
        '_newMDLMethodToolStripMenuItem
        '
        Me._newMDLMethodToolStripMenuItem.MergeIndex = 0
        Me._newMDLMethodToolStripMenuItem.Name = "_newMDLMethodToolStripMenuItem"
        Me._newMDLMethodToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._newMDLMethodToolStripMenuItem.Text = "(Service) New MDL Method"
        '
        '_fileSeparatorAfterNewMDLMethodToolStripMenuItem
        '
        Me._fileSeparatorAfterNewMDLMethodToolStripMenuItem.MergeIndex = 1
        Me._fileSeparatorAfterNewMDLMethodToolStripMenuItem.Name = "_fileSeparatorAfterNewMDLMethodToolStripMenuItem"
        Me._fileSeparatorAfterNewMDLMethodToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        '_fileNewMethodToolStripMenuItem
        '
        Me._fileNewMethodToolStripMenuItem.MergeIndex = 3
        Me._fileNewMethodToolStripMenuItem.Name = "_fileNewMethodToolStripMenuItem"
        Me._fileNewMethodToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._fileNewMethodToolStripMenuItem.Text = "Open/New &Template..."
        '
        '_fileSeparatorAfterNewWizardToolStripMenuItem
        '
        Me._fileSeparatorAfterNewWizardToolStripMenuItem.MergeIndex = 4
        Me._fileSeparatorAfterNewWizardToolStripMenuItem.Name = "_fileSeparatorAfterNewWizardToolStripMenuItem"
        Me._fileSeparatorAfterNewWizardToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        '_openToolStripMenuItem
        '
        Me._openToolStripMenuItem.MergeIndex = 5
        Me._openToolStripMenuItem.Name = "_openToolStripMenuItem"
        Me._openToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me._openToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._openToolStripMenuItem.Text = "&Open..."
        '
        '_fileSeparatorBeforePrintToolStripMenuItem
        '
        Me._fileSeparatorBeforePrintToolStripMenuItem.MergeIndex = 7
        Me._fileSeparatorBeforePrintToolStripMenuItem.Name = "_fileSeparatorBeforePrintToolStripMenuItem"
        Me._fileSeparatorBeforePrintToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        '_printToolStripMenuItem
        '
        Me._printToolStripMenuItem.MergeIndex = 13
        Me._printToolStripMenuItem.Name = "_printToolStripMenuItem"
        Me._printToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me._printToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._printToolStripMenuItem.Text = "&Print..."
        '
        '_fileSeparatorBeforePublishedProcedures
        '
        Me._fileSeparatorBeforePublishedProcedures.MergeIndex = 14
        Me._fileSeparatorBeforePublishedProcedures.Name = "_fileSeparatorBeforePublishedProcedures"
        Me._fileSeparatorBeforePublishedProcedures.Size = New System.Drawing.Size(216, 6)
        '
        '_publishedProceduresToolStripMenuItem
        '
        Me._publishedProceduresToolStripMenuItem.MergeIndex = 15
        Me._publishedProceduresToolStripMenuItem.Name = "_publishedProceduresToolStripMenuItem"
        Me._publishedProceduresToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._publishedProceduresToolStripMenuItem.Text = "Pu&blished Procedures..."
        '
        '_fileSeparatorBeforeRecentFileToolStripMenuItem
        '
        Me._fileSeparatorBeforeRecentFileToolStripMenuItem.MergeIndex = 16
        Me._fileSeparatorBeforeRecentFileToolStripMenuItem.Name = "_fileSeparatorBeforeRecentFileToolStripMenuItem"
        Me._fileSeparatorBeforeRecentFileToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        '_recentFile1ToolStripMenuItem
        '
        Me._recentFile1ToolStripMenuItem.MergeIndex = 20
        Me._recentFile1ToolStripMenuItem.Name = "_recentFile1ToolStripMenuItem"
        Me._recentFile1ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile1ToolStripMenuItem.Text = "1"
        '
        '_recentFile2ToolStripMenuItem
        '
        Me._recentFile2ToolStripMenuItem.MergeIndex = 21
        Me._recentFile2ToolStripMenuItem.Name = "_recentFile2ToolStripMenuItem"
        Me._recentFile2ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile2ToolStripMenuItem.Text = "2"
        '
        '_recentFile3ToolStripMenuItem
        '
        Me._recentFile3ToolStripMenuItem.MergeIndex = 22
        Me._recentFile3ToolStripMenuItem.Name = "_recentFile3ToolStripMenuItem"
        Me._recentFile3ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile3ToolStripMenuItem.Text = "3"
        '
        '_recentFile4ToolStripMenuItem
        '
        Me._recentFile4ToolStripMenuItem.MergeIndex = 23
        Me._recentFile4ToolStripMenuItem.Name = "_recentFile4ToolStripMenuItem"
        Me._recentFile4ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile4ToolStripMenuItem.Text = "4"
        '
        '_recentFile5ToolStripMenuItem
        '
        Me._recentFile5ToolStripMenuItem.MergeIndex = 24
        Me._recentFile5ToolStripMenuItem.Name = "_recentFile5ToolStripMenuItem"
        Me._recentFile5ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile5ToolStripMenuItem.Text = "5"
        '
        '_recentFile6ToolStripMenuItem
        '
        Me._recentFile6ToolStripMenuItem.MergeIndex = 25
        Me._recentFile6ToolStripMenuItem.Name = "_recentFile6ToolStripMenuItem"
        Me._recentFile6ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile6ToolStripMenuItem.Text = "6"
        '
        '_recentFile7ToolStripMenuItem
        '
        Me._recentFile7ToolStripMenuItem.MergeIndex = 26
        Me._recentFile7ToolStripMenuItem.Name = "_recentFile7ToolStripMenuItem"
        Me._recentFile7ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile7ToolStripMenuItem.Text = "7"
        '
        '_recentFile8ToolStripMenuItem
        '
        Me._recentFile8ToolStripMenuItem.MergeIndex = 27
        Me._recentFile8ToolStripMenuItem.Name = "_recentFile8ToolStripMenuItem"
        Me._recentFile8ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._recentFile8ToolStripMenuItem.Text = "8"
        '
        '_fileSeparatorBeforeExitToolStripMenuItem
        '
        Me._fileSeparatorBeforeExitToolStripMenuItem.MergeIndex = 28
        Me._fileSeparatorBeforeExitToolStripMenuItem.Name = "_fileSeparatorBeforeExitToolStripMenuItem"
        Me._fileSeparatorBeforeExitToolStripMenuItem.Size = New System.Drawing.Size(216, 6)
        '
        '_exitToolStripMenuItem
        '
        Me._exitToolStripMenuItem.MergeIndex = 29
        Me._exitToolStripMenuItem.Name = "_exitToolStripMenuItem"
        Me._exitToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me._exitToolStripMenuItem.Text = "E&xit"
        '
        '_viewPopupToolStripMenuItem
        '
        Me._viewPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._chipPropertiesToolStripMenuItem})
        Me._viewPopupToolStripMenuItem.MergeIndex = 1
        Me._viewPopupToolStripMenuItem.Name = "_viewPopupToolStripMenuItem"
        Me._viewPopupToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me._viewPopupToolStripMenuItem.Text = "&View"
        '
        '_chipPropertiesToolStripMenuItem
        '
        Me._chipPropertiesToolStripMenuItem.MergeIndex = 0
        Me._chipPropertiesToolStripMenuItem.Name = "_chipPropertiesToolStripMenuItem"
        Me._chipPropertiesToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me._chipPropertiesToolStripMenuItem.Text = "C&hip Properties..."
        '
        '_runPopupToolStripMenuItem
        '
        Me._runPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._manualRunToolStripMenuItem, Me._manualRunSeparatorToolStripMenuItem, Me._runTemplateToolStripMenuItem, Me._runSeparatorBeforePublishedProcedureToolStripMenuItem, Me._runPublishedProcedureToolStripMenuItem, Me._stopRunSeparatorToolStripMenuItem, Me._stopRunToolStripMenuItem})
        Me._runPopupToolStripMenuItem.MergeIndex = 2
        Me._runPopupToolStripMenuItem.Name = "_runPopupToolStripMenuItem"
        Me._runPopupToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me._runPopupToolStripMenuItem.Text = "&Run"
        '
        '_manualRunToolStripMenuItem
        '
        Me._manualRunToolStripMenuItem.MergeIndex = 0
        Me._manualRunToolStripMenuItem.Name = "_manualRunToolStripMenuItem"
        Me._manualRunToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me._manualRunToolStripMenuItem.Text = "M&anual Run..."
        '
        '_manualRunSeparatorToolStripMenuItem
        '
        Me._manualRunSeparatorToolStripMenuItem.MergeIndex = 1
        Me._manualRunSeparatorToolStripMenuItem.Name = "_manualRunSeparatorToolStripMenuItem"
        Me._manualRunSeparatorToolStripMenuItem.Size = New System.Drawing.Size(189, 6)
        '
        '_runTemplateToolStripMenuItem
        '
        Me._runTemplateToolStripMenuItem.MergeIndex = 2
        Me._runTemplateToolStripMenuItem.Name = "_runTemplateToolStripMenuItem"
        Me._runTemplateToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me._runTemplateToolStripMenuItem.Text = "&Template..."
        '
        '_runSeparatorBeforePublishedProcedureToolStripMenuItem
        '
        Me._runSeparatorBeforePublishedProcedureToolStripMenuItem.MergeIndex = 4
        Me._runSeparatorBeforePublishedProcedureToolStripMenuItem.Name = "_runSeparatorBeforePublishedProcedureToolStripMenuItem"
        Me._runSeparatorBeforePublishedProcedureToolStripMenuItem.Size = New System.Drawing.Size(189, 6)
        '
        '_runPublishedProcedureToolStripMenuItem
        '
        Me._runPublishedProcedureToolStripMenuItem.MergeIndex = 5
        Me._runPublishedProcedureToolStripMenuItem.Name = "_runPublishedProcedureToolStripMenuItem"
        Me._runPublishedProcedureToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me._runPublishedProcedureToolStripMenuItem.Text = "&Published Procedure..."
        '
        '_stopRunSeparatorToolStripMenuItem
        '
        Me._stopRunSeparatorToolStripMenuItem.MergeIndex = 6
        Me._stopRunSeparatorToolStripMenuItem.Name = "_stopRunSeparatorToolStripMenuItem"
        Me._stopRunSeparatorToolStripMenuItem.Size = New System.Drawing.Size(189, 6)
        '
        '_stopRunToolStripMenuItem
        '
        Me._stopRunToolStripMenuItem.MergeIndex = 7
        Me._stopRunToolStripMenuItem.Name = "_stopRunToolStripMenuItem"
        Me._stopRunToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me._stopRunToolStripMenuItem.Text = "&Stop Run..."
        '
        '_toolsPopupToolStripMenuItem
        '
        Me._toolsPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._dynamicallyLoadedToolsToolStripMenuItem, Me._afterDynamicallyLoadedSeparator, Me._evaluationSoftareToolStripMenuItem, Me._afterEvaluationSoftwareMenuSeparatorItem, Me._standbyToolStripMenuItem, Me._stopStandbyToolStripMenuItem, Me._toolsStandbySeparatorToolStripMenuItem, Me._ejectRackToolStripMenuItem, Me._rackIlluminationToolStripMenuItem, Me._toolsEjectRackSeparatorToolStripMenuItem, Me._insertChipToolStripMenuItem, Me._ejectChipToolStripMenuItem, Me._toolsChipSeparatorToolStripMenuItem, Me._setTemperatureToolStripMenuItem, Me._toolsTemperatureSeparatorToolStripMenuItem, Me._preferencesToolStripMenuItem, Me._toolsSeparatorAfterPreferencesToolStripMenuItem, Me._moreToolsToolStripMenuItem})
        Me._toolsPopupToolStripMenuItem.MergeIndex = 3
        Me._toolsPopupToolStripMenuItem.Name = "_toolsPopupToolStripMenuItem"
        Me._toolsPopupToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me._toolsPopupToolStripMenuItem.Text = "&Tools"
        '
        '_dynamicallyLoadedToolsToolStripMenuItem
        '
        Me._dynamicallyLoadedToolsToolStripMenuItem.MergeIndex = 0
        Me._dynamicallyLoadedToolsToolStripMenuItem.Name = "_dynamicallyLoadedToolsToolStripMenuItem"
        Me._dynamicallyLoadedToolsToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._dynamicallyLoadedToolsToolStripMenuItem.Text = "Dynamically Loaded Tools Placeholder"
        Me._dynamicallyLoadedToolsToolStripMenuItem.Visible = False
        '
        '_afterDynamicallyLoadedSeparator
        '
        Me._afterDynamicallyLoadedSeparator.Name = "_afterDynamicallyLoadedSeparator"
        Me._afterDynamicallyLoadedSeparator.Size = New System.Drawing.Size(275, 6)
        '
        '_evaluationSoftareToolStripMenuItem
        '
        Me._evaluationSoftareToolStripMenuItem.MergeIndex = 1
        Me._evaluationSoftareToolStripMenuItem.Name = "_evaluationSoftareToolStripMenuItem"
        Me._evaluationSoftareToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._evaluationSoftareToolStripMenuItem.Text = "&Solrato S200 Evaluation Software"
        '
        '_afterEvaluationSoftwareMenuSeparatorItem
        '
        Me._afterEvaluationSoftwareMenuSeparatorItem.MergeIndex = 2
        Me._afterEvaluationSoftwareMenuSeparatorItem.Name = "_afterEvaluationSoftwareMenuSeparatorItem"
        Me._afterEvaluationSoftwareMenuSeparatorItem.Size = New System.Drawing.Size(275, 6)
        '
        '_standbyToolStripMenuItem
        '
        Me._standbyToolStripMenuItem.MergeIndex = 3
        Me._standbyToolStripMenuItem.Name = "_standbyToolStripMenuItem"
        Me._standbyToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._standbyToolStripMenuItem.Text = "&Standby..."
        '
        '_stopStandbyToolStripMenuItem
        '
        Me._stopStandbyToolStripMenuItem.MergeIndex = 4
        Me._stopStandbyToolStripMenuItem.Name = "_stopStandbyToolStripMenuItem"
        Me._stopStandbyToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._stopStandbyToolStripMenuItem.Text = "St&op Standby"
        '
        '_toolsStandbySeparatorToolStripMenuItem
        '
        Me._toolsStandbySeparatorToolStripMenuItem.MergeIndex = 5
        Me._toolsStandbySeparatorToolStripMenuItem.Name = "_toolsStandbySeparatorToolStripMenuItem"
        Me._toolsStandbySeparatorToolStripMenuItem.Size = New System.Drawing.Size(275, 6)
        '
        '_ejectRackToolStripMenuItem
        '
        Me._ejectRackToolStripMenuItem.MergeIndex = 6
        Me._ejectRackToolStripMenuItem.Name = "_ejectRackToolStripMenuItem"
        Me._ejectRackToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._ejectRackToolStripMenuItem.Text = "&Eject Rack"
        '
        '_rackIlluminationToolStripMenuItem
        '
        Me._rackIlluminationToolStripMenuItem.MergeIndex = 7
        Me._rackIlluminationToolStripMenuItem.Name = "_rackIlluminationToolStripMenuItem"
        Me._rackIlluminationToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._rackIlluminationToolStripMenuItem.Text = "&Rack Illumination"
        '
        '_toolsEjectRackSeparatorToolStripMenuItem
        '
        Me._toolsEjectRackSeparatorToolStripMenuItem.MergeIndex = 8
        Me._toolsEjectRackSeparatorToolStripMenuItem.Name = "_toolsEjectRackSeparatorToolStripMenuItem"
        Me._toolsEjectRackSeparatorToolStripMenuItem.Size = New System.Drawing.Size(275, 6)
        '
        '_insertChipToolStripMenuItem
        '
        Me._insertChipToolStripMenuItem.MergeIndex = 9
        Me._insertChipToolStripMenuItem.Name = "_insertChipToolStripMenuItem"
        Me._insertChipToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._insertChipToolStripMenuItem.Text = "&Insert Chip..."
        '
        '_ejectChipToolStripMenuItem
        '
        Me._ejectChipToolStripMenuItem.MergeIndex = 10
        Me._ejectChipToolStripMenuItem.Name = "_ejectChipToolStripMenuItem"
        Me._ejectChipToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._ejectChipToolStripMenuItem.Text = "Eject &Chip..."
        '
        '_toolsChipSeparatorToolStripMenuItem
        '
        Me._toolsChipSeparatorToolStripMenuItem.MergeIndex = 11
        Me._toolsChipSeparatorToolStripMenuItem.Name = "_toolsChipSeparatorToolStripMenuItem"
        Me._toolsChipSeparatorToolStripMenuItem.Size = New System.Drawing.Size(275, 6)
        '
        '_setTemperatureToolStripMenuItem
        '
        Me._setTemperatureToolStripMenuItem.MergeIndex = 12
        Me._setTemperatureToolStripMenuItem.Name = "_setTemperatureToolStripMenuItem"
        Me._setTemperatureToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._setTemperatureToolStripMenuItem.Text = "Set &Temperature..."
        '
        '_toolsTemperatureSeparatorToolStripMenuItem
        '
        Me._toolsTemperatureSeparatorToolStripMenuItem.MergeIndex = 13
        Me._toolsTemperatureSeparatorToolStripMenuItem.Name = "_toolsTemperatureSeparatorToolStripMenuItem"
        Me._toolsTemperatureSeparatorToolStripMenuItem.Size = New System.Drawing.Size(275, 6)
        '
        '_preferencesToolStripMenuItem
        '
        Me._preferencesToolStripMenuItem.MergeIndex = 14
        Me._preferencesToolStripMenuItem.Name = "_preferencesToolStripMenuItem"
        Me._preferencesToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._preferencesToolStripMenuItem.Text = "&Preferences..."
        '
        '_toolsSeparatorAfterPreferencesToolStripMenuItem
        '
        Me._toolsSeparatorAfterPreferencesToolStripMenuItem.MergeIndex = 15
        Me._toolsSeparatorAfterPreferencesToolStripMenuItem.Name = "_toolsSeparatorAfterPreferencesToolStripMenuItem"
        Me._toolsSeparatorAfterPreferencesToolStripMenuItem.Size = New System.Drawing.Size(275, 6)
        '
        '_moreToolsToolStripMenuItem
        '
        Me._moreToolsToolStripMenuItem.MergeIndex = 16
        Me._moreToolsToolStripMenuItem.Name = "_moreToolsToolStripMenuItem"
        Me._moreToolsToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me._moreToolsToolStripMenuItem.Text = "&More Tools..."
        '
        '_windowPopupToolStripMenuItem
        '
        Me._windowPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._cascadeToolStripMenuItem, Me._tileHorizontallyToolStripMenuItem, Me._tileVerticallyToolStripMenuItem, Me._arrangeWindowsToolStripMenuItem})
        Me._windowPopupToolStripMenuItem.MergeIndex = 4
        Me._windowPopupToolStripMenuItem.Name = "_windowPopupToolStripMenuItem"
        Me._windowPopupToolStripMenuItem.Size = New System.Drawing.Size(63, 20)
        Me._windowPopupToolStripMenuItem.Text = "&Window"
        '
        '_cascadeToolStripMenuItem
        '
        Me._cascadeToolStripMenuItem.MergeIndex = 0
        Me._cascadeToolStripMenuItem.Name = "_cascadeToolStripMenuItem"
        Me._cascadeToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me._cascadeToolStripMenuItem.Text = "&Cascade"
        '
        '_tileHorizontallyToolStripMenuItem
        '
        Me._tileHorizontallyToolStripMenuItem.MergeIndex = 1
        Me._tileHorizontallyToolStripMenuItem.Name = "_tileHorizontallyToolStripMenuItem"
        Me._tileHorizontallyToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me._tileHorizontallyToolStripMenuItem.Text = "Tile &Horizontally"
        '
        '_tileVerticallyToolStripMenuItem
        '
        Me._tileVerticallyToolStripMenuItem.MergeIndex = 2
        Me._tileVerticallyToolStripMenuItem.Name = "_tileVerticallyToolStripMenuItem"
        Me._tileVerticallyToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me._tileVerticallyToolStripMenuItem.Text = "Tile &Vertically"
        '
        '_arrangeWindowsToolStripMenuItem
        '
        Me._arrangeWindowsToolStripMenuItem.MergeIndex = 3
        Me._arrangeWindowsToolStripMenuItem.Name = "_arrangeWindowsToolStripMenuItem"
        Me._arrangeWindowsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me._arrangeWindowsToolStripMenuItem.Text = "&Arrange Windows"
        '
        '_helpPopupToolStripMenuItem
        '
        Me._helpPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._helpContentsToolStripMenuItem, Me._helpIndexToolStripMenuItem, Me._beforeAboutSeparatorToolStripMenuItem, Me._aboutToolStripMenuItem})
        Me._helpPopupToolStripMenuItem.MergeIndex = 5
        Me._helpPopupToolStripMenuItem.Name = "_helpPopupToolStripMenuItem"
        Me._helpPopupToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me._helpPopupToolStripMenuItem.Text = "&Help"
        '
        '_helpContentsToolStripMenuItem
        '
        Me._helpContentsToolStripMenuItem.MergeIndex = 0
        Me._helpContentsToolStripMenuItem.Name = "_helpContentsToolStripMenuItem"
        Me._helpContentsToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me._helpContentsToolStripMenuItem.Text = "&Contents..."
        '
        '_helpIndexToolStripMenuItem
        '
        Me._helpIndexToolStripMenuItem.MergeIndex = 1
        Me._helpIndexToolStripMenuItem.Name = "_helpIndexToolStripMenuItem"
        Me._helpIndexToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me._helpIndexToolStripMenuItem.Text = "&Index..."
        '
        '_beforeAboutSeparatorToolStripMenuItem
        '
        Me._beforeAboutSeparatorToolStripMenuItem.MergeIndex = 2
        Me._beforeAboutSeparatorToolStripMenuItem.Name = "_beforeAboutSeparatorToolStripMenuItem"
        Me._beforeAboutSeparatorToolStripMenuItem.Size = New System.Drawing.Size(128, 6)
        '
        '_aboutToolStripMenuItem
        '
        Me._aboutToolStripMenuItem.MergeIndex = 3
        Me._aboutToolStripMenuItem.Name = "_aboutToolStripMenuItem"
        Me._aboutToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me._aboutToolStripMenuItem.Text = "&About..."
        '
        '_servicePopupMenuItem
        '
        Me._servicePopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._serviceToolsToolStripMenuItem, Me._openToolToolStripMenuItem, Me._traceSeparatorToolStripMenuItem, Me._viewMethodTraceToolStripMenuItem, Me._serviceLevel4SeparatorToolStripMenuItem, Me._degasserInformationToolStripMenuItem, Me._vacuumUnitToolStripMenuItem, Me._reloadCommandConfigurationToolStripMenuItem, Me._gcCollectToolStripMenuItem, Me._serviceRemindersToolStripMenuItem, Me._serviceSettingsSeparatorToolStripMenuItem, Me._autoExportReportPointTableToolStripMenuItem, Me._debugViewWizardMethodToolStripMenuItem, Me._debugPopupToolStripMenuItem, Me._exitServiceModeSeparatorToolStripMenuItem, Me._exitServiceModeToolStripMenuItem})
        Me._servicePopupMenuItem.MergeIndex = 6
        Me._servicePopupMenuItem.Name = "_servicePopupMenuItem"
        Me._servicePopupMenuItem.Size = New System.Drawing.Size(56, 20)
        Me._servicePopupMenuItem.Text = "&Service"
        '
        '_serviceToolsToolStripMenuItem
        '
        Me._serviceToolsToolStripMenuItem.MergeIndex = 0
        Me._serviceToolsToolStripMenuItem.Name = "_serviceToolsToolStripMenuItem"
        Me._serviceToolsToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._serviceToolsToolStripMenuItem.Text = "&Service Tools..."
        '
        '_openToolToolStripMenuItem
        '
        Me._openToolToolStripMenuItem.MergeIndex = 1
        Me._openToolToolStripMenuItem.Name = "_openToolToolStripMenuItem"
        Me._openToolToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._openToolToolStripMenuItem.Text = "&Open Tool..."
        '
        '_traceSeparatorToolStripMenuItem
        '
        Me._traceSeparatorToolStripMenuItem.MergeIndex = 2
        Me._traceSeparatorToolStripMenuItem.Name = "_traceSeparatorToolStripMenuItem"
        Me._traceSeparatorToolStripMenuItem.Size = New System.Drawing.Size(270, 6)
        '
        '_viewMethodTraceToolStripMenuItem
        '
        Me._viewMethodTraceToolStripMenuItem.MergeIndex = 3
        Me._viewMethodTraceToolStripMenuItem.Name = "_viewMethodTraceToolStripMenuItem"
        Me._viewMethodTraceToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._viewMethodTraceToolStripMenuItem.Text = "&View MDL Method Trace"
        '
        '_serviceLevel4SeparatorToolStripMenuItem
        '
        Me._serviceLevel4SeparatorToolStripMenuItem.MergeIndex = 4
        Me._serviceLevel4SeparatorToolStripMenuItem.Name = "_serviceLevel4SeparatorToolStripMenuItem"
        Me._serviceLevel4SeparatorToolStripMenuItem.Size = New System.Drawing.Size(270, 6)
        '
        '_degasserInformationToolStripMenuItem
        '
        Me._degasserInformationToolStripMenuItem.MergeIndex = 5
        Me._degasserInformationToolStripMenuItem.Name = "_degasserInformationToolStripMenuItem"
        Me._degasserInformationToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._degasserInformationToolStripMenuItem.Text = "Degasser &Information"
        '
        '_vacuumUnitToolStripMenuItem
        '
        Me._vacuumUnitToolStripMenuItem.MergeIndex = 6
        Me._vacuumUnitToolStripMenuItem.Name = "_vacuumUnitToolStripMenuItem"
        Me._vacuumUnitToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._vacuumUnitToolStripMenuItem.Text = "Vacuum &Unit Information"
        '
        '_reloadCommandConfigurationToolStripMenuItem
        '
        Me._reloadCommandConfigurationToolStripMenuItem.MergeIndex = 7
        Me._reloadCommandConfigurationToolStripMenuItem.Name = "_reloadCommandConfigurationToolStripMenuItem"
        Me._reloadCommandConfigurationToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._reloadCommandConfigurationToolStripMenuItem.Text = "&Reload ""Cmd.ini"" and ""CmdIfc.ini"""
        '
        '_gcCollectToolStripMenuItem
        '
        Me._gcCollectToolStripMenuItem.MergeIndex = 8
        Me._gcCollectToolStripMenuItem.Name = "_gcCollectToolStripMenuItem"
        Me._gcCollectToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._gcCollectToolStripMenuItem.Text = "Perform Garbage &Collect"
        '
        '_serviceRemindersToolStripMenuItem
        '
        Me._serviceRemindersToolStripMenuItem.MergeIndex = 9
        Me._serviceRemindersToolStripMenuItem.Name = "_serviceRemindersToolStripMenuItem"
        Me._serviceRemindersToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._serviceRemindersToolStripMenuItem.Text = "Service Reminders..."
        '
        '_serviceSettingsSeparatorToolStripMenuItem
        '
        Me._serviceSettingsSeparatorToolStripMenuItem.MergeIndex = 9
        Me._serviceSettingsSeparatorToolStripMenuItem.Name = "_serviceSettingsSeparatorToolStripMenuItem"
        Me._serviceSettingsSeparatorToolStripMenuItem.Size = New System.Drawing.Size(270, 6)
        '
        '_autoExportReportPointTableToolStripMenuItem
        '
        Me._autoExportReportPointTableToolStripMenuItem.MergeIndex = 10
        Me._autoExportReportPointTableToolStripMenuItem.Name = "_autoExportReportPointTableToolStripMenuItem"
        Me._autoExportReportPointTableToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._autoExportReportPointTableToolStripMenuItem.Text = "Auto Export Report Point Table"
        '
        '_debugViewWizardMethodToolStripMenuItem
        '
        Me._debugViewWizardMethodToolStripMenuItem.MergeIndex = 11
        Me._debugViewWizardMethodToolStripMenuItem.Name = "_debugViewWizardMethodToolStripMenuItem"
        Me._debugViewWizardMethodToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._debugViewWizardMethodToolStripMenuItem.Text = "View Wizard Generated MDL &Methods"
        '
        '_debugPopupToolStripMenuItem
        '
        Me._debugPopupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._debugEnableOfflineWizardRunToolStripMenuItem})
        Me._debugPopupToolStripMenuItem.MergeIndex = 12
        Me._debugPopupToolStripMenuItem.Name = "_debugPopupToolStripMenuItem"
        Me._debugPopupToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._debugPopupToolStripMenuItem.Text = "&Debug"
        '
        '_debugEnableOfflineWizardRunToolStripMenuItem
        '
        Me._debugEnableOfflineWizardRunToolStripMenuItem.MergeIndex = 0
        Me._debugEnableOfflineWizardRunToolStripMenuItem.Name = "_debugEnableOfflineWizardRunToolStripMenuItem"
        Me._debugEnableOfflineWizardRunToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me._debugEnableOfflineWizardRunToolStripMenuItem.Text = "&Enable Offline Wizard Run"
        '
        '_exitServiceModeSeparatorToolStripMenuItem
        '
        Me._exitServiceModeSeparatorToolStripMenuItem.MergeIndex = 13
        Me._exitServiceModeSeparatorToolStripMenuItem.Name = "_exitServiceModeSeparatorToolStripMenuItem"
        Me._exitServiceModeSeparatorToolStripMenuItem.Size = New System.Drawing.Size(270, 6)
        '
        '_exitServiceModeToolStripMenuItem
        '
        Me._exitServiceModeToolStripMenuItem.MergeIndex = 14
        Me._exitServiceModeToolStripMenuItem.Name = "_exitServiceModeToolStripMenuItem"
        Me._exitServiceModeToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me._exitServiceModeToolStripMenuItem.Text = "&Exit Service Mode"
        '
        '_debugPopupMenuItem
        '
        Me._debugPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._debugThrowExceptionToolStripMenuItem, Me._debugAutoCreateT1ToolStripMenuItem, ToggleMainPanelToolStripMenuItem})
        Me._debugPopupMenuItem.Name = "_debugPopupMenuItem"
        Me._debugPopupMenuItem.Size = New System.Drawing.Size(54, 20)
        Me._debugPopupMenuItem.Text = "Debug"
        '
        '_debugThrowExceptionToolStripMenuItem
        '
        Me._debugThrowExceptionToolStripMenuItem.Name = "_debugThrowExceptionToolStripMenuItem"
        Me._debugThrowExceptionToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me._debugThrowExceptionToolStripMenuItem.Text = "Throw Exception"
        '
        '_debugAutoCreateT1ToolStripMenuItem
        '
        Me._debugAutoCreateT1ToolStripMenuItem.CheckOnClick = True
        Me._debugAutoCreateT1ToolStripMenuItem.Name = "_debugAutoCreateT1ToolStripMenuItem"
        Me._debugAutoCreateT1ToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me._debugAutoCreateT1ToolStripMenuItem.Text = "Auto create T1 file"
        '
        'ToggleMainPanelToolStripMenuItem
        '
        Me.ToggleMainPanelToolStripMenuItem.Name = "ToggleMainPanelToolStripMenuItem"
        Me.ToggleMainPanelToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.ToggleMainPanelToolStripMenuItem.Text = "Toggle _mainPanel"
        '
        '_exitSoftwareTimer
        '
        Me._exitSoftwareTimer.Interval = 50
        '
        '_wizardControlPanel
        '
        Me._wizardControlPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._wizardControlPanel.Location = New System.Drawing.Point(0, 51)
        Me._wizardControlPanel.Name = "_wizardControlPanel"
        Me._wizardControlPanel.Size = New System.Drawing.Size(8, 657)
        Me._wizardControlPanel.TabIndex = 3
        Me._wizardControlPanel.Visible = False
        '
        '_toolStripPanel
        '
        Me._toolStripPanel.Controls.Add(Me._mainMenu)
        Me._toolStripPanel.Controls.Add(Me._mainToolStrip)
        Me._toolStripPanel.Dock = System.Windows.Forms.DockStyle.Top
        ' Fixed size: Mono sizes an auto-sized panel to its first row only, hiding the toolbar.
        Me._toolStripPanel.AutoSize = False
        Me._toolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me._toolStripPanel.Name = "_toolStripPanel"
        Me._toolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me._toolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me._toolStripPanel.Size = New System.Drawing.Size(927, 51)
        '
        '_mainToolStrip
        '
        Me._mainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me._mainToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me._mainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._openToolStripButton, Me._saveToolStripButton, Me._toolStripSeparator1, Me._insertChipToolStripButton, Me._ejectChipToolStripButton, Me._ejectRackTrayToolStripButton, Me._toolStripSeparator2, Me._referenceLineToolStripButton, Me._addReportPointToolStripButton, Me._toolStripSeparator3, Me._manualRunToolstripButton, Me._runPublishedToolStripButton, Me._homeToolStripButton})
        Me._mainToolStrip.Location = New System.Drawing.Point(3, 24)
        Me._mainToolStrip.Name = "_mainToolStrip"
        Me._mainToolStrip.Size = New System.Drawing.Size(301, 27)
        Me._mainToolStrip.TabIndex = 6
        '
        '_openToolStripButton
        '
        Me._openToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._openToolStripButton.Image = CType(resources.GetObject("_openToolStripButton.Image"), System.Drawing.Image)
        Me._openToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._openToolStripButton.Name = "_openToolStripButton"
        Me._openToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._openToolStripButton.Text = "ToolStripButton1"
        '
        '_saveToolStripButton
        '
        Me._saveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._saveToolStripButton.Image = CType(resources.GetObject("_saveToolStripButton.Image"), System.Drawing.Image)
        Me._saveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._saveToolStripButton.Name = "_saveToolStripButton"
        Me._saveToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._saveToolStripButton.Text = "ToolStripButton1"
        '
        '_toolStripSeparator1
        '
        Me._toolStripSeparator1.Name = "_toolStripSeparator1"
        Me._toolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        '_insertChipToolStripButton
        '
        Me._insertChipToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._insertChipToolStripButton.Image = CType(resources.GetObject("_insertChipToolStripButton.Image"), System.Drawing.Image)
        Me._insertChipToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._insertChipToolStripButton.Name = "_insertChipToolStripButton"
        Me._insertChipToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._insertChipToolStripButton.Text = "ToolStripButton1"
        '
        '_ejectChipToolStripButton
        '
        Me._ejectChipToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._ejectChipToolStripButton.Image = CType(resources.GetObject("_ejectChipToolStripButton.Image"), System.Drawing.Image)
        Me._ejectChipToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._ejectChipToolStripButton.Name = "_ejectChipToolStripButton"
        Me._ejectChipToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._ejectChipToolStripButton.Text = "ToolStripButton1"
        '
        '_ejectRackTrayToolStripButton
        '
        Me._ejectRackTrayToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._ejectRackTrayToolStripButton.Image = CType(resources.GetObject("_ejectRackTrayToolStripButton.Image"), System.Drawing.Image)
        Me._ejectRackTrayToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._ejectRackTrayToolStripButton.Name = "_ejectRackTrayToolStripButton"
        Me._ejectRackTrayToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._ejectRackTrayToolStripButton.Text = "ToolStripButton1"
        '
        '_toolStripSeparator2
        '
        Me._toolStripSeparator2.Name = "_toolStripSeparator2"
        Me._toolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        '_referenceLineToolStripButton
        '
        Me._referenceLineToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._referenceLineToolStripButton.Image = CType(resources.GetObject("_referenceLineToolStripButton.Image"), System.Drawing.Image)
        Me._referenceLineToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._referenceLineToolStripButton.Name = "_referenceLineToolStripButton"
        Me._referenceLineToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._referenceLineToolStripButton.Text = "ToolStripButton1"
        '
        '_addReportPointToolStripButton
        '
        Me._addReportPointToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._addReportPointToolStripButton.Image = CType(resources.GetObject("_addReportPointToolStripButton.Image"), System.Drawing.Image)
        Me._addReportPointToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._addReportPointToolStripButton.Name = "_addReportPointToolStripButton"
        Me._addReportPointToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._addReportPointToolStripButton.Text = "Add Report Point"
        '
        '_toolStripSeparator3
        '
        Me._toolStripSeparator3.Name = "_toolStripSeparator3"
        Me._toolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        '_manualRunToolstripButton
        '
        Me._manualRunToolstripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._manualRunToolstripButton.Image = CType(resources.GetObject("_manualRunToolstripButton.Image"), System.Drawing.Image)
        Me._manualRunToolstripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._manualRunToolstripButton.Name = "_manualRunToolstripButton"
        Me._manualRunToolstripButton.Size = New System.Drawing.Size(24, 24)
        Me._manualRunToolstripButton.Text = "Manual Run"
        '
        '_runPublishedToolStripButton
        '
        Me._runPublishedToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._runPublishedToolStripButton.Image = CType(resources.GetObject("_runPublishedToolStripButton.Image"), System.Drawing.Image)
        Me._runPublishedToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._runPublishedToolStripButton.Name = "_runPublishedToolStripButton"
        Me._runPublishedToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._runPublishedToolStripButton.Text = "Run Published"
        '
        '_homeToolStripButton
        '
        Me._homeToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._homeToolStripButton.Image = CType(resources.GetObject("_homeToolStripButton.Image"), System.Drawing.Image)
        Me._homeToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._homeToolStripButton.Name = "_homeToolStripButton"
        Me._homeToolStripButton.Size = New System.Drawing.Size(24, 24)
        Me._homeToolStripButton.Text = "Home"
        '
        '_mainPanel
        '
        Me._mainPanel.Controls.Add(Me._startOptionsControl)
        Me._mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mainPanel.Location = New System.Drawing.Point(0, 51)
        Me._mainPanel.Name = "_mainPanel"
        Me._mainPanel.Size = New System.Drawing.Size(927, 657)
        Me._mainPanel.TabIndex = 5
        Me._mainPanel.Visible = False
        '
        '_startOptionsControl
        '
        Me._startOptionsControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._startOptionsControl.Location = New System.Drawing.Point(0, 0)
        Me._startOptionsControl.Name = "_startOptionsControl"
        Me._startOptionsControl.Size = New System.Drawing.Size(927, 657)
        Me._startOptionsControl.TabIndex = 1
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(927, 708)
        Me.Controls.Add(Me._wizardControlPanel)
        Me.Controls.Add(Me._mainPanel)
        Me.Controls.Add(Me._toolStripPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me._mainMenu
        Me.MinimumSize = New System.Drawing.Size(400, 400)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MainForm"
        Me._mainMenu.ResumeLayout(False)
        Me._mainMenu.PerformLayout()
        Me._toolStripPanel.ResumeLayout(False)
        Me._toolStripPanel.PerformLayout()
        Me._mainToolStrip.ResumeLayout(False)
        Me._mainToolStrip.PerformLayout()
        Me._mainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
