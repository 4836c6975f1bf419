#Region " Imports "

Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.Math
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.InstrumentManagement.IDipSelector.DipSelectionStrategy
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement.Libraries
Imports Solrato.S200.Control.InstrumentManagement.Strategies

#End Region

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

<DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SensorgramForm))
Me._sensorgramPanel = New System.Windows.Forms.Panel
Me._toolStrip = New System.Windows.Forms.ToolStrip
Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
Me._cycleToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
Me._toolStripCurveComboBox = New Solrato.S200.Control.ToolStripCurveCombobox
Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
Me._eventLogToolStripButton = New System.Windows.Forms.ToolStripButton
Me._lockScaleCheckBox = New System.Windows.Forms.CheckBox
Me._sensorgramBChart = New AxBchartLib.AxBchart
Me._printingBchart = New AxBchartLib.AxBchart
Me._mainMenu = New System.Windows.Forms.MenuStrip
Me._filePopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._closeMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._saveMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._saveAsMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._fileSeparatorBeforePropertiesMenuItem = New System.Windows.Forms.ToolStripSeparator
Me._exportMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._exportToExcelMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._exportToXMLMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._exportReportPointTableMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
Me._auditTrailMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._filePropertiesMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
Me._editPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._reportPointsMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._addReportPointMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._editReportPointMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._deleteReportPointMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._viewPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._titleMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._scaleMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._adjustScaleMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._unzoomMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.MenuItem1 = New System.Windows.Forms.ToolStripSeparator
Me._referenceLineMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._baselineMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.MenuItem2 = New System.Windows.Forms.ToolStripSeparator
Me._showOnlyCurrentCurveMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._showCurvesOfSameTypeMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._showAllCurvesMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.MenuItem6 = New System.Windows.Forms.ToolStripSeparator
Me._eventLogMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._mdlMethodMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._wizardMDLMethodMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._wizardTemplateMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._methodMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._notebookMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me.MenuItem3 = New System.Windows.Forms.ToolStripSeparator
Me._wizardResultsMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._separatorAfterWizardResultsMenuItem = New System.Windows.Forms.ToolStripSeparator
Me._sensorgramMarkersMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._servicePopupMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._resultFileEnvironmentMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._resultFileBioconfMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._viewResultFileDipsMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._dumpDataMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._viewCurrentToolResultToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._reportPointListView = New System.Windows.Forms.ListView
Me._reportPointContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
Me._addReportPointContextMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._editReportPointContextMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._deleteReportPointContextMenuItem = New System.Windows.Forms.ToolStripMenuItem
Me._reportPointsPanel = New System.Windows.Forms.Panel
Me._keywordsListView = New System.Windows.Forms.ListView
Me._delayedKeywordUpdateTimer = New System.Windows.Forms.Timer(Me.components)
Me._delayedReportPointUpdateTimer = New System.Windows.Forms.Timer(Me.components)
Me._delayedCurveUpdateTimer = New System.Windows.Forms.Timer(Me.components)
Me._toolbarEventLogImageList = New System.Windows.Forms.ImageList(Me.components)
Me._splitter2 = New Solrato.S200.SharedModules.Splitter.SolratoSplitter
Me._splitter = New Solrato.S200.SharedModules.Splitter.SolratoSplitter
Me._sensorgramPanel.SuspendLayout()
Me._toolStrip.SuspendLayout()
CType(Me._sensorgramBChart, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me._printingBchart, System.ComponentModel.ISupportInitialize).BeginInit()
Me._mainMenu.SuspendLayout()
Me._reportPointContextMenu.SuspendLayout()
Me._reportPointsPanel.SuspendLayout()
Me.SuspendLayout()
'
'_sensorgramPanel
'
Me._sensorgramPanel.Controls.Add(Me._toolStrip)
Me._sensorgramPanel.Controls.Add(Me._lockScaleCheckBox)
Me._sensorgramPanel.Controls.Add(Me._sensorgramBChart)
Me._sensorgramPanel.Controls.Add(Me._printingBchart)
Me._sensorgramPanel.Dock = System.Windows.Forms.DockStyle.Top
Me._sensorgramPanel.Location = New System.Drawing.Point(0, 0)
Me._sensorgramPanel.Name = "_sensorgramPanel"
Me._sensorgramPanel.Size = New System.Drawing.Size(690, 288)
Me._sensorgramPanel.TabIndex = 0
'
'_toolStrip
'
Me._toolStrip.Dock = System.Windows.Forms.DockStyle.None
Me._toolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
Me._toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me._cycleToolStripComboBox, Me.ToolStripSeparator1, Me.ToolStripLabel2, Me._toolStripCurveComboBox, Me.ToolStripSeparator2, Me._eventLogToolStripButton})
Me._toolStrip.Location = New System.Drawing.Point(0, 0)
Me._toolStrip.Name = "_toolStrip"
Me._toolStrip.Size = New System.Drawing.Size(506, 25)
Me._toolStrip.TabIndex = 9
Me._toolStrip.Text = "ToolStrip1"
'
'ToolStripLabel1
'
Me.ToolStripLabel1.Name = "ToolStripLabel1"
Me.ToolStripLabel1.Size = New System.Drawing.Size(39, 22)
Me.ToolStripLabel1.Text = "&Cycle:"
'
'_cycleToolStripComboBox
'
Me._cycleToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me._cycleToolStripComboBox.Name = "_cycleToolStripComboBox"
Me._cycleToolStripComboBox.Size = New System.Drawing.Size(75, 25)
'
'ToolStripSeparator1
'
Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
'
'ToolStripLabel2
'
Me.ToolStripLabel2.Name = "ToolStripLabel2"
Me.ToolStripLabel2.Size = New System.Drawing.Size(41, 22)
Me.ToolStripLabel2.Text = "C&urve:"
'
'_toolStripCurveComboBox
'
Me._toolStripCurveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me._toolStripCurveComboBox.DropDownWidth = 190
Me._toolStripCurveComboBox.Name = "_toolStripCurveComboBox"
Me._toolStripCurveComboBox.Size = New System.Drawing.Size(300, 25)
'
'ToolStripSeparator2
'
Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
'
'_eventLogToolStripButton
'
Me._eventLogToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me._eventLogToolStripButton.Image = CType(resources.GetObject("_eventLogToolStripButton.Image"), System.Drawing.Image)
Me._eventLogToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
Me._eventLogToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
Me._eventLogToolStripButton.Name = "_eventLogToolStripButton"
Me._eventLogToolStripButton.Size = New System.Drawing.Size(23, 22)
Me._eventLogToolStripButton.Text = "ToolStripButton1"
Me._eventLogToolStripButton.ToolTipText = "Show event log"
'
'_lockScaleCheckBox
'
Me._lockScaleCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me._lockScaleCheckBox.BackColor = System.Drawing.SystemColors.Window
Me._lockScaleCheckBox.Location = New System.Drawing.Point(610, 2)
Me._lockScaleCheckBox.Name = "_lockScaleCheckBox"
Me._lockScaleCheckBox.Size = New System.Drawing.Size(80, 16)
Me._lockScaleCheckBox.TabIndex = 5
Me._lockScaleCheckBox.Text = "Lock scale"
Me._lockScaleCheckBox.UseVisualStyleBackColor = False
'
'_sensorgramBChart
'
Me._sensorgramBChart.Dock = System.Windows.Forms.DockStyle.Fill
Me._sensorgramBChart.Location = New System.Drawing.Point(0, 0)
Me._sensorgramBChart.Name = "_sensorgramBChart"
Me._sensorgramBChart.OcxState = CType(resources.GetObject("_sensorgramBChart.OcxState"), System.Windows.Forms.AxHost.State)
Me._sensorgramBChart.Size = New System.Drawing.Size(690, 288)
Me._sensorgramBChart.TabIndex = 4
'
'_printingBchart
'
Me._printingBchart.Location = New System.Drawing.Point(112, 40)
Me._printingBchart.Name = "_printingBchart"
Me._printingBchart.OcxState = CType(resources.GetObject("_printingBchart.OcxState"), System.Windows.Forms.AxHost.State)
Me._printingBchart.Size = New System.Drawing.Size(256, 144)
Me._printingBchart.TabIndex = 8
Me._printingBchart.Visible = False
'
'_mainMenu
'
Me._mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._filePopupMenuItem, Me._editPopupMenuItem, Me._viewPopupMenuItem, Me._servicePopupMenuItem})
Me._mainMenu.Location = New System.Drawing.Point(0, 0)
Me._mainMenu.Name = "_mainMenu"
Me._mainMenu.Size = New System.Drawing.Size(690, 24)
Me._mainMenu.TabIndex = 8
Me._mainMenu.Visible = False
'
'_filePopupMenuItem
'
Me._filePopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._closeMenuItem, Me._saveMenuItem, Me._saveAsMenuItem, Me._fileSeparatorBeforePropertiesMenuItem, Me._exportMenuItem, Me.ToolStripSeparator4, Me._auditTrailMenuItem, Me._filePropertiesMenuItem, Me.ToolStripSeparator3})
Me._filePopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
Me._filePopupMenuItem.MergeIndex = 0
Me._filePopupMenuItem.Name = "_filePopupMenuItem"
Me._filePopupMenuItem.Size = New System.Drawing.Size(37, 20)
Me._filePopupMenuItem.Text = "&File"
'
'_closeMenuItem
'
Me._closeMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._closeMenuItem.MergeIndex = 6
Me._closeMenuItem.Name = "_closeMenuItem"
Me._closeMenuItem.Size = New System.Drawing.Size(138, 22)
Me._closeMenuItem.Text = "&Close"
'
'_saveMenuItem
'
Me._saveMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._saveMenuItem.MergeIndex = 8
Me._saveMenuItem.Name = "_saveMenuItem"
Me._saveMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
Me._saveMenuItem.Size = New System.Drawing.Size(138, 22)
Me._saveMenuItem.Text = "&Save"
'
'_saveAsMenuItem
'
Me._saveAsMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._saveAsMenuItem.MergeIndex = 9
Me._saveAsMenuItem.Name = "_saveAsMenuItem"
Me._saveAsMenuItem.Size = New System.Drawing.Size(138, 22)
Me._saveAsMenuItem.Text = "Save &As..."
'
'_fileSeparatorBeforePropertiesMenuItem
'
Me._fileSeparatorBeforePropertiesMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._fileSeparatorBeforePropertiesMenuItem.MergeIndex = 10
Me._fileSeparatorBeforePropertiesMenuItem.Name = "_fileSeparatorBeforePropertiesMenuItem"
Me._fileSeparatorBeforePropertiesMenuItem.Size = New System.Drawing.Size(135, 6)
'
'_exportMenuItem
'
Me._exportMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._exportToExcelMenuItem, Me._exportToXMLMenuItem, Me._exportReportPointTableMenuItem})
Me._exportMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._exportMenuItem.MergeIndex = 11
Me._exportMenuItem.Name = "_exportMenuItem"
Me._exportMenuItem.Size = New System.Drawing.Size(138, 22)
Me._exportMenuItem.Text = "&Export"
'
'_exportToExcelMenuItem
'
Me._exportToExcelMenuItem.MergeIndex = 0
Me._exportToExcelMenuItem.Name = "_exportToExcelMenuItem"
Me._exportToExcelMenuItem.Size = New System.Drawing.Size(181, 22)
Me._exportToExcelMenuItem.Text = "Res&ults To Excel..."
'
'_exportToXMLMenuItem
'
Me._exportToXMLMenuItem.MergeIndex = 1
Me._exportToXMLMenuItem.Name = "_exportToXMLMenuItem"
Me._exportToXMLMenuItem.Size = New System.Drawing.Size(181, 22)
Me._exportToXMLMenuItem.Text = "Results To &XML..."
'
'_exportReportPointTableMenuItem
'
Me._exportReportPointTableMenuItem.MergeIndex = 2
Me._exportReportPointTableMenuItem.Name = "_exportReportPointTableMenuItem"
Me._exportReportPointTableMenuItem.Size = New System.Drawing.Size(181, 22)
Me._exportReportPointTableMenuItem.Text = "Report Point Ta&ble..."
'
'ToolStripSeparator4
'
Me.ToolStripSeparator4.MergeAction = System.Windows.Forms.MergeAction.Insert
Me.ToolStripSeparator4.MergeIndex = 12
Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
Me.ToolStripSeparator4.Size = New System.Drawing.Size(135, 6)
'
'_auditTrailMenuItem
'
Me._auditTrailMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._auditTrailMenuItem.MergeIndex = 17
Me._auditTrailMenuItem.Name = "_auditTrailMenuItem"
Me._auditTrailMenuItem.Size = New System.Drawing.Size(138, 22)
Me._auditTrailMenuItem.Text = "A&udit Trail..."
'
'_filePropertiesMenuItem
'
Me._filePropertiesMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._filePropertiesMenuItem.MergeIndex = 18
Me._filePropertiesMenuItem.Name = "_filePropertiesMenuItem"
Me._filePropertiesMenuItem.Size = New System.Drawing.Size(138, 22)
Me._filePropertiesMenuItem.Text = "P&roperties..."
'
'ToolStripSeparator3
'
Me.ToolStripSeparator3.MergeAction = System.Windows.Forms.MergeAction.Insert
Me.ToolStripSeparator3.MergeIndex = 19
Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
Me.ToolStripSeparator3.Size = New System.Drawing.Size(135, 6)
'
'_editPopupMenuItem
'
Me._editPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._reportPointsMenuItem})
Me._editPopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._editPopupMenuItem.MergeIndex = 1
Me._editPopupMenuItem.Name = "_editPopupMenuItem"
Me._editPopupMenuItem.Size = New System.Drawing.Size(39, 20)
Me._editPopupMenuItem.Text = "&Edit"
'
'_reportPointsMenuItem
'
Me._reportPointsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._addReportPointMenuItem, Me._editReportPointMenuItem, Me._deleteReportPointMenuItem})
Me._reportPointsMenuItem.MergeIndex = 0
Me._reportPointsMenuItem.Name = "_reportPointsMenuItem"
Me._reportPointsMenuItem.Size = New System.Drawing.Size(145, 22)
Me._reportPointsMenuItem.Text = "&Report Points"
'
'_addReportPointMenuItem
'
Me._addReportPointMenuItem.MergeIndex = 0
Me._addReportPointMenuItem.Name = "_addReportPointMenuItem"
Me._addReportPointMenuItem.Size = New System.Drawing.Size(116, 22)
Me._addReportPointMenuItem.Text = "&Add..."
'
'_editReportPointMenuItem
'
Me._editReportPointMenuItem.MergeIndex = 1
Me._editReportPointMenuItem.Name = "_editReportPointMenuItem"
Me._editReportPointMenuItem.Size = New System.Drawing.Size(116, 22)
Me._editReportPointMenuItem.Text = "&Edit..."
'
'_deleteReportPointMenuItem
'
Me._deleteReportPointMenuItem.MergeIndex = 2
Me._deleteReportPointMenuItem.Name = "_deleteReportPointMenuItem"
Me._deleteReportPointMenuItem.Size = New System.Drawing.Size(116, 22)
Me._deleteReportPointMenuItem.Text = "&Delete..."
'
'_viewPopupMenuItem
'
Me._viewPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._titleMenuItem, Me._scaleMenuItem, Me._adjustScaleMenuItem, Me._unzoomMenuItem, Me.MenuItem1, Me._referenceLineMenuItem, Me._baselineMenuItem, Me.MenuItem2, Me._showOnlyCurrentCurveMenuItem, Me._showCurvesOfSameTypeMenuItem, Me._showAllCurvesMenuItem, Me.MenuItem6, Me._eventLogMenuItem, Me._mdlMethodMenuItem, Me._wizardMDLMethodMenuItem, Me._wizardTemplateMenuItem, Me._methodMenuItem, Me._notebookMenuItem, Me.MenuItem3, Me._wizardResultsMenuItem, Me._separatorAfterWizardResultsMenuItem, Me._sensorgramMarkersMenuItem})
Me._viewPopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
Me._viewPopupMenuItem.MergeIndex = 2
Me._viewPopupMenuItem.Name = "_viewPopupMenuItem"
Me._viewPopupMenuItem.Size = New System.Drawing.Size(44, 20)
Me._viewPopupMenuItem.Text = "&View"
'
'_titleMenuItem
'
Me._titleMenuItem.MergeIndex = 0
Me._titleMenuItem.Name = "_titleMenuItem"
Me._titleMenuItem.Size = New System.Drawing.Size(231, 22)
Me._titleMenuItem.Text = "&Title..."
'
'_scaleMenuItem
'
Me._scaleMenuItem.MergeIndex = 1
Me._scaleMenuItem.Name = "_scaleMenuItem"
Me._scaleMenuItem.Size = New System.Drawing.Size(231, 22)
Me._scaleMenuItem.Text = "&Scale..."
'
'_adjustScaleMenuItem
'
Me._adjustScaleMenuItem.MergeIndex = 2
Me._adjustScaleMenuItem.Name = "_adjustScaleMenuItem"
Me._adjustScaleMenuItem.Size = New System.Drawing.Size(231, 22)
Me._adjustScaleMenuItem.Text = "&Adjust Scale"
'
'_unzoomMenuItem
'
Me._unzoomMenuItem.MergeIndex = 3
Me._unzoomMenuItem.Name = "_unzoomMenuItem"
Me._unzoomMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
Me._unzoomMenuItem.Size = New System.Drawing.Size(231, 22)
Me._unzoomMenuItem.Text = "&Unzoom"
'
'MenuItem1
'
Me.MenuItem1.MergeIndex = 4
Me.MenuItem1.Name = "MenuItem1"
Me.MenuItem1.Size = New System.Drawing.Size(228, 6)
'
'_referenceLineMenuItem
'
Me._referenceLineMenuItem.MergeIndex = 5
Me._referenceLineMenuItem.Name = "_referenceLineMenuItem"
Me._referenceLineMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F8
Me._referenceLineMenuItem.Size = New System.Drawing.Size(231, 22)
Me._referenceLineMenuItem.Text = "&Reference Line"
'
'_baselineMenuItem
'
Me._baselineMenuItem.MergeIndex = 6
Me._baselineMenuItem.Name = "_baselineMenuItem"
Me._baselineMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
Me._baselineMenuItem.Size = New System.Drawing.Size(231, 22)
Me._baselineMenuItem.Text = "&Baseline"
'
'MenuItem2
'
Me.MenuItem2.MergeIndex = 7
Me.MenuItem2.Name = "MenuItem2"
Me.MenuItem2.Size = New System.Drawing.Size(228, 6)
'
'_showOnlyCurrentCurveMenuItem
'
Me._showOnlyCurrentCurveMenuItem.MergeIndex = 8
Me._showOnlyCurrentCurveMenuItem.Name = "_showOnlyCurrentCurveMenuItem"
Me._showOnlyCurrentCurveMenuItem.Size = New System.Drawing.Size(231, 22)
Me._showOnlyCurrentCurveMenuItem.Text = "Show &Only Current Curve"
'
'_showCurvesOfSameTypeMenuItem
'
Me._showCurvesOfSameTypeMenuItem.MergeIndex = 9
Me._showCurvesOfSameTypeMenuItem.Name = "_showCurvesOfSameTypeMenuItem"
Me._showCurvesOfSameTypeMenuItem.Size = New System.Drawing.Size(231, 22)
Me._showCurvesOfSameTypeMenuItem.Text = "Show &Curves of Same Type"
'
'_showAllCurvesMenuItem
'
Me._showAllCurvesMenuItem.MergeIndex = 10
Me._showAllCurvesMenuItem.Name = "_showAllCurvesMenuItem"
Me._showAllCurvesMenuItem.Size = New System.Drawing.Size(231, 22)
Me._showAllCurvesMenuItem.Text = "Show A&ll Curves"
'
'MenuItem6
'
Me.MenuItem6.MergeIndex = 11
Me.MenuItem6.Name = "MenuItem6"
Me.MenuItem6.Size = New System.Drawing.Size(228, 6)
'
'_eventLogMenuItem
'
Me._eventLogMenuItem.MergeIndex = 12
Me._eventLogMenuItem.Name = "_eventLogMenuItem"
Me._eventLogMenuItem.Size = New System.Drawing.Size(231, 22)
Me._eventLogMenuItem.Text = "&Event Log"
'
'_mdlMethodMenuItem
'
Me._mdlMethodMenuItem.MergeIndex = 13
Me._mdlMethodMenuItem.Name = "_mdlMethodMenuItem"
Me._mdlMethodMenuItem.Size = New System.Drawing.Size(231, 22)
Me._mdlMethodMenuItem.Text = "(Service) MDL Method"
'
'_wizardMDLMethodMenuItem
'
Me._wizardMDLMethodMenuItem.MergeIndex = 14
Me._wizardMDLMethodMenuItem.Name = "_wizardMDLMethodMenuItem"
Me._wizardMDLMethodMenuItem.Size = New System.Drawing.Size(231, 22)
Me._wizardMDLMethodMenuItem.Text = "(Service) Wizard MDL Method"
'
'_wizardTemplateMenuItem
'
Me._wizardTemplateMenuItem.MergeIndex = 15
Me._wizardTemplateMenuItem.Name = "_wizardTemplateMenuItem"
Me._wizardTemplateMenuItem.Size = New System.Drawing.Size(231, 22)
Me._wizardTemplateMenuItem.Text = "&Method..."
'
'_methodMenuItem
'
Me._methodMenuItem.MergeIndex = 16
Me._methodMenuItem.Name = "_methodMenuItem"
Me._methodMenuItem.Size = New System.Drawing.Size(231, 22)
Me._methodMenuItem.Text = "&Method..."
'
'_notebookMenuItem
'
Me._notebookMenuItem.MergeIndex = 17
Me._notebookMenuItem.Name = "_notebookMenuItem"
Me._notebookMenuItem.Size = New System.Drawing.Size(231, 22)
Me._notebookMenuItem.Text = "&Notebook..."
'
'MenuItem3
'
Me.MenuItem3.MergeIndex = 18
Me.MenuItem3.Name = "MenuItem3"
Me.MenuItem3.Size = New System.Drawing.Size(228, 6)
'
'_wizardResultsMenuItem
'
Me._wizardResultsMenuItem.MergeIndex = 19
Me._wizardResultsMenuItem.Name = "_wizardResultsMenuItem"
Me._wizardResultsMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
Me._wizardResultsMenuItem.Size = New System.Drawing.Size(231, 22)
Me._wizardResultsMenuItem.Text = "R&esults..."
'
'_separatorAfterWizardResultsMenuItem
'
Me._separatorAfterWizardResultsMenuItem.MergeIndex = 20
Me._separatorAfterWizardResultsMenuItem.Name = "_separatorAfterWizardResultsMenuItem"
Me._separatorAfterWizardResultsMenuItem.Size = New System.Drawing.Size(228, 6)
'
'_sensorgramMarkersMenuItem
'
Me._sensorgramMarkersMenuItem.MergeIndex = 21
Me._sensorgramMarkersMenuItem.Name = "_sensorgramMarkersMenuItem"
Me._sensorgramMarkersMenuItem.Size = New System.Drawing.Size(231, 22)
Me._sensorgramMarkersMenuItem.Text = "Sensorgram Mar&kers..."
'
'_servicePopupMenuItem
'
Me._servicePopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._resultFileEnvironmentMenuItem, Me._resultFileBioconfMenuItem, Me._viewResultFileDipsMenuItem, Me._dumpDataMenuItem, Me._viewCurrentToolResultToolStripMenuItem})
Me._servicePopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
Me._servicePopupMenuItem.MergeIndex = 7
Me._servicePopupMenuItem.Name = "_servicePopupMenuItem"
Me._servicePopupMenuItem.Size = New System.Drawing.Size(56, 20)
Me._servicePopupMenuItem.Text = "&Service"
'
'_resultFileEnvironmentMenuItem
'
Me._resultFileEnvironmentMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._resultFileEnvironmentMenuItem.MergeIndex = 5
Me._resultFileEnvironmentMenuItem.Name = "_resultFileEnvironmentMenuItem"
Me._resultFileEnvironmentMenuItem.Size = New System.Drawing.Size(282, 22)
Me._resultFileEnvironmentMenuItem.Text = "Result File Environment..."
'
'_resultFileBioconfMenuItem
'
Me._resultFileBioconfMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._resultFileBioconfMenuItem.MergeIndex = 6
Me._resultFileBioconfMenuItem.Name = "_resultFileBioconfMenuItem"
Me._resultFileBioconfMenuItem.Size = New System.Drawing.Size(282, 22)
Me._resultFileBioconfMenuItem.Text = "Result File Bioconf values..."
'
'_viewResultFileDipsMenuItem
'
Me._viewResultFileDipsMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._viewResultFileDipsMenuItem.MergeIndex = 7
Me._viewResultFileDipsMenuItem.Name = "_viewResultFileDipsMenuItem"
Me._viewResultFileDipsMenuItem.Size = New System.Drawing.Size(282, 22)
Me._viewResultFileDipsMenuItem.Text = "View Result File Dips..."
'
'_dumpDataMenuItem
'
Me._dumpDataMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._dumpDataMenuItem.MergeIndex = 8
Me._dumpDataMenuItem.Name = "_dumpDataMenuItem"
Me._dumpDataMenuItem.Size = New System.Drawing.Size(282, 22)
Me._dumpDataMenuItem.Text = "View Data From MDL DUMP Command"
'
'_viewCurrentToolResultToolStripMenuItem
'
Me._viewCurrentToolResultToolStripMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
Me._viewCurrentToolResultToolStripMenuItem.MergeIndex = 9
Me._viewCurrentToolResultToolStripMenuItem.Name = "_viewCurrentToolResultToolStripMenuItem"
Me._viewCurrentToolResultToolStripMenuItem.Size = New System.Drawing.Size(282, 22)
Me._viewCurrentToolResultToolStripMenuItem.Text = "View Current Tool Result"
'
'_reportPointListView
'
Me._reportPointListView.ContextMenuStrip = Me._reportPointContextMenu
Me._reportPointListView.Dock = System.Windows.Forms.DockStyle.Fill
Me._reportPointListView.FullRowSelect = True
Me._reportPointListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
Me._reportPointListView.HideSelection = False
Me._reportPointListView.LabelWrap = False
Me._reportPointListView.Location = New System.Drawing.Point(0, 0)
Me._reportPointListView.MultiSelect = False
Me._reportPointListView.Name = "_reportPointListView"
Me._reportPointListView.Size = New System.Drawing.Size(496, 121)
Me._reportPointListView.TabIndex = 4
Me._reportPointListView.UseCompatibleStateImageBehavior = False
Me._reportPointListView.View = System.Windows.Forms.View.Details
'
'_reportPointContextMenu
'
Me._reportPointContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._addReportPointContextMenuItem, Me._editReportPointContextMenuItem, Me._deleteReportPointContextMenuItem})
Me._reportPointContextMenu.Name = "_reportPointContextMenu"
Me._reportPointContextMenu.Size = New System.Drawing.Size(117, 70)
'
'_addReportPointContextMenuItem
'
Me._addReportPointContextMenuItem.MergeIndex = 0
Me._addReportPointContextMenuItem.Name = "_addReportPointContextMenuItem"
Me._addReportPointContextMenuItem.Size = New System.Drawing.Size(116, 22)
Me._addReportPointContextMenuItem.Text = "&Add..."
'
'_editReportPointContextMenuItem
'
Me._editReportPointContextMenuItem.MergeIndex = 1
Me._editReportPointContextMenuItem.Name = "_editReportPointContextMenuItem"
Me._editReportPointContextMenuItem.Size = New System.Drawing.Size(116, 22)
Me._editReportPointContextMenuItem.Text = "&Edit..."
'
'_deleteReportPointContextMenuItem
'
Me._deleteReportPointContextMenuItem.MergeIndex = 2
Me._deleteReportPointContextMenuItem.Name = "_deleteReportPointContextMenuItem"
Me._deleteReportPointContextMenuItem.Size = New System.Drawing.Size(116, 22)
Me._deleteReportPointContextMenuItem.Text = "&Delete..."
'
'_reportPointsPanel
'
Me._reportPointsPanel.Controls.Add(Me._reportPointListView)
Me._reportPointsPanel.Dock = System.Windows.Forms.DockStyle.Left
Me._reportPointsPanel.Location = New System.Drawing.Point(0, 294)
Me._reportPointsPanel.Name = "_reportPointsPanel"
Me._reportPointsPanel.Size = New System.Drawing.Size(496, 121)
Me._reportPointsPanel.TabIndex = 5
'
'_keywordsListView
'
Me._keywordsListView.Dock = System.Windows.Forms.DockStyle.Fill
Me._keywordsListView.FullRowSelect = True
Me._keywordsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
Me._keywordsListView.HideSelection = False
Me._keywordsListView.LabelWrap = False
Me._keywordsListView.Location = New System.Drawing.Point(502, 294)
Me._keywordsListView.MultiSelect = False
Me._keywordsListView.Name = "_keywordsListView"
Me._keywordsListView.Size = New System.Drawing.Size(188, 121)
Me._keywordsListView.TabIndex = 7
Me._keywordsListView.UseCompatibleStateImageBehavior = False
Me._keywordsListView.View = System.Windows.Forms.View.Details
'
'_delayedKeywordUpdateTimer
'
Me._delayedKeywordUpdateTimer.Interval = 500
'
'_delayedReportPointUpdateTimer
'
'
'_delayedCurveUpdateTimer
'
'
'_toolbarEventLogImageList
'
Me._toolbarEventLogImageList.ImageStream = CType(resources.GetObject("_toolbarEventLogImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
Me._toolbarEventLogImageList.TransparentColor = System.Drawing.Color.Lime
Me._toolbarEventLogImageList.Images.SetKeyName(0, "")
'
'_splitter2
'
Me._splitter2.BorderStyle = Solrato.S200.SharedModules.Splitter.SolratoSplitter.Border.None
Me._splitter2.Location = New System.Drawing.Point(496, 294)
Me._splitter2.Name = "_splitter2"
Me._splitter2.Size = New System.Drawing.Size(6, 121)
Me._splitter2.TabIndex = 6
Me._splitter2.TabStop = False
'
'_splitter
'
Me._splitter.BorderStyle = Solrato.S200.SharedModules.Splitter.SolratoSplitter.Border.None
Me._splitter.Dock = System.Windows.Forms.DockStyle.Top
Me._splitter.Location = New System.Drawing.Point(0, 288)
Me._splitter.Name = "_splitter"
Me._splitter.Size = New System.Drawing.Size(690, 6)
Me._splitter.TabIndex = 1
Me._splitter.TabStop = False
'
'SensorgramForm
'
Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
Me.ClientSize = New System.Drawing.Size(690, 415)
Me.Controls.Add(Me._keywordsListView)
Me.Controls.Add(Me._splitter2)
Me.Controls.Add(Me._reportPointsPanel)
Me.Controls.Add(Me._splitter)
Me.Controls.Add(Me._sensorgramPanel)
Me.Controls.Add(Me._mainMenu)
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.MainMenuStrip = Me._mainMenu
Me.Name = "SensorgramForm"
Me.Text = "SensorgramForm"
Me._sensorgramPanel.ResumeLayout(False)
Me._sensorgramPanel.PerformLayout()
Me._toolStrip.ResumeLayout(False)
Me._toolStrip.PerformLayout()
CType(Me._sensorgramBChart, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me._printingBchart, System.ComponentModel.ISupportInitialize).EndInit()
Me._mainMenu.ResumeLayout(False)
Me._mainMenu.PerformLayout()
Me._reportPointContextMenu.ResumeLayout(False)
Me._reportPointsPanel.ResumeLayout(False)
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub

#End Region

End Class
