' Holds the main form's menu items as WithEvents fields, so any handler declared with a Handles
' clause on one of them is bound to whichever ToolStripMenuItem that field currently references.
' Nothing here creates the items, so each field is Nothing until assigned, and events only reach
' handlers after assignment.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assigning a different item to a WithEvents field detaches Handles-bound handlers from the
    ''' old item and attaches them to the new one, while assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents _moreToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _filePopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _runPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _toolsPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _helpPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _windowPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _aboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _exitServiceModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _debugPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _debugViewWizardMethodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A Handles clause naming one of these fields fails to compile unless the field keeps its
    ''' WithEvents modifier.
    ''' </summary>
    Private WithEvents _serviceToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _reloadCommandConfigurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _arrangeWindowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _viewMethodTraceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _openToolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _degasserInformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _manualRunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _evaluationSoftareToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _helpContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _helpIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _chipPropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
