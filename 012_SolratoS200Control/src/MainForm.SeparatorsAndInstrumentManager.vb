' Declares the main form's menu separator and window-layout item fields, and binds the form to the
' shared InstrumentManager instance so its events reach this form's Handles clauses.
' UpdateUserInterface sets several of these separators' visibility from GxP mode, service level
' and method state.
Imports Solrato.S200.Control.InstrumentManagement

Partial Public Class MainForm
    Inherits Form

#Region " Controls... "

    ''' <summary>
    ''' Shown only outside GxP user mode, and only when a method builder or any wizard exists.
    ''' </summary>
    Private WithEvents _fileSeparatorAfterNewWizardToolStripMenuItem As ToolStripSeparator
    Private WithEvents _fileSeparatorBeforePrintToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Visible only in GxP user mode with at least User access.
    ''' </summary>
    Private WithEvents _fileSeparatorBeforePublishedProcedures As ToolStripSeparator
    Private WithEvents _fileSeparatorBeforeRecentFileToolStripMenuItem As ToolStripSeparator
    Private WithEvents _fileSeparatorBeforeExitToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Hidden in GxP user mode, like the manual run item.
    ''' </summary>
    Private WithEvents _manualRunSeparatorToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Visible when the GxP package is installed but the user is not in GxP user mode.
    ''' </summary>
    Private WithEvents _runSeparatorBeforePublishedProcedureToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Shown only while the method state is above IDLE, together with the Stop item.
    ''' </summary>
    Private WithEvents _stopRunSeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _afterEvaluationSoftwareMenuSeparatorItem As ToolStripSeparator
    Private WithEvents _toolsStandbySeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _toolsEjectRackSeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _toolsChipSeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _toolsTemperatureSeparatorToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Follows the same visibility rule as the Preferences item.
    ''' </summary>
    Private WithEvents _toolsSeparatorAfterPreferencesToolStripMenuItem As ToolStripSeparator
    Private WithEvents _beforeAboutSeparatorToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Shown from Service level upward.
    ''' </summary>
    Private WithEvents _traceSeparatorToolStripMenuItem As ToolStripSeparator
    ''' <summary>
    ''' Shown from Internal level, or whenever a debugger is attached.
    ''' </summary>
    Private WithEvents _serviceLevel4SeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _exitServiceModeSeparatorToolStripMenuItem As ToolStripSeparator
    Private WithEvents _tileHorizontallyToolStripMenuItem As ToolStripMenuItem
    Private WithEvents _tileVerticallyToolStripMenuItem As ToolStripMenuItem
    Private WithEvents _cascadeToolStripMenuItem As ToolStripMenuItem

#End Region

#Region " InstrumentManager... "

    ''' <summary>
    ''' WithEvents binds any Handles clauses to whichever InstrumentManager this field holds.
    ''' Assigning a new instance moves those handlers to it, and setting it to Nothing stops
    ''' them, so connection and state events follow the field, not the object.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager = InstrumentManager.Instance

#End Region

#Region " Home button... "

#End Region

End Class
