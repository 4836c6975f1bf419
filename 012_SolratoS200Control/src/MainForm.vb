Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Utility
Imports Solrato.S200.Control.ApplicationManagement.Tools
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.InstrumentManagement.VirtualInstruments
Imports Solrato.Math

Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.Windows.Forms.ReportControl

''' <summary>
''' Base form for the application, as it contains the menu, tool bar and holds the 
''' windows that appear on screen.
''' </summary>
Partial Public Class MainForm

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ' Member Variables
    ' Windows menu items

#Region "UI Tool components"
    ' Vacuum menu item
    Friend WithEvents _vacuumUnitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ' Debug menu items
    Friend WithEvents _debugPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _debugThrowExceptionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _debugAutoCreateT1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#End Region ' UI Tool components

    ' application data
    Private WithEvents _runDataManager As RunDataManager
#End Region


#Region "instance variables"
    ' trace form
    Private _traceForm As TraceForm

    ' loaded menu tools 

    ' loaded menu tools.textfields
    ' flag to indicate if the formValidation was disabled
    Private _closeWithoutQuestions As Boolean

    ''' <summary>
    ''' Private, unlike the other separators, so only code inside MainForm can reach it.
    ''' </summary>
    Private WithEvents _fileSeparatorAfterNewMDLMethodToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _afterDynamicallyLoadedSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _serviceSettingsSeparatorToolStripMenuItem As System.Windows.Forms.ToolStripSeparator

    ' Toolstrip panel
    Friend WithEvents _toolStripPanel As System.Windows.Forms.ToolStripPanel

    ' Toolbar and toolbar buttons
    Friend WithEvents _mainToolStrip As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' Friend members like these can be reached from any code in the same assembly, not only
    ''' from this form.
    ''' </summary>
    Friend WithEvents _openToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _saveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _insertChipToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _ejectChipToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _ejectRackTrayToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _referenceLineToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _addReportPointToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _runPublishedToolStripButton As System.Windows.Forms.ToolStripButton

    '  main panel
    Friend WithEvents _mainPanel As System.Windows.Forms.Panel

    ' Start options for creating methods
    Friend WithEvents _startOptionsControl As CreateMethodStartOptionsControl

#Region ""
    ' Toolbar buttons
    Friend WithEvents _homeToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _manualRunToolstripButton As System.Windows.Forms.ToolStripButton

    ' Menu items
    Friend WithEvents ToggleMainPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#End Region ' instance members

    ' Special toolstrip events raised by the reference line button in the toolbar
    Public Event ReferenceLineToolbarButton_Click As ReferenceLineToolbarButton_ClickEventHandler
    ''' <summary>
    ''' Raising either event when nothing is subscribed does nothing, so no null check is needed
    ''' before RaiseEvent. Subscribers must match the declared delegate signature.
    ''' </summary>
    Public Event AddReportPointToolbarButton_Click As AddReportPointToolbarButton_ClickEventHandler

    ' instance managers for the hardware

    ' wizards for exclusive access such as Calibration, Start up, Setup and Miscellaneous
    Private _useTools As WizardCollection

    ' the static information about the wizard that should be run at startup (form load)
    Private _startWizard As WizardDefinition

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Toolbar items that take their image by ImageIndex depend on the order of images in this
    ''' list.
    ''' </summary>
    Friend WithEvents _toolBarImageList As System.Windows.Forms.ImageList
    Friend WithEvents _statusBar As S200StatusBar
    Friend WithEvents _debugEnableOfflineWizardRunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _dynamicallyLoadedToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly. It only ticks while Enabled is True and the message loop is running.
    ''' </summary>
    Friend WithEvents _exitSoftwareTimer As System.Windows.Forms.Timer
    Friend WithEvents _wizardControlPanel As System.Windows.Forms.Panel
    Friend WithEvents _mainMenu As System.Windows.Forms.MenuStrip

    ' Options menu items


    ' File Menu Items

#Region ""

    Friend WithEvents _servicePopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _stopRunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _autoExportReportPointTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _serviceRemindersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region
#End Region
End Class
