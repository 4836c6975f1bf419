' Sets up the sensorgram window. The shared constructor runs once per class and fills class-wide
' tables: the report point parameter names, read from the string table, and the keyword lists used
' to exclude or rename keywords. The instance constructor sets per-window defaults and builds the
' designer controls. It then adds a virtual axis to both the on-screen chart and the printing
' chart, attaches a reference line, and sets up the event-log toolbar image. Dispose releases the
' designer components before the base form.
Imports System.Collections.Specialized
Imports System.Text
Imports Solrato.SolratoSystem
Imports Solrato.Data
Imports Solrato.S200.Control.AssayBufferConfiguration
Imports Solrato.S200.Control.AuditTrail
Imports Solrato.S200.Control.Data
Imports Solrato.S200.Control.DocumentManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.Methods
Imports Solrato.S200.Control.Notebook
Imports Solrato.S200.Control.Properties
Imports Solrato.S200.Control.Sac
Imports Solrato.S200.Control.StateMachine
Imports Solrato.S200.Control.UI
Imports Solrato.S200.Control.UserManagement
Imports Solrato.S200.Control.Wizards
Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.SharedModules.CeReportGenerator
Imports Solrato.S200.SharedModules.Common.Constants
Imports Solrato.S200.SharedModules.Format
Imports Solrato.S200.SharedModules.SharedLog
Imports Syncfusion.Windows.Forms.Tools
Imports System.Drawing.Printing

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are declared WithEvents so that Handles clauses elsewhere in the class can bind to
    ''' their events.
    ''' </summary>
    Private WithEvents _mainMenu As System.Windows.Forms.MenuStrip
    Private WithEvents _eventLogMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _notebookMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _auditTrailMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _editPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _addReportPointMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _filePropertiesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _reportPointListView As System.Windows.Forms.ListView
    Private WithEvents _reportPointsPanel As System.Windows.Forms.Panel
    Private WithEvents _splitter2 As Solrato.S200.SharedModules.Splitter.SolratoSplitter
    Private WithEvents _keywordsListView As System.Windows.Forms.ListView
    Private WithEvents _sensorgramBChart As AxBchartLib.AxBchart
    Private WithEvents _splitter As Solrato.S200.SharedModules.Splitter.SolratoSplitter
    Private WithEvents _filePopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _saveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _saveAsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _closeMenuItem As System.Windows.Forms.ToolStripMenuItem

    Shared Sub New()
        ' The order here fixes the index order of _reportPointNames_st, because the loop below
        ' fills names by the same position.
        _reportPointNameResourceIds_st = New StringTable.StringResourceId() {StringTable.StringResourceId.ReportPointParameterFc, StringTable.StringResourceId.ReportPointParameterTime, StringTable.StringResourceId.ReportPointParameterWindow, StringTable.StringResourceId.ReportPointParameterAbsResp, StringTable.StringResourceId.ReportPointParameterSd, StringTable.StringResourceId.ReportPointParameterLRSd, StringTable.StringResourceId.ReportPointParameterSlope, StringTable.StringResourceId.ReportPointParameterRelResp, StringTable.StringResourceId.ReportPointParameterBaseline, StringTable.StringResourceId.ReportPointParameterId}
        _excludedKeywords = New StringCollection()
        _renamedKeywords = New StringDictionary()
        _overlayMode_st = SensorgramOverlayMode.ShowAllCurves
        ' A VB array bound is the last index, so GetUpperBound(0) gives exactly one name slot per
        ' resource id, ten in all.
        _reportPointNames_st = New String(_reportPointNameResourceIds_st.GetUpperBound(0)) {}

        Dim index As Integer = 0
        For Each resourceId As StringTable.StringResourceId In _reportPointNameResourceIds_st
            _reportPointNames_st(index) = StringTable.GetString(resourceId)
            index += 1
        Next

        _excludedKeywords = New StringCollection()
        _renamedKeywords = New StringDictionary()
        ' StringDictionary keys are case-insensitive, so the lookup key "ID" matches any casing;
        ' adding the same key again would throw, but this block runs only once.
        _excludedKeywords.Add("Aprog")
        _excludedKeywords.Add("DiodeRow")
        _excludedKeywords.Add("Quality")
        _excludedKeywords.Add("Min")
        _excludedKeywords.Add("Max")
        _renamedKeywords.Add("ID", "Report Point")
    End Sub

    Public Sub New()
        ' The defaults are assigned before InitializeComponent so that any handler raised while
        ' the designer sets properties reads them rather than zero or Nothing.
        _graphHeightPercent = 0.7F
        _reportPointTableWidthPercent = 0.7F
        _sizeInitializationPending = True
        _sensorgramArray = New ArrayList()
        _eventMarkerCurveId = -1
        _eventLabels = New ArrayList()
        _createdByMethodOrTemplate = CreatedFromMethodOrTemplate.Unknown
        _windowIdDuringRun = -1

        InitializeComponent()

        ' Creating the virtual axis can return a negative id; the scale is applied only for a
        ' non-negative id, and the field keeps the negative value otherwise.
        _eventMarkerVirtualScaleId = BChart5.cAxisCreateVirtual(_sensorgramBChart.lChart)
        If _eventMarkerVirtualScaleId >= 0 Then
            ' The bounds 0.0 and 100.0 give event markers a fixed scale, separate from the data
            ' axes.
            BChart5.cAxisSetScale(_sensorgramBChart.lChart, _eventMarkerVirtualScaleId, 0.0, 100.0, 10.0, 10.0, 0)
        End If
        ' The printing chart gets its own virtual axis with the same scale, so printed event
        ' markers sit like the on-screen ones.
        _printingEventMarkerVirtualScaleId = BChart5.cAxisCreateVirtual(_printingBchart.lChart)
        If _printingEventMarkerVirtualScaleId >= 0 Then
            BChart5.cAxisSetScale(_printingBchart.lChart, _printingEventMarkerVirtualScaleId, 0.0, 100.0, 10.0, 10.0, 0)
        End If
        ' This must follow InitializeComponent, because it needs the chart control that
        ' InitializeComponent creates.
        _referenceLine = New ReferenceLine(Me, _sensorgramBChart)
        _overlayMode = _overlayMode_st
        ' Pixels of pure green (0, 255, 0) in the toolbar images are drawn as transparent.
        _toolbarEventLogImageList.TransparentColor = Color.FromArgb(0, 255, 0)
        _toolStrip.ImageList = _toolbarEventLogImageList
        ' Image 0 in the list is the icon shown on the event-log button.
        _eventLogToolStripButton.ImageIndex = 0
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer's components container exists only when the designer created components, so
        ' it is disposed only during an explicit dispose and only when present.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
