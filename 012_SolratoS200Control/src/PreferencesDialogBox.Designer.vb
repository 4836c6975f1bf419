Partial Class PreferencesDialogBox
    Inherits Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _tabControl As System.Windows.Forms.TabControl
    Private WithEvents _forceResultsDirCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _foldersTabPage As System.Windows.Forms.TabPage
    Private WithEvents _resultsFolderTextBox As System.Windows.Forms.TextBox
    Private WithEvents _resultsFolderLabel As System.Windows.Forms.Label
    Private WithEvents _browse4PublishedProceduresFolderButton As System.Windows.Forms.Button
    Private WithEvents _publishedProceduresFolderTextBox As System.Windows.Forms.TextBox
    Private WithEvents _publishedProceduresFolderLabel As System.Windows.Forms.Label
    Private WithEvents _browse4TemplatesFolderButton As System.Windows.Forms.Button
    Private WithEvents _templatesFolderTextBox As System.Windows.Forms.TextBox
    Private WithEvents _templatesFolderLabel As System.Windows.Forms.Label
    Private WithEvents _browse4ResultsFolderButton As System.Windows.Forms.Button
    Private WithEvents _backupTabPage As System.Windows.Forms.TabPage
    Private WithEvents _browse4BackupFolderButton As System.Windows.Forms.Button
    Private WithEvents _backupFolderTextBox As System.Windows.Forms.TextBox
    Private WithEvents _backupFolderLabel As System.Windows.Forms.Label
    Friend WithEvents _backupCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _exportTabPage As System.Windows.Forms.TabPage
    Private WithEvents _browseForExportProgramButton As System.Windows.Forms.Button
    Private WithEvents _exportProgramTextBox As System.Windows.Forms.TextBox
    Private WithEvents _enableExportCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents _startProgramOnExportCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _exportProgramLabel As System.Windows.Forms.Label
    Private WithEvents _importTabPage As System.Windows.Forms.TabPage
    Private WithEvents _importProgramLabel As System.Windows.Forms.Label
    Private WithEvents _importProgramTextBox As System.Windows.Forms.TextBox
    Private WithEvents _browseForImportProgramButton As System.Windows.Forms.Button
    Private WithEvents _enableImportCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _enableImportPositionsCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _importPositionsProgramLabel As System.Windows.Forms.Label
    Friend WithEvents _importPositionsProgramTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _browseForImportPositionsProgramButton As System.Windows.Forms.Button
    Private WithEvents _exportFormatLabel As System.Windows.Forms.Label
    Private WithEvents _autoRackPositionImportCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _autoSampleImportCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _rackTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _rackCompartmentAutoCloseTimeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _closeSecondsLabel As System.Windows.Forms.Label
    Private WithEvents _exportFormatComboBox As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._tabControl = New System.Windows.Forms.TabControl()
        Me._foldersTabPage = New System.Windows.Forms.TabPage()
        Me._browse4PublishedProceduresFolderButton = New System.Windows.Forms.Button()
        Me._publishedProceduresFolderTextBox = New System.Windows.Forms.TextBox()
        Me._publishedProceduresFolderLabel = New System.Windows.Forms.Label()
        Me._browse4TemplatesFolderButton = New System.Windows.Forms.Button()
        Me._templatesFolderTextBox = New System.Windows.Forms.TextBox()
        Me._templatesFolderLabel = New System.Windows.Forms.Label()
        Me._forceResultsDirCheckBox = New System.Windows.Forms.CheckBox()
        Me._browse4ResultsFolderButton = New System.Windows.Forms.Button()
        Me._resultsFolderTextBox = New System.Windows.Forms.TextBox()
        Me._resultsFolderLabel = New System.Windows.Forms.Label()
        Me._exportTabPage = New System.Windows.Forms.TabPage()
        Me._exportFormatComboBox = New System.Windows.Forms.ComboBox()
        Me._exportFormatLabel = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me._exportProgramLabel = New System.Windows.Forms.Label()
        Me._startProgramOnExportCheckBox = New System.Windows.Forms.CheckBox()
        Me._exportProgramTextBox = New System.Windows.Forms.TextBox()
        Me._browseForExportProgramButton = New System.Windows.Forms.Button()
        Me._enableExportCheckBox = New System.Windows.Forms.CheckBox()
        Me._backupTabPage = New System.Windows.Forms.TabPage()
        Me._backupCheckBox = New System.Windows.Forms.CheckBox()
        Me._browse4BackupFolderButton = New System.Windows.Forms.Button()
        Me._backupFolderTextBox = New System.Windows.Forms.TextBox()
        Me._backupFolderLabel = New System.Windows.Forms.Label()
        Me._importTabPage = New System.Windows.Forms.TabPage()
        Me._autoRackPositionImportCheckBox = New System.Windows.Forms.CheckBox()
        Me._autoSampleImportCheckBox = New System.Windows.Forms.CheckBox()
        Me._enableImportPositionsCheckBox = New System.Windows.Forms.CheckBox()
        Me._importPositionsProgramLabel = New System.Windows.Forms.Label()
        Me._importPositionsProgramTextBox = New System.Windows.Forms.TextBox()
        Me._browseForImportPositionsProgramButton = New System.Windows.Forms.Button()
        Me._enableImportCheckBox = New System.Windows.Forms.CheckBox()
        Me._importProgramLabel = New System.Windows.Forms.Label()
        Me._importProgramTextBox = New System.Windows.Forms.TextBox()
        Me._browseForImportProgramButton = New System.Windows.Forms.Button()
        Me._rackTabPage = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me._closeSecondsLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._rackCompartmentAutoCloseTimeComboBox = New System.Windows.Forms.ComboBox()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._tabControl.SuspendLayout()
        Me._foldersTabPage.SuspendLayout()
        Me._exportTabPage.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me._backupTabPage.SuspendLayout()
        Me._importTabPage.SuspendLayout()
        Me._rackTabPage.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(424, 288)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 2
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(504, 288)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 3
        Me._cancelButton.Text = "Cancel"
        '
        '_tabControl
        '
        Me._tabControl.Controls.Add(Me._foldersTabPage)
        Me._tabControl.Controls.Add(Me._exportTabPage)
        Me._tabControl.Controls.Add(Me._backupTabPage)
        Me._tabControl.Controls.Add(Me._importTabPage)
        Me._tabControl.Controls.Add(Me._rackTabPage)
        Me._tabControl.Location = New System.Drawing.Point(8, 8)
        Me._tabControl.Name = "_tabControl"
        Me._tabControl.SelectedIndex = 0
        Me._tabControl.Size = New System.Drawing.Size(568, 272)
        Me._tabControl.TabIndex = 2
        '
        '_foldersTabPage
        '
        Me._foldersTabPage.Controls.Add(Me._browse4PublishedProceduresFolderButton)
        Me._foldersTabPage.Controls.Add(Me._publishedProceduresFolderTextBox)
        Me._foldersTabPage.Controls.Add(Me._publishedProceduresFolderLabel)
        Me._foldersTabPage.Controls.Add(Me._browse4TemplatesFolderButton)
        Me._foldersTabPage.Controls.Add(Me._templatesFolderTextBox)
        Me._foldersTabPage.Controls.Add(Me._templatesFolderLabel)
        Me._foldersTabPage.Controls.Add(Me._forceResultsDirCheckBox)
        Me._foldersTabPage.Controls.Add(Me._browse4ResultsFolderButton)
        Me._foldersTabPage.Controls.Add(Me._resultsFolderTextBox)
        Me._foldersTabPage.Controls.Add(Me._resultsFolderLabel)
        Me._foldersTabPage.Location = New System.Drawing.Point(4, 22)
        Me._foldersTabPage.Name = "_foldersTabPage"
        Me._foldersTabPage.Size = New System.Drawing.Size(560, 246)
        Me._foldersTabPage.TabIndex = 0
        Me._foldersTabPage.Text = "Folders"
        Me._foldersTabPage.UseVisualStyleBackColor = True
        '
        '_browse4PublishedProceduresFolderButton
        '
        Me._browse4PublishedProceduresFolderButton.Location = New System.Drawing.Point(528, 136)
        Me._browse4PublishedProceduresFolderButton.Name = "_browse4PublishedProceduresFolderButton"
        Me._browse4PublishedProceduresFolderButton.Size = New System.Drawing.Size(24, 23)
        Me._browse4PublishedProceduresFolderButton.TabIndex = 9
        Me._browse4PublishedProceduresFolderButton.Text = "..."
        '
        '_publishedProceduresFolderTextBox
        '
        Me._publishedProceduresFolderTextBox.Location = New System.Drawing.Point(168, 136)
        Me._publishedProceduresFolderTextBox.Name = "_publishedProceduresFolderTextBox"
        Me._publishedProceduresFolderTextBox.Size = New System.Drawing.Size(360, 20)
        Me._publishedProceduresFolderTextBox.TabIndex = 8
        '
        '_publishedProceduresFolderLabel
        '
        Me._publishedProceduresFolderLabel.Location = New System.Drawing.Point(8, 136)
        Me._publishedProceduresFolderLabel.Name = "_publishedProceduresFolderLabel"
        Me._publishedProceduresFolderLabel.Size = New System.Drawing.Size(160, 32)
        Me._publishedProceduresFolderLabel.TabIndex = 7
        Me._publishedProceduresFolderLabel.Text = "&Published Procedures Folder:"
        '
        '_browse4TemplatesFolderButton
        '
        Me._browse4TemplatesFolderButton.Location = New System.Drawing.Point(528, 88)
        Me._browse4TemplatesFolderButton.Name = "_browse4TemplatesFolderButton"
        Me._browse4TemplatesFolderButton.Size = New System.Drawing.Size(24, 23)
        Me._browse4TemplatesFolderButton.TabIndex = 6
        Me._browse4TemplatesFolderButton.Text = "..."
        '
        '_templatesFolderTextBox
        '
        Me._templatesFolderTextBox.Location = New System.Drawing.Point(168, 88)
        Me._templatesFolderTextBox.Name = "_templatesFolderTextBox"
        Me._templatesFolderTextBox.Size = New System.Drawing.Size(360, 20)
        Me._templatesFolderTextBox.TabIndex = 5
        '
        '_templatesFolderLabel
        '
        Me._templatesFolderLabel.Location = New System.Drawing.Point(8, 88)
        Me._templatesFolderLabel.Name = "_templatesFolderLabel"
        Me._templatesFolderLabel.Size = New System.Drawing.Size(112, 16)
        Me._templatesFolderLabel.TabIndex = 4
        Me._templatesFolderLabel.Text = "&Templates Folder:"
        '
        '_forceResultsDirCheckBox
        '
        Me._forceResultsDirCheckBox.Location = New System.Drawing.Point(8, 16)
        Me._forceResultsDirCheckBox.Name = "_forceResultsDirCheckBox"
        Me._forceResultsDirCheckBox.Size = New System.Drawing.Size(480, 16)
        Me._forceResultsDirCheckBox.TabIndex = 0
        Me._forceResultsDirCheckBox.Text = "&Define a result files folder (this will force the result files to be saved in this folder)"
        '
        '_browse4ResultsFolderButton
        '
        Me._browse4ResultsFolderButton.Location = New System.Drawing.Point(528, 40)
        Me._browse4ResultsFolderButton.Name = "_browse4ResultsFolderButton"
        Me._browse4ResultsFolderButton.Size = New System.Drawing.Size(24, 23)
        Me._browse4ResultsFolderButton.TabIndex = 3
        Me._browse4ResultsFolderButton.Text = "..."
        '
        '_resultsFolderTextBox
        '
        Me._resultsFolderTextBox.Location = New System.Drawing.Point(168, 40)
        Me._resultsFolderTextBox.Name = "_resultsFolderTextBox"
        Me._resultsFolderTextBox.Size = New System.Drawing.Size(360, 20)
        Me._resultsFolderTextBox.TabIndex = 2
        '
        '_resultsFolderLabel
        '
        Me._resultsFolderLabel.Location = New System.Drawing.Point(24, 44)
        Me._resultsFolderLabel.Name = "_resultsFolderLabel"
        Me._resultsFolderLabel.Size = New System.Drawing.Size(104, 16)
        Me._resultsFolderLabel.TabIndex = 1
        Me._resultsFolderLabel.Text = "&Results Folder:"
        '
        '_exportTabPage
        '
        Me._exportTabPage.Controls.Add(Me._exportFormatComboBox)
        Me._exportTabPage.Controls.Add(Me._exportFormatLabel)
        Me._exportTabPage.Controls.Add(Me.GroupBox1)
        Me._exportTabPage.Controls.Add(Me._enableExportCheckBox)
        Me._exportTabPage.Location = New System.Drawing.Point(4, 22)
        Me._exportTabPage.Name = "_exportTabPage"
        Me._exportTabPage.Size = New System.Drawing.Size(560, 246)
        Me._exportTabPage.TabIndex = 2
        Me._exportTabPage.Text = "Export"
        Me._exportTabPage.UseVisualStyleBackColor = True
        '
        '_exportFormatComboBox
        '
        Me._exportFormatComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._exportFormatComboBox.Location = New System.Drawing.Point(104, 40)
        Me._exportFormatComboBox.Name = "_exportFormatComboBox"
        Me._exportFormatComboBox.Size = New System.Drawing.Size(136, 21)
        Me._exportFormatComboBox.TabIndex = 2
        '
        '_exportFormatLabel
        '
        Me._exportFormatLabel.Location = New System.Drawing.Point(24, 44)
        Me._exportFormatLabel.Name = "_exportFormatLabel"
        Me._exportFormatLabel.Size = New System.Drawing.Size(56, 23)
        Me._exportFormatLabel.TabIndex = 1
        Me._exportFormatLabel.Text = "&Format:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me._exportProgramLabel)
        Me.GroupBox1.Controls.Add(Me._startProgramOnExportCheckBox)
        Me.GroupBox1.Controls.Add(Me._exportProgramTextBox)
        Me.GroupBox1.Controls.Add(Me._browseForExportProgramButton)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 80)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(544, 96)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Export Program"
        '
        '_exportProgramLabel
        '
        Me._exportProgramLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._exportProgramLabel.Location = New System.Drawing.Point(16, 56)
        Me._exportProgramLabel.Name = "_exportProgramLabel"
        Me._exportProgramLabel.Size = New System.Drawing.Size(64, 16)
        Me._exportProgramLabel.TabIndex = 1
        Me._exportProgramLabel.Text = "&Program:"
        '
        '_startProgramOnExportCheckBox
        '
        Me._startProgramOnExportCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._startProgramOnExportCheckBox.Location = New System.Drawing.Point(16, 24)
        Me._startProgramOnExportCheckBox.Name = "_startProgramOnExportCheckBox"
        Me._startProgramOnExportCheckBox.Size = New System.Drawing.Size(400, 24)
        Me._startProgramOnExportCheckBox.TabIndex = 0
        Me._startProgramOnExportCheckBox.Text = "&Start export program when a new result file is available"
        '
        '_exportProgramTextBox
        '
        Me._exportProgramTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._exportProgramTextBox.Location = New System.Drawing.Point(96, 56)
        Me._exportProgramTextBox.Name = "_exportProgramTextBox"
        Me._exportProgramTextBox.Size = New System.Drawing.Size(408, 20)
        Me._exportProgramTextBox.TabIndex = 2
        '
        '_browseForExportProgramButton
        '
        Me._browseForExportProgramButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._browseForExportProgramButton.Location = New System.Drawing.Point(504, 56)
        Me._browseForExportProgramButton.Name = "_browseForExportProgramButton"
        Me._browseForExportProgramButton.Size = New System.Drawing.Size(25, 20)
        Me._browseForExportProgramButton.TabIndex = 3
        Me._browseForExportProgramButton.Text = "..."
        '
        '_enableExportCheckBox
        '
        Me._enableExportCheckBox.Location = New System.Drawing.Point(8, 16)
        Me._enableExportCheckBox.Name = "_enableExportCheckBox"
        Me._enableExportCheckBox.Size = New System.Drawing.Size(384, 16)
        Me._enableExportCheckBox.TabIndex = 0
        Me._enableExportCheckBox.Text = "&Automatically export data when a new result file is available"
        '
        '_backupTabPage
        '
        Me._backupTabPage.Controls.Add(Me._backupCheckBox)
        Me._backupTabPage.Controls.Add(Me._browse4BackupFolderButton)
        Me._backupTabPage.Controls.Add(Me._backupFolderTextBox)
        Me._backupTabPage.Controls.Add(Me._backupFolderLabel)
        Me._backupTabPage.Location = New System.Drawing.Point(4, 22)
        Me._backupTabPage.Name = "_backupTabPage"
        Me._backupTabPage.Size = New System.Drawing.Size(560, 246)
        Me._backupTabPage.TabIndex = 1
        Me._backupTabPage.Text = "Backup"
        Me._backupTabPage.UseVisualStyleBackColor = True
        '
        '_backupCheckBox
        '
        Me._backupCheckBox.Location = New System.Drawing.Point(8, 16)
        Me._backupCheckBox.Name = "_backupCheckBox"
        Me._backupCheckBox.Size = New System.Drawing.Size(232, 16)
        Me._backupCheckBox.TabIndex = 0
        Me._backupCheckBox.Text = "&Enable result file backups"
        '
        '_browse4BackupFolderButton
        '
        Me._browse4BackupFolderButton.Location = New System.Drawing.Point(528, 40)
        Me._browse4BackupFolderButton.Name = "_browse4BackupFolderButton"
        Me._browse4BackupFolderButton.Size = New System.Drawing.Size(24, 23)
        Me._browse4BackupFolderButton.TabIndex = 4
        Me._browse4BackupFolderButton.Text = "..."
        '
        '_backupFolderTextBox
        '
        Me._backupFolderTextBox.Location = New System.Drawing.Point(128, 40)
        Me._backupFolderTextBox.Name = "_backupFolderTextBox"
        Me._backupFolderTextBox.Size = New System.Drawing.Size(400, 20)
        Me._backupFolderTextBox.TabIndex = 3
        '
        '_backupFolderLabel
        '
        Me._backupFolderLabel.Location = New System.Drawing.Point(24, 44)
        Me._backupFolderLabel.Name = "_backupFolderLabel"
        Me._backupFolderLabel.Size = New System.Drawing.Size(104, 16)
        Me._backupFolderLabel.TabIndex = 2
        Me._backupFolderLabel.Text = "&Backup to folder:"
        '
        '_importTabPage
        '
        Me._importTabPage.Controls.Add(Me._autoRackPositionImportCheckBox)
        Me._importTabPage.Controls.Add(Me._autoSampleImportCheckBox)
        Me._importTabPage.Controls.Add(Me._enableImportPositionsCheckBox)
        Me._importTabPage.Controls.Add(Me._importPositionsProgramLabel)
        Me._importTabPage.Controls.Add(Me._importPositionsProgramTextBox)
        Me._importTabPage.Controls.Add(Me._browseForImportPositionsProgramButton)
        Me._importTabPage.Controls.Add(Me._enableImportCheckBox)
        Me._importTabPage.Controls.Add(Me._importProgramLabel)
        Me._importTabPage.Controls.Add(Me._importProgramTextBox)
        Me._importTabPage.Controls.Add(Me._browseForImportProgramButton)
        Me._importTabPage.Location = New System.Drawing.Point(4, 22)
        Me._importTabPage.Name = "_importTabPage"
        Me._importTabPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._importTabPage.Size = New System.Drawing.Size(560, 246)
        Me._importTabPage.TabIndex = 3
        Me._importTabPage.Text = "Import"
        Me._importTabPage.UseVisualStyleBackColor = True
        '
        '_autoRackPositionImportCheckBox
        '
        Me._autoRackPositionImportCheckBox.AutoSize = True
        Me._autoRackPositionImportCheckBox.Location = New System.Drawing.Point(27, 154)
        Me._autoRackPositionImportCheckBox.Name = "_autoRackPositionImportCheckBox"
        Me._autoRackPositionImportCheckBox.Size = New System.Drawing.Size(250, 17)
        Me._autoRackPositionImportCheckBox.TabIndex = 9
        Me._autoRackPositionImportCheckBox.Text = "Enable automatic start of custom position import"
        '
        '_autoSampleImportCheckBox
        '
        Me._autoSampleImportCheckBox.AutoSize = True
        Me._autoSampleImportCheckBox.Location = New System.Drawing.Point(27, 66)
        Me._autoSampleImportCheckBox.Name = "_autoSampleImportCheckBox"
        Me._autoSampleImportCheckBox.Size = New System.Drawing.Size(210, 17)
        Me._autoSampleImportCheckBox.TabIndex = 4
        Me._autoSampleImportCheckBox.Text = "Enable automatic start of sample import"
        '
        '_enableImportPositionsCheckBox
        '
        Me._enableImportPositionsCheckBox.AutoSize = True
        Me._enableImportPositionsCheckBox.Location = New System.Drawing.Point(8, 104)
        Me._enableImportPositionsCheckBox.Name = "_enableImportPositionsCheckBox"
        Me._enableImportPositionsCheckBox.Size = New System.Drawing.Size(166, 17)
        Me._enableImportPositionsCheckBox.TabIndex = 5
        Me._enableImportPositionsCheckBox.Text = "E&nable custom position import"
        '
        '_importPositionsProgramLabel
        '
        Me._importPositionsProgramLabel.Location = New System.Drawing.Point(24, 132)
        Me._importPositionsProgramLabel.Name = "_importPositionsProgramLabel"
        Me._importPositionsProgramLabel.Size = New System.Drawing.Size(64, 16)
        Me._importPositionsProgramLabel.TabIndex = 6
        Me._importPositionsProgramLabel.Text = "P&rogram:"
        '
        '_importPositionsProgramTextBox
        '
        Me._importPositionsProgramTextBox.Location = New System.Drawing.Point(128, 128)
        Me._importPositionsProgramTextBox.Name = "_importPositionsProgramTextBox"
        Me._importPositionsProgramTextBox.Size = New System.Drawing.Size(400, 20)
        Me._importPositionsProgramTextBox.TabIndex = 7
        '
        '_browseForImportPositionsProgramButton
        '
        Me._browseForImportPositionsProgramButton.Location = New System.Drawing.Point(528, 128)
        Me._browseForImportPositionsProgramButton.Name = "_browseForImportPositionsProgramButton"
        Me._browseForImportPositionsProgramButton.Size = New System.Drawing.Size(24, 23)
        Me._browseForImportPositionsProgramButton.TabIndex = 8
        Me._browseForImportPositionsProgramButton.Text = "..."
        '
        '_enableImportCheckBox
        '
        Me._enableImportCheckBox.AutoSize = True
        Me._enableImportCheckBox.Location = New System.Drawing.Point(8, 16)
        Me._enableImportCheckBox.Name = "_enableImportCheckBox"
        Me._enableImportCheckBox.Size = New System.Drawing.Size(180, 17)
        Me._enableImportCheckBox.TabIndex = 0
        Me._enableImportCheckBox.Text = "&Enable sample information import"
        '
        '_importProgramLabel
        '
        Me._importProgramLabel.Location = New System.Drawing.Point(24, 44)
        Me._importProgramLabel.Name = "_importProgramLabel"
        Me._importProgramLabel.Size = New System.Drawing.Size(64, 16)
        Me._importProgramLabel.TabIndex = 1
        Me._importProgramLabel.Text = "&Program:"
        '
        '_importProgramTextBox
        '
        Me._importProgramTextBox.Location = New System.Drawing.Point(128, 40)
        Me._importProgramTextBox.Name = "_importProgramTextBox"
        Me._importProgramTextBox.Size = New System.Drawing.Size(400, 20)
        Me._importProgramTextBox.TabIndex = 2
        '
        '_browseForImportProgramButton
        '
        Me._browseForImportProgramButton.Location = New System.Drawing.Point(528, 40)
        Me._browseForImportProgramButton.Name = "_browseForImportProgramButton"
        Me._browseForImportProgramButton.Size = New System.Drawing.Size(24, 23)
        Me._browseForImportProgramButton.TabIndex = 3
        Me._browseForImportProgramButton.Text = "..."
        '
        '_rackTabPage
        '
        Me._rackTabPage.Controls.Add(Me.GroupBox2)
        Me._rackTabPage.Location = New System.Drawing.Point(4, 22)
        Me._rackTabPage.Name = "_rackTabPage"
        Me._rackTabPage.Size = New System.Drawing.Size(560, 246)
        Me._rackTabPage.TabIndex = 4
        Me._rackTabPage.Text = "Rack"
        Me._rackTabPage.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me._closeSecondsLabel)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me._rackCompartmentAutoCloseTimeComboBox)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(554, 72)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Rack compartment"
        '
        '_closeSecondsLabel
        '
        Me._closeSecondsLabel.AutoSize = True
        Me._closeSecondsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._closeSecondsLabel.Location = New System.Drawing.Point(172, 27)
        Me._closeSecondsLabel.Name = "_closeSecondsLabel"
        Me._closeSecondsLabel.Size = New System.Drawing.Size(18, 13)
        Me._closeSecondsLabel.TabIndex = 2
        Me._closeSecondsLabel.Text = "(s)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me.Label1.Location = New System.Drawing.Point(6, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Auto close time:"
        '
        '_rackCompartmentAutoCloseTimeComboBox
        '
        Me._rackCompartmentAutoCloseTimeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._rackCompartmentAutoCloseTimeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._rackCompartmentAutoCloseTimeComboBox.FormattingEnabled = True
        Me._rackCompartmentAutoCloseTimeComboBox.Location = New System.Drawing.Point(94, 22)
        Me._rackCompartmentAutoCloseTimeComboBox.Name = "_rackCompartmentAutoCloseTimeComboBox"
        Me._rackCompartmentAutoCloseTimeComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._rackCompartmentAutoCloseTimeComboBox.Size = New System.Drawing.Size(72, 21)
        Me._rackCompartmentAutoCloseTimeComboBox.TabIndex = 1
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 288)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 1
        Me._helpButton.Text = "&Help"
        '
        'PreferencesDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(586, 320)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._tabControl)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreferencesDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "Preferences"
        Me._tabControl.ResumeLayout(False)
        Me._foldersTabPage.ResumeLayout(False)
        Me._foldersTabPage.PerformLayout()
        Me._exportTabPage.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me._backupTabPage.ResumeLayout(False)
        Me._backupTabPage.PerformLayout()
        Me._importTabPage.ResumeLayout(False)
        Me._importTabPage.PerformLayout()
        Me._rackTabPage.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
