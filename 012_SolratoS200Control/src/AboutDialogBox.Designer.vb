Partial Class AboutDialogBox

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _versionLabel As System.Windows.Forms.Label
    Friend WithEvents _splashTimer As System.Windows.Forms.Timer
    Friend WithEvents _registeredSerialLabel As System.Windows.Forms.Label
    Friend WithEvents _registeredOrganizationLabel As System.Windows.Forms.Label
    Friend WithEvents _registeredDepartmentLabel As System.Windows.Forms.Label
    Friend WithEvents _headerLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents _instrumentId As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents _configuration As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents _copyrightLabel As System.Windows.Forms.Label
    Friend WithEvents _detailsPanel As System.Windows.Forms.Panel
    Friend WithEvents _copyrightPanel As System.Windows.Forms.Panel
    Friend WithEvents _updatesPanel As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents _updatesListBox As System.Windows.Forms.ListBox
    Friend WithEvents _GxPmoduleLabel As System.Windows.Forms.Label
    Private WithEvents _detailsToolTip As System.Windows.Forms.ToolTip
    Private WithEvents _hiddenAcknowledgmentsContainerTextBox As System.Windows.Forms.TextBox
    Private WithEvents _hiddenDetailsContainerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _systemImage As System.Windows.Forms.PictureBox
    Friend WithEvents _licenseAgreementButton As System.Windows.Forms.Button
    Friend WithEvents _mimeraLogoImage As PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialogBox))
        Me.Label1 = New System.Windows.Forms.Label()
        Me._versionLabel = New System.Windows.Forms.Label()
        Me._closeButton = New System.Windows.Forms.Button()
        Me._splashTimer = New System.Windows.Forms.Timer(Me.components)
        Me._detailsPanel = New System.Windows.Forms.Panel()
        Me._configuration = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me._instrumentId = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._registeredSerialLabel = New System.Windows.Forms.Label()
        Me._registeredOrganizationLabel = New System.Windows.Forms.Label()
        Me._registeredDepartmentLabel = New System.Windows.Forms.Label()
        Me._headerLabel = New System.Windows.Forms.Label()
        Me._copyrightPanel = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me._copyrightLabel = New System.Windows.Forms.Label()
        Me._updatesPanel = New System.Windows.Forms.Panel()
        Me._updatesListBox = New System.Windows.Forms.ListBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me._GxPmoduleLabel = New System.Windows.Forms.Label()
        Me._detailsToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._hiddenAcknowledgmentsContainerTextBox = New System.Windows.Forms.TextBox()
        Me._hiddenDetailsContainerTextBox = New System.Windows.Forms.TextBox()
        Me._systemImage = New System.Windows.Forms.PictureBox()
        Me._licenseAgreementButton = New System.Windows.Forms.Button()
        Me._mimeraLogoImage = New System.Windows.Forms.PictureBox()
        Me._detailsPanel.SuspendLayout()
        Me._copyrightPanel.SuspendLayout()
        Me._updatesPanel.SuspendLayout()
        CType(Me._systemImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._mimeraLogoImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(217, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(392, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Solrato S200 Control Software"
        '
        '_versionLabel
        '
        Me._versionLabel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._versionLabel.Location = New System.Drawing.Point(221, 44)
        Me._versionLabel.Name = "_versionLabel"
        Me._versionLabel.Size = New System.Drawing.Size(388, 28)
        Me._versionLabel.TabIndex = 2
        Me._versionLabel.Text = "Version: #"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.BackColor = System.Drawing.Color.White
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.ForeColor = System.Drawing.Color.Black
        Me._closeButton.Location = New System.Drawing.Point(513, 367)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(118, 24)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Text = "&Close"
        Me._closeButton.UseVisualStyleBackColor = False
        '
        '_splashTimer
        '
        Me._splashTimer.Interval = 5000
        '
        '_detailsPanel
        '
        Me._detailsPanel.Controls.Add(Me._configuration)
        Me._detailsPanel.Controls.Add(Me.Label7)
        Me._detailsPanel.Controls.Add(Me._instrumentId)
        Me._detailsPanel.Controls.Add(Me.Label5)
        Me._detailsPanel.Controls.Add(Me.Label4)
        Me._detailsPanel.Controls.Add(Me.Label3)
        Me._detailsPanel.Controls.Add(Me.Label2)
        Me._detailsPanel.Controls.Add(Me._registeredSerialLabel)
        Me._detailsPanel.Controls.Add(Me._registeredOrganizationLabel)
        Me._detailsPanel.Controls.Add(Me._registeredDepartmentLabel)
        Me._detailsPanel.Controls.Add(Me._headerLabel)
        Me._detailsPanel.Location = New System.Drawing.Point(224, 168)
        Me._detailsPanel.Name = "_detailsPanel"
        Me._detailsPanel.Size = New System.Drawing.Size(321, 144)
        Me._detailsPanel.TabIndex = 17
        '
        '_configuration
        '
        Me._configuration.AutoSize = True
        Me._configuration.Location = New System.Drawing.Point(100, 116)
        Me._configuration.Name = "_configuration"
        Me._configuration.Size = New System.Drawing.Size(19, 13)
        Me._configuration.TabIndex = 28
        Me._configuration.Text = "??"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 116)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 13)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Configuration:"
        '
        '_instrumentId
        '
        Me._instrumentId.AutoSize = True
        Me._instrumentId.Location = New System.Drawing.Point(100, 96)
        Me._instrumentId.Name = "_instrumentId"
        Me._instrumentId.Size = New System.Drawing.Size(19, 13)
        Me._instrumentId.TabIndex = 26
        Me._instrumentId.Text = "??"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Instrument id:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(0, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(310, 1)
        Me.Label4.TabIndex = 24
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(20, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Serial number:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(0, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(310, 1)
        Me.Label2.TabIndex = 22
        '
        '_registeredSerialLabel
        '
        Me._registeredSerialLabel.AutoSize = True
        Me._registeredSerialLabel.Location = New System.Drawing.Point(108, 68)
        Me._registeredSerialLabel.Name = "_registeredSerialLabel"
        Me._registeredSerialLabel.Size = New System.Drawing.Size(51, 13)
        Me._registeredSerialLabel.TabIndex = 21
        Me._registeredSerialLabel.Text = "BIA-0003"
        '
        '_registeredOrganizationLabel
        '
        Me._registeredOrganizationLabel.AutoSize = True
        Me._registeredOrganizationLabel.Location = New System.Drawing.Point(20, 48)
        Me._registeredOrganizationLabel.Name = "_registeredOrganizationLabel"
        Me._registeredOrganizationLabel.Size = New System.Drawing.Size(60, 13)
        Me._registeredOrganizationLabel.TabIndex = 20
        Me._registeredOrganizationLabel.Text = "Solrato AB"
        '
        '_registeredDepartmentLabel
        '
        Me._registeredDepartmentLabel.AutoSize = True
        Me._registeredDepartmentLabel.Location = New System.Drawing.Point(20, 28)
        Me._registeredDepartmentLabel.Name = "_registeredDepartmentLabel"
        Me._registeredDepartmentLabel.Size = New System.Drawing.Size(119, 13)
        Me._registeredDepartmentLabel.TabIndex = 19
        Me._registeredDepartmentLabel.Text = "Department of Software"
        '
        '_headerLabel
        '
        Me._headerLabel.AutoSize = True
        Me._headerLabel.BackColor = System.Drawing.Color.White
        Me._headerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._headerLabel.Location = New System.Drawing.Point(8, 8)
        Me._headerLabel.Name = "_headerLabel"
        Me._headerLabel.Size = New System.Drawing.Size(166, 13)
        Me._headerLabel.TabIndex = 18
        Me._headerLabel.Text = "This software is licensed to:"
        '
        '_copyrightPanel
        '
        Me._copyrightPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._copyrightPanel.Controls.Add(Me.Label6)
        Me._copyrightPanel.Controls.Add(Me._copyrightLabel)
        Me._copyrightPanel.Location = New System.Drawing.Point(224, 357)
        Me._copyrightPanel.Name = "_copyrightPanel"
        Me._copyrightPanel.Size = New System.Drawing.Size(321, 51)
        Me._copyrightPanel.TabIndex = 18
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(0, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(310, 1)
        Me.Label6.TabIndex = 31
        '
        '_copyrightLabel
        '
        Me._copyrightLabel.AutoSize = True
        Me._copyrightLabel.BackColor = System.Drawing.Color.White
        Me._copyrightLabel.Location = New System.Drawing.Point(8, 10)
        Me._copyrightLabel.Name = "_copyrightLabel"
        Me._copyrightLabel.Size = New System.Drawing.Size(167, 13)
        Me._copyrightLabel.TabIndex = 30
        Me._copyrightLabel.Text = "© 2024 Mimera - All rights reserved"
        Me._copyrightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_updatesPanel
        '
        Me._updatesPanel.Controls.Add(Me._updatesListBox)
        Me._updatesPanel.Controls.Add(Me.Label9)
        Me._updatesPanel.Controls.Add(Me.Label8)
        Me._updatesPanel.Location = New System.Drawing.Point(224, 96)
        Me._updatesPanel.Name = "_updatesPanel"
        Me._updatesPanel.Size = New System.Drawing.Size(388, 72)
        Me._updatesPanel.TabIndex = 19
        '
        '_updatesListBox
        '
        Me._updatesListBox.Location = New System.Drawing.Point(12, 24)
        Me._updatesListBox.Name = "_updatesListBox"
        Me._updatesListBox.Size = New System.Drawing.Size(364, 43)
        Me._updatesListBox.TabIndex = 25
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 13)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "Updates:"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(0, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(310, 1)
        Me.Label8.TabIndex = 23
        '
        '_GxPmoduleLabel
        '
        Me._GxPmoduleLabel.AutoSize = True
        Me._GxPmoduleLabel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._GxPmoduleLabel.Location = New System.Drawing.Point(293, 68)
        Me._GxPmoduleLabel.Name = "_GxPmoduleLabel"
        Me._GxPmoduleLabel.Size = New System.Drawing.Size(116, 19)
        Me._GxPmoduleLabel.TabIndex = 20
        Me._GxPmoduleLabel.Text = "GxP Package"
        '
        '_detailsToolTip
        '
        Me._detailsToolTip.AutomaticDelay = 0
        '
        '_hiddenAcknowledgmentsContainerTextBox
        '
        Me._hiddenAcknowledgmentsContainerTextBox.Enabled = False
        Me._hiddenAcknowledgmentsContainerTextBox.Location = New System.Drawing.Point(9, 284)
        Me._hiddenAcknowledgmentsContainerTextBox.Multiline = True
        Me._hiddenAcknowledgmentsContainerTextBox.Name = "_hiddenAcknowledgmentsContainerTextBox"
        Me._hiddenAcknowledgmentsContainerTextBox.Size = New System.Drawing.Size(228, 68)
        Me._hiddenAcknowledgmentsContainerTextBox.TabIndex = 21
        Me._hiddenAcknowledgmentsContainerTextBox.Text = resources.GetString("_hiddenAcknowledgmentsContainerTextBox.Text")
        Me._hiddenAcknowledgmentsContainerTextBox.Visible = False
        '
        '_hiddenDetailsContainerTextBox
        '
        Me._hiddenDetailsContainerTextBox.Enabled = False
        Me._hiddenDetailsContainerTextBox.Location = New System.Drawing.Point(9, 313)
        Me._hiddenDetailsContainerTextBox.Multiline = True
        Me._hiddenDetailsContainerTextBox.Name = "_hiddenDetailsContainerTextBox"
        Me._hiddenDetailsContainerTextBox.Size = New System.Drawing.Size(228, 68)
        Me._hiddenDetailsContainerTextBox.TabIndex = 25
        Me._hiddenDetailsContainerTextBox.Text = resources.GetString("_hiddenDetailsContainerTextBox.Text")
        Me._hiddenDetailsContainerTextBox.Visible = False
        '
        '_systemImage
        '
        Me._systemImage.Image = Global.Solrato.S200.Control.My.Resources.Resources.S200_Line_Dawings
        Me._systemImage.InitialImage = Global.Solrato.S200.Control.My.Resources.Resources.S200_Line_Dawings
        Me._systemImage.Location = New System.Drawing.Point(9, 85)
        Me._systemImage.Name = "_systemImage"
        Me._systemImage.Size = New System.Drawing.Size(208, 245)
        Me._systemImage.TabIndex = 26
        Me._systemImage.TabStop = False
        '
        '_licenseAgreementButton
        '
        Me._licenseAgreementButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._licenseAgreementButton.BackColor = System.Drawing.Color.White
        Me._licenseAgreementButton.ForeColor = System.Drawing.Color.Black
        Me._licenseAgreementButton.Location = New System.Drawing.Point(513, 46)
        Me._licenseAgreementButton.Name = "_licenseAgreementButton"
        Me._licenseAgreementButton.Size = New System.Drawing.Size(118, 24)
        Me._licenseAgreementButton.TabIndex = 27
        Me._licenseAgreementButton.Text = "&License agreement.."
        Me._licenseAgreementButton.UseVisualStyleBackColor = False
        '
        '_mimeraLogoImage
        '
        Me._mimeraLogoImage.BackColor = System.Drawing.Color.Transparent
        Me._mimeraLogoImage.Image = Global.Solrato.S200.Control.My.Resources.Resources.Mimera_logo
        Me._mimeraLogoImage.Location = New System.Drawing.Point(0, -12)
        Me._mimeraLogoImage.Name = "_mimeraLogoImage"
        Me._mimeraLogoImage.Size = New System.Drawing.Size(200, 77)
        Me._mimeraLogoImage.TabIndex = 29
        Me._mimeraLogoImage.TabStop = False
        '
        'AboutDialogBox
        '
        Me.AcceptButton = Me._closeButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(641, 408)
        Me.ControlBox = False
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._mimeraLogoImage)
        Me.Controls.Add(Me._licenseAgreementButton)
        Me.Controls.Add(Me._hiddenAcknowledgmentsContainerTextBox)
        Me.Controls.Add(Me._hiddenDetailsContainerTextBox)
        Me.Controls.Add(Me._systemImage)
        Me.Controls.Add(Me._GxPmoduleLabel)
        Me.Controls.Add(Me._updatesPanel)
        Me.Controls.Add(Me._copyrightPanel)
        Me.Controls.Add(Me._detailsPanel)
        Me.Controls.Add(Me._versionLabel)
        Me.Controls.Add(Me.Label1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "About"
        Me._detailsPanel.ResumeLayout(False)
        Me._detailsPanel.PerformLayout()
        Me._copyrightPanel.ResumeLayout(False)
        Me._copyrightPanel.PerformLayout()
        Me._updatesPanel.ResumeLayout(False)
        Me._updatesPanel.PerformLayout()
        CType(Me._systemImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._mimeraLogoImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
