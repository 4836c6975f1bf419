<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateMethodStartOptionsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._mainTabControl = New Syncfusion.Windows.Forms.Tools.TabControlAdv()
        Me._createMethodTabPage = New Syncfusion.Windows.Forms.Tools.TabPageAdv()
        Me._selectTemplateDialogBoxControl = New Solrato.S200.Control.selectTemplateDialogBoxControl()
        Me._prepareSystemTabPage = New Syncfusion.Windows.Forms.Tools.TabPageAdv()
        Me.TestAndServiceToolsGroupBox = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me._flowSystemWashButton = New Solrato.S200.Control.ToolsButton()
        Me._softwareProblemReportButton = New Solrato.S200.Control.ToolsButton()
        Me._systemCheckButton = New Solrato.S200.Control.ToolsButton()
        Me.MainToolsGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSystemSetupTools = New System.Windows.Forms.Label()
        Me._systemToolsPanel = New System.Windows.Forms.Panel()
        Me._shutdownButton = New Solrato.S200.Control.ToolsButton()
        Me._stopStandbyButton = New Solrato.S200.Control.ToolsButton()
        Me._standbyButton = New Solrato.S200.Control.ToolsButton()
        Me._maintenanceToolsPanel = New System.Windows.Forms.Panel()
        Me._desorbButton = New Solrato.S200.Control.ToolsButton()
        Me._desorbAndSanitizeButton = New Solrato.S200.Control.ToolsButton()
        Me._emptyBufferTubingButton = New Solrato.S200.Control.ToolsButton()
        Me._superCleanButton = New Solrato.S200.Control.ToolsButton()
        Me._washBufferTubingButton = New Solrato.S200.Control.ToolsButton()
        Me._systemSetUpPanel = New System.Windows.Forms.Panel()
        Me._insertChipButton = New Solrato.S200.Control.ToolsButton()
        Me._rackIlluminationOffButton = New Solrato.S200.Control.ToolsButton()
        Me._multiPrimeButton = New Solrato.S200.Control.ToolsButton()
        Me._primeButton = New Solrato.S200.Control.ToolsButton()
        Me._normalizeButton = New Solrato.S200.Control.ToolsButton()
        Me._setTemperatureButton = New Solrato.S200.Control.ToolsButton()
        Me._rackIlluminationOnButton = New Solrato.S200.Control.ToolsButton()
        Me._ejectRackButton = New Solrato.S200.Control.ToolsButton()
        Me._ejectChipButton = New Solrato.S200.Control.ToolsButton()
        CType(Me._mainTabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._mainTabControl.SuspendLayout()
        Me._createMethodTabPage.SuspendLayout()
        Me._prepareSystemTabPage.SuspendLayout()
        Me.TestAndServiceToolsGroupBox.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.MainToolsGroupBox.SuspendLayout()
        Me._systemToolsPanel.SuspendLayout()
        Me._maintenanceToolsPanel.SuspendLayout()
        Me._systemSetUpPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_mainTabControl
        '
        Me._mainTabControl.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me._mainTabControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._mainTabControl.Controls.Add(Me._createMethodTabPage)
        Me._mainTabControl.Controls.Add(Me._prepareSystemTabPage)
        Me._mainTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mainTabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!)
        Me._mainTabControl.Location = New System.Drawing.Point(0, 0)
        Me._mainTabControl.Name = "_mainTabControl"
        Me._mainTabControl.Size = New System.Drawing.Size(1323, 859)
        Me._mainTabControl.TabIndex = 0
        Me._mainTabControl.TabStyle = GetType(Syncfusion.Windows.Forms.Tools.TabRenderer2D)
        '
        '_createMethodTabPage
        '
        Me._createMethodTabPage.Controls.Add(Me._selectTemplateDialogBoxControl)
        Me._createMethodTabPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._createMethodTabPage.Location = New System.Drawing.Point(0, 24)
        Me._createMethodTabPage.Name = "_createMethodTabPage"
        Me._createMethodTabPage.Size = New System.Drawing.Size(1323, 835)
        Me._createMethodTabPage.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._createMethodTabPage.TabIndex = 102
        Me._createMethodTabPage.Text = "Templates"
        Me._createMethodTabPage.ThemesEnabled = False
        '
        '_selectTemplateDialogBoxControl
        '
        Me._selectTemplateDialogBoxControl._currentWizard = Nothing
        Me._selectTemplateDialogBoxControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!)
        Me._selectTemplateDialogBoxControl.Location = New System.Drawing.Point(3, 3)
        Me._selectTemplateDialogBoxControl.Name = "_selectTemplateDialogBoxControl"
        Me._selectTemplateDialogBoxControl.RootPath = "C:\BIA Users"
        Me._selectTemplateDialogBoxControl.Size = New System.Drawing.Size(1281, 702)
        Me._selectTemplateDialogBoxControl.TabIndex = 103
        '
        '_prepareSystemTabPage
        '
        Me._prepareSystemTabPage.Controls.Add(Me.TestAndServiceToolsGroupBox)
        Me._prepareSystemTabPage.Controls.Add(Me.MainToolsGroupBox)
        Me._prepareSystemTabPage.Location = New System.Drawing.Point(0, 24)
        Me._prepareSystemTabPage.Name = "_prepareSystemTabPage"
        Me._prepareSystemTabPage.Size = New System.Drawing.Size(1323, 835)
        Me._prepareSystemTabPage.TabIndex = 1
        Me._prepareSystemTabPage.Text = "Tools"
        Me._prepareSystemTabPage.ThemesEnabled = False
        '
        'TestAndServiceToolsGroupBox
        '
        Me.TestAndServiceToolsGroupBox.Controls.Add(Me.Panel2)
        Me.TestAndServiceToolsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TestAndServiceToolsGroupBox.Location = New System.Drawing.Point(856, 16)
        Me.TestAndServiceToolsGroupBox.Name = "TestAndServiceToolsGroupBox"
        Me.TestAndServiceToolsGroupBox.Size = New System.Drawing.Size(272, 674)
        Me.TestAndServiceToolsGroupBox.TabIndex = 1
        Me.TestAndServiceToolsGroupBox.TabStop = False
        Me.TestAndServiceToolsGroupBox.Text = "Test and Service Tools"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._flowSystemWashButton)
        Me.Panel2.Controls.Add(Me._softwareProblemReportButton)
        Me.Panel2.Controls.Add(Me._systemCheckButton)
        Me.Panel2.Location = New System.Drawing.Point(23, 62)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(228, 589)
        Me.Panel2.TabIndex = 3
        '
        '_flowSystemWashButton
        '
        Me._flowSystemWashButton.Image = My.Resources.ImageResource.Gear_icon
        Me._flowSystemWashButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._flowSystemWashButton.Location = New System.Drawing.Point(4, 125)
        Me._flowSystemWashButton.Name = "_flowSystemWashButton"
        Me._flowSystemWashButton.Size = New System.Drawing.Size(189, 30)
        Me._flowSystemWashButton.TabIndex = 2
        Me._flowSystemWashButton.Tag = "Unclogg"
        Me._flowSystemWashButton.Text = "Flow System Wash"
        Me._flowSystemWashButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._flowSystemWashButton.UseVisualStyleBackColor = False
        '
        '_softwareProblemReportButton
        '
        Me._softwareProblemReportButton.Image = My.Resources.ImageResource.Gear_icon
        Me._softwareProblemReportButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._softwareProblemReportButton.Location = New System.Drawing.Point(3, 68)
        Me._softwareProblemReportButton.Name = "_softwareProblemReportButton"
        Me._softwareProblemReportButton.Size = New System.Drawing.Size(190, 30)
        Me._softwareProblemReportButton.TabIndex = 1
        Me._softwareProblemReportButton.Tag = "BProblem"
        Me._softwareProblemReportButton.Text = "Software Problem Report"
        Me._softwareProblemReportButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._softwareProblemReportButton.UseVisualStyleBackColor = False
        '
        '_systemCheckButton
        '
        Me._systemCheckButton.Image = My.Resources.ImageResource.Gear_icon
        Me._systemCheckButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._systemCheckButton.Location = New System.Drawing.Point(4, 13)
        Me._systemCheckButton.Name = "_systemCheckButton"
        Me._systemCheckButton.Size = New System.Drawing.Size(190, 30)
        Me._systemCheckButton.TabIndex = 0
        Me._systemCheckButton.Tag = "SysChk"
        Me._systemCheckButton.Text = "System Check"
        Me._systemCheckButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._systemCheckButton.UseVisualStyleBackColor = False
        '
        'MainToolsGroupBox
        '
        Me.MainToolsGroupBox.Controls.Add(Me.Label2)
        Me.MainToolsGroupBox.Controls.Add(Me.Label1)
        Me.MainToolsGroupBox.Controls.Add(Me.lblSystemSetupTools)
        Me.MainToolsGroupBox.Controls.Add(Me._systemToolsPanel)
        Me.MainToolsGroupBox.Controls.Add(Me._maintenanceToolsPanel)
        Me.MainToolsGroupBox.Controls.Add(Me._systemSetUpPanel)
        Me.MainToolsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainToolsGroupBox.Location = New System.Drawing.Point(19, 16)
        Me.MainToolsGroupBox.Name = "MainToolsGroupBox"
        Me.MainToolsGroupBox.Size = New System.Drawing.Size(831, 674)
        Me.MainToolsGroupBox.TabIndex = 0
        Me.MainToolsGroupBox.TabStop = False
        Me.MainToolsGroupBox.Text = "Main Tools"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(579, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Maintenance Tools"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(294, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "System Tools"
        '
        'lblSystemSetupTools
        '
        Me.lblSystemSetupTools.AutoSize = True
        Me.lblSystemSetupTools.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSystemSetupTools.Location = New System.Drawing.Point(9, 40)
        Me.lblSystemSetupTools.Name = "lblSystemSetupTools"
        Me.lblSystemSetupTools.Size = New System.Drawing.Size(133, 15)
        Me.lblSystemSetupTools.TabIndex = 2
        Me.lblSystemSetupTools.Text = "System Setup Tools"
        '
        '_systemToolsPanel
        '
        Me._systemToolsPanel.Controls.Add(Me._shutdownButton)
        Me._systemToolsPanel.Controls.Add(Me._stopStandbyButton)
        Me._systemToolsPanel.Controls.Add(Me._standbyButton)
        Me._systemToolsPanel.Location = New System.Drawing.Point(294, 62)
        Me._systemToolsPanel.Name = "_systemToolsPanel"
        Me._systemToolsPanel.Size = New System.Drawing.Size(229, 589)
        Me._systemToolsPanel.TabIndex = 1
        '
        '_shutdownButton
        '
        Me._shutdownButton.Image = My.Resources.ImageResource.Gear_icon
        Me._shutdownButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._shutdownButton.Location = New System.Drawing.Point(3, 125)
        Me._shutdownButton.Name = "_shutdownButton"
        Me._shutdownButton.Size = New System.Drawing.Size(169, 31)
        Me._shutdownButton.TabIndex = 2
        Me._shutdownButton.Tag = "Sh&utdown..."
        Me._shutdownButton.Text = "Shutdown"
        Me._shutdownButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._shutdownButton.UseVisualStyleBackColor = False
        '
        '_stopStandbyButton
        '
        Me._stopStandbyButton.Image = My.Resources.ImageResource.Gear_icon
        Me._stopStandbyButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._stopStandbyButton.Location = New System.Drawing.Point(3, 68)
        Me._stopStandbyButton.Name = "_stopStandbyButton"
        Me._stopStandbyButton.Size = New System.Drawing.Size(169, 31)
        Me._stopStandbyButton.TabIndex = 1
        Me._stopStandbyButton.Text = "Stop Standby"
        Me._stopStandbyButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._stopStandbyButton.UseVisualStyleBackColor = False
        '
        '_standbyButton
        '
        Me._standbyButton.Image = My.Resources.ImageResource.Gear_icon
        Me._standbyButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._standbyButton.Location = New System.Drawing.Point(3, 13)
        Me._standbyButton.Name = "_standbyButton"
        Me._standbyButton.Size = New System.Drawing.Size(169, 31)
        Me._standbyButton.TabIndex = 0
        Me._standbyButton.Text = "Standby"
        Me._standbyButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._standbyButton.UseVisualStyleBackColor = False
        '
        '_maintenanceToolsPanel
        '
        Me._maintenanceToolsPanel.Controls.Add(Me._desorbButton)
        Me._maintenanceToolsPanel.Controls.Add(Me._desorbAndSanitizeButton)
        Me._maintenanceToolsPanel.Controls.Add(Me._emptyBufferTubingButton)
        Me._maintenanceToolsPanel.Controls.Add(Me._superCleanButton)
        Me._maintenanceToolsPanel.Controls.Add(Me._washBufferTubingButton)
        Me._maintenanceToolsPanel.Location = New System.Drawing.Point(579, 62)
        Me._maintenanceToolsPanel.Name = "_maintenanceToolsPanel"
        Me._maintenanceToolsPanel.Size = New System.Drawing.Size(228, 589)
        Me._maintenanceToolsPanel.TabIndex = 2
        '
        '_desorbButton
        '
        Me._desorbButton.Image = My.Resources.ImageResource.Gear_icon
        Me._desorbButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._desorbButton.Location = New System.Drawing.Point(3, 13)
        Me._desorbButton.Name = "_desorbButton"
        Me._desorbButton.Size = New System.Drawing.Size(169, 31)
        Me._desorbButton.TabIndex = 0
        Me._desorbButton.Tag = "Desorb"
        Me._desorbButton.Text = "Desorb "
        Me._desorbButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._desorbButton.UseVisualStyleBackColor = False
        '
        '_desorbAndSanitizeButton
        '
        Me._desorbAndSanitizeButton.Image = My.Resources.ImageResource.Gear_icon
        Me._desorbAndSanitizeButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._desorbAndSanitizeButton.Location = New System.Drawing.Point(3, 68)
        Me._desorbAndSanitizeButton.Name = "_desorbAndSanitizeButton"
        Me._desorbAndSanitizeButton.Size = New System.Drawing.Size(169, 31)
        Me._desorbAndSanitizeButton.TabIndex = 1
        Me._desorbAndSanitizeButton.Tag = "Sanitize"
        Me._desorbAndSanitizeButton.Text = "Desorb and Sanitize"
        Me._desorbAndSanitizeButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._desorbAndSanitizeButton.UseVisualStyleBackColor = False
        '
        '_emptyBufferTubingButton
        '
        Me._emptyBufferTubingButton.Image = My.Resources.ImageResource.Gear_icon
        Me._emptyBufferTubingButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._emptyBufferTubingButton.Location = New System.Drawing.Point(3, 125)
        Me._emptyBufferTubingButton.Name = "_emptyBufferTubingButton"
        Me._emptyBufferTubingButton.Size = New System.Drawing.Size(169, 31)
        Me._emptyBufferTubingButton.TabIndex = 2
        Me._emptyBufferTubingButton.Tag = "BufSelWash"
        Me._emptyBufferTubingButton.Text = "Empty Buffer Tubing"
        Me._emptyBufferTubingButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._emptyBufferTubingButton.UseVisualStyleBackColor = False
        '
        '_superCleanButton
        '
        Me._superCleanButton.Image = My.Resources.ImageResource.Gear_icon
        Me._superCleanButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._superCleanButton.Location = New System.Drawing.Point(3, 239)
        Me._superCleanButton.Name = "_superCleanButton"
        Me._superCleanButton.Size = New System.Drawing.Size(169, 31)
        Me._superCleanButton.TabIndex = 4
        Me._superCleanButton.Tag = "Super"
        Me._superCleanButton.Text = "Superclean"
        Me._superCleanButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._superCleanButton.UseVisualStyleBackColor = False
        '
        '_washBufferTubingButton
        '
        Me._washBufferTubingButton.Image = My.Resources.ImageResource.Gear_icon
        Me._washBufferTubingButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._washBufferTubingButton.Location = New System.Drawing.Point(3, 182)
        Me._washBufferTubingButton.Name = "_washBufferTubingButton"
        Me._washBufferTubingButton.Size = New System.Drawing.Size(169, 31)
        Me._washBufferTubingButton.TabIndex = 3
        Me._washBufferTubingButton.Tag = "BufTubWa"
        Me._washBufferTubingButton.Text = "Wash Buffer Tubing"
        Me._washBufferTubingButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._washBufferTubingButton.UseVisualStyleBackColor = False
        '
        '_systemSetUpPanel
        '
        Me._systemSetUpPanel.BackColor = System.Drawing.SystemColors.Control
        Me._systemSetUpPanel.Controls.Add(Me._insertChipButton)
        Me._systemSetUpPanel.Controls.Add(Me._rackIlluminationOffButton)
        Me._systemSetUpPanel.Controls.Add(Me._multiPrimeButton)
        Me._systemSetUpPanel.Controls.Add(Me._primeButton)
        Me._systemSetUpPanel.Controls.Add(Me._normalizeButton)
        Me._systemSetUpPanel.Controls.Add(Me._setTemperatureButton)
        Me._systemSetUpPanel.Controls.Add(Me._rackIlluminationOnButton)
        Me._systemSetUpPanel.Controls.Add(Me._ejectRackButton)
        Me._systemSetUpPanel.Controls.Add(Me._ejectChipButton)
        Me._systemSetUpPanel.Location = New System.Drawing.Point(12, 62)
        Me._systemSetUpPanel.Name = "_systemSetUpPanel"
        Me._systemSetUpPanel.Size = New System.Drawing.Size(226, 589)
        Me._systemSetUpPanel.TabIndex = 0
        '
        '_insertChipButton
        '
        Me._insertChipButton.Image = My.Resources.ImageResource.Gear_icon
        Me._insertChipButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._insertChipButton.Location = New System.Drawing.Point(3, 68)
        Me._insertChipButton.Name = "_insertChipButton"
        Me._insertChipButton.Size = New System.Drawing.Size(188, 30)
        Me._insertChipButton.TabIndex = 1
        Me._insertChipButton.Text = "Insert Chip"
        Me._insertChipButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._insertChipButton.UseVisualStyleBackColor = False
        '
        '_rackIlluminationOffButton
        '
        Me._rackIlluminationOffButton.Image = My.Resources.ImageResource.Gear_icon
        Me._rackIlluminationOffButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._rackIlluminationOffButton.Location = New System.Drawing.Point(3, 412)
        Me._rackIlluminationOffButton.Name = "_rackIlluminationOffButton"
        Me._rackIlluminationOffButton.Size = New System.Drawing.Size(188, 31)
        Me._rackIlluminationOffButton.TabIndex = 7
        Me._rackIlluminationOffButton.Text = "Rack Illumination Off"
        Me._rackIlluminationOffButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._rackIlluminationOffButton.UseVisualStyleBackColor = False
        '
        '_multiPrimeButton
        '
        Me._multiPrimeButton.Image = My.Resources.ImageResource.Gear_icon
        Me._multiPrimeButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._multiPrimeButton.Location = New System.Drawing.Point(3, 182)
        Me._multiPrimeButton.Name = "_multiPrimeButton"
        Me._multiPrimeButton.Size = New System.Drawing.Size(188, 31)
        Me._multiPrimeButton.TabIndex = 3
        Me._multiPrimeButton.Tag = "MultPrim"
        Me._multiPrimeButton.Text = "MultiPrime"
        Me._multiPrimeButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._multiPrimeButton.UseVisualStyleBackColor = False
        '
        '_primeButton
        '
        Me._primeButton.Image = My.Resources.ImageResource.Gear_icon
        Me._primeButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._primeButton.Location = New System.Drawing.Point(3, 125)
        Me._primeButton.Name = "_primeButton"
        Me._primeButton.Size = New System.Drawing.Size(188, 31)
        Me._primeButton.TabIndex = 2
        Me._primeButton.Tag = "&Prime..."
        Me._primeButton.Text = "Prime"
        Me._primeButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._primeButton.UseVisualStyleBackColor = False
        '
        '_normalizeButton
        '
        Me._normalizeButton.Image = My.Resources.ImageResource.Gear_icon
        Me._normalizeButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._normalizeButton.Location = New System.Drawing.Point(3, 239)
        Me._normalizeButton.Name = "_normalizeButton"
        Me._normalizeButton.Size = New System.Drawing.Size(188, 31)
        Me._normalizeButton.TabIndex = 4
        Me._normalizeButton.Tag = "NORM"
        Me._normalizeButton.Text = "Normalize"
        Me._normalizeButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._normalizeButton.UseVisualStyleBackColor = False
        '
        '_setTemperatureButton
        '
        Me._setTemperatureButton.Image = My.Resources.ImageResource.Temperature
        Me._setTemperatureButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._setTemperatureButton.Location = New System.Drawing.Point(3, 470)
        Me._setTemperatureButton.Name = "_setTemperatureButton"
        Me._setTemperatureButton.Size = New System.Drawing.Size(188, 31)
        Me._setTemperatureButton.TabIndex = 8
        Me._setTemperatureButton.Text = "Set Temperature"
        Me._setTemperatureButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._setTemperatureButton.UseVisualStyleBackColor = False
        '
        '_rackIlluminationOnButton
        '
        Me._rackIlluminationOnButton.Image = My.Resources.ImageResource.Gear_icon
        Me._rackIlluminationOnButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._rackIlluminationOnButton.Location = New System.Drawing.Point(3, 354)
        Me._rackIlluminationOnButton.Name = "_rackIlluminationOnButton"
        Me._rackIlluminationOnButton.Size = New System.Drawing.Size(188, 31)
        Me._rackIlluminationOnButton.TabIndex = 6
        Me._rackIlluminationOnButton.Text = "Rack Illumination On"
        Me._rackIlluminationOnButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._rackIlluminationOnButton.UseVisualStyleBackColor = False
        '
        '_ejectRackButton
        '
        Me._ejectRackButton.Image = My.Resources.ImageResource.Gear_icon
        Me._ejectRackButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._ejectRackButton.Location = New System.Drawing.Point(3, 296)
        Me._ejectRackButton.Name = "_ejectRackButton"
        Me._ejectRackButton.Size = New System.Drawing.Size(188, 31)
        Me._ejectRackButton.TabIndex = 5
        Me._ejectRackButton.Text = "Eject Rack"
        Me._ejectRackButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._ejectRackButton.UseVisualStyleBackColor = False
        '
        '_ejectChipButton
        '
        Me._ejectChipButton.Image = My.Resources.ImageResource.Gear_icon
        Me._ejectChipButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._ejectChipButton.Location = New System.Drawing.Point(3, 12)
        Me._ejectChipButton.Name = "_ejectChipButton"
        Me._ejectChipButton.Size = New System.Drawing.Size(188, 30)
        Me._ejectChipButton.TabIndex = 0
        Me._ejectChipButton.Text = "Eject Chip"
        Me._ejectChipButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._ejectChipButton.UseVisualStyleBackColor = False
        '
        'CreateMethodStartOptionsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._mainTabControl)
        Me.Name = "CreateMethodStartOptionsControl"
        Me.Size = New System.Drawing.Size(1323, 859)
        CType(Me._mainTabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me._mainTabControl.ResumeLayout(False)
        Me._createMethodTabPage.ResumeLayout(False)
        Me._prepareSystemTabPage.ResumeLayout(False)
        Me.TestAndServiceToolsGroupBox.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.MainToolsGroupBox.ResumeLayout(False)
        Me.MainToolsGroupBox.PerformLayout()
        Me._systemToolsPanel.ResumeLayout(False)
        Me._maintenanceToolsPanel.ResumeLayout(False)
        Me._systemSetUpPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _mainTabControl As Syncfusion.Windows.Forms.Tools.TabControlAdv
    Friend WithEvents _createMethodTabPage As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents _prepareSystemTabPage As Syncfusion.Windows.Forms.Tools.TabPageAdv
    Friend WithEvents _selectTemplateDialogBoxControl As Solrato.S200.Control.selectTemplateDialogBoxControl
    Friend WithEvents TestAndServiceToolsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents _flowSystemWashButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _softwareProblemReportButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _systemCheckButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents MainToolsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSystemSetupTools As System.Windows.Forms.Label
    Friend WithEvents _systemToolsPanel As System.Windows.Forms.Panel
    Friend WithEvents _shutdownButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _stopStandbyButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _standbyButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _maintenanceToolsPanel As System.Windows.Forms.Panel
    Friend WithEvents _desorbButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _desorbAndSanitizeButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _emptyBufferTubingButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _superCleanButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _washBufferTubingButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _systemSetUpPanel As System.Windows.Forms.Panel
    Friend WithEvents _insertChipButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _rackIlluminationOffButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _multiPrimeButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _primeButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _normalizeButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _setTemperatureButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _rackIlluminationOnButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _ejectRackButton As Solrato.S200.Control.ToolsButton
    Friend WithEvents _ejectChipButton As Solrato.S200.Control.ToolsButton
End Class
