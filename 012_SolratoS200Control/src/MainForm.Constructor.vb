' Builds and wires up the main window as it starts. It stores the form in the shared [Global]
' field, shows the splash screen, sets the icon and registers the form with the dialog box
' manager. It then initializes the application manager with the shared control software services
' and refreshes the user interface state. Next it sets the title and adds a status bar docked at
' the bottom. Dispose releases the designer component container, and the fields declare the
' WithEvents menu items and the collections for loaded menu tools.
Imports Solrato.Data
Imports Solrato.S200.SharedModules
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.Control.My.Resources
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

Partial Public Class MainForm
    Inherits Form

#Region "Members"

    ''' <summary>
    ''' List of recently opened methods
    ''' </summary>
    ''' <remarks></remarks>
    Private _recentFileList As RecentFileList = New RecentFileList("Solrato S200 Control Software", 8)

    'For print preview control
    Private WithEvents _reportManager As MyReportManager = New MyReportManager([Global].RemoveEndingPathSlash(InstrumentManager.Instance.PathToSystem))

#End Region

#Region "Events"
#Region "Public"
#End Region
#End Region

#Region "constructor"
    ''' <summary>
    ''' Constructor. Init components and set application titles.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' The form is stored in the shared field before the splash screen and the application
        ' manager run, so it is already published when those calls are made.
        [Global].mainForm_gb = Me
        AboutDialogBox.ShowSplashScreen(Me)

        Me.Icon = My.Resources.ImageResource.controlProduct_256x256

        ' The form is registered with the dialog box manager singleton before application
        ' initialization, which is the point where dialogs could first be requested.
        Windows.Forms.DialogBoxManager.Instance.MainForm = Me

        ' Initialize must run before ApplicationManager.MethodBuilder is read on the next line.
        ApplicationManager.Initialize([Global].controlSoftwareServices_gb)
        Dim methodBuilder As IMethodBuilder = ApplicationManager.MethodBuilder

        ' The splash screen is not closed here; it closes on its own once it loses focus.
        AboutDialogBox.CloseWhenFocusIsLost()

        ' The user interface is refreshed through the StateManager singleton before the title is
        ' set and the status bar is added.
        StateManager.Instance.UpdateUserInterface()
        Me.Text = "Solrato S200 Control Software"

        'statusbar
        Me.SuspendLayout()
        ' The status bar is built in code rather than by the designer. The surrounding
        ' SuspendLayout and ResumeLayout(False) calls batch these changes, and ResumeLayout(False)
        ' skips an immediate layout pass.
        Me._statusBar = New S200StatusBar
        Me._statusBar.Location = New System.Drawing.Point(0, 417)
        Me._statusBar.Name = "_statusBar"
        ' Docking to the bottom makes the form position the bar itself, so the fixed location set
        ' above does not hold once layout runs.
        Me._statusBar.Dock = DockStyle.Bottom
        Me._statusBar.TabIndex = 3
        Me.Controls.Add(Me._statusBar)
        Me.ResumeLayout(False)


        [Global].mainForm_gb = Me
        ' Display the splash screen.
        AboutDialogBox.ShowSplashScreen(Me)
        ' The main panel is made visible only at the end of construction.
        Me._mainPanel.Visible = True

    End Sub
#End Region

#Region "destructor"

    ''' <summary>
    ''' Dispose all components that needs disposal.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer container is disposed only on an explicit dispose and only if it exists;
        ' the base Dispose is called in every case.
        If disposing AndAlso Not components Is Nothing Then

            components.Dispose()

        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Component Designer generated code"
    ''' <summary>
    ''' WithEvents lets Handles clauses bind these menu items to their event handlers.
    ''' </summary>
    Private WithEvents _rackIlluminationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _printToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _runPublishedProcedureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _runTemplateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _publishedProceduresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _preferencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem


    Private WithEvents _fileNewMethodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents _viewPopupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _gcCollectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _openToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _newMDLMethodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _exitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Eight recent-file items, matching the capacity of 8 given to the recent file list.
    ''' </summary>
    Private WithEvents _recentFile1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _recentFile8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _standbyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _stopStandbyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _ejectRackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _insertChipToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _ejectChipToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _setTemperatureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region
#Region "Members"
    ''' <summary>
    ''' The Hashtable and ArrayList are created empty when the form is constructed, so they are
    ''' never Nothing.
    ''' </summary>
    Private _loadedMenuTools As Hashtable = New Hashtable
    Private _loadedMenuToolsSortedArray As ArrayList = New ArrayList
#End Region
End Class
