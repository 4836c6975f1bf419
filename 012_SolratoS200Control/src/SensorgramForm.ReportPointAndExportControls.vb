' Declares the report point, export, printing and delayed update controls that the form's other
' partial parts use, and holds no logic itself. Each field is WithEvents, so any handler with a
' Handles clause on that field is attached whenever the field is assigned.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Framework
Imports Syncfusion.Grid.Windows
Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.S200.PublishedProceduresManagement
Imports log4net
Imports Solrato.Data.DataManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Threading

Partial Public Class SensorgramForm

    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Edit and delete report point actions each have two fields, one here in the menu and one in
    ''' the context menu, so each field's events are wired on their own.
    ''' </summary>
    Private WithEvents _editReportPointMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _deleteReportPointMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _reportPointsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _reportPointContextMenu As System.Windows.Forms.ContextMenuStrip
    Private WithEvents _addReportPointContextMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _editReportPointContextMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _deleteReportPointContextMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _exportMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _exportReportPointTableMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _printingBchart As AxBchartLib.AxBchart
    Private WithEvents _wizardResultsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _exportToExcelMenuItem As System.Windows.Forms.ToolStripMenuItem

    ' Used to update annotation text and such, only after user stops typing for a bit.
    ' This is to cut down on the flicker an intermediate repaint would cause.
    Private WithEvents _exportToXMLMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' As a Windows Forms timer, its Tick is raised on the UI thread, so a handler can update form
    ''' controls directly without marshalling.
    ''' </summary>
    Private WithEvents _delayedCurveUpdateTimer As System.Windows.Forms.Timer

End Class
