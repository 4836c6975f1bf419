Partial Class ViewPublishedProcedureVersionDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _propertiesTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _saveEvaluationMethodButton As System.Windows.Forms.Button
    Friend WithEvents _saveRunTemplateButton As System.Windows.Forms.Button
    Friend WithEvents _publishedDateLabel As System.Windows.Forms.Label
    Friend WithEvents _publishedDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents _folderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _commentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _publishedByTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _versionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _runTypeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _evaluationTypeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _folderLabel As System.Windows.Forms.Label
    Friend WithEvents _commentLabel As System.Windows.Forms.Label
    Friend WithEvents _effectiveDateLabel As System.Windows.Forms.Label
    Friend WithEvents _publishedByLabel As System.Windows.Forms.Label
    Friend WithEvents _versionLabel As System.Windows.Forms.Label
    Friend WithEvents _nameLabel As System.Windows.Forms.Label
    Friend WithEvents _effectiveDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents _runTemplateTabPage As System.Windows.Forms.TabPage
    Private WithEvents _runTypeLabel As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _evaluationMethodTabPage As System.Windows.Forms.TabPage
    Private WithEvents _tabControl As System.Windows.Forms.TabControl
    Private WithEvents _runTemplatePreviewRichTextBox As System.Windows.Forms.RichTextBox
    Private WithEvents _evaluationPreviewRichTextBox As System.Windows.Forms.RichTextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._closeButton = New System.Windows.Forms.Button()
        Me._propertiesTabPage = New System.Windows.Forms.TabPage()
        Me._saveEvaluationMethodButton = New System.Windows.Forms.Button()
        Me._saveRunTemplateButton = New System.Windows.Forms.Button()
        Me._publishedDateLabel = New System.Windows.Forms.Label()
        Me._publishedDatePicker = New System.Windows.Forms.DateTimePicker()
        Me._folderTextBox = New System.Windows.Forms.TextBox()
        Me._commentTextBox = New System.Windows.Forms.TextBox()
        Me._publishedByTextBox = New System.Windows.Forms.TextBox()
        Me._versionTextBox = New System.Windows.Forms.TextBox()
        Me._nameTextBox = New System.Windows.Forms.TextBox()
        Me._runTypeTextBox = New System.Windows.Forms.TextBox()
        Me._evaluationTypeTextBox = New System.Windows.Forms.TextBox()
        Me._folderLabel = New System.Windows.Forms.Label()
        Me._commentLabel = New System.Windows.Forms.Label()
        Me._effectiveDateLabel = New System.Windows.Forms.Label()
        Me._publishedByLabel = New System.Windows.Forms.Label()
        Me._versionLabel = New System.Windows.Forms.Label()
        Me._nameLabel = New System.Windows.Forms.Label()
        Me._effectiveDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me._runTemplateTabPage = New System.Windows.Forms.TabPage()
        Me._runTemplatePreviewRichTextBox = New System.Windows.Forms.RichTextBox()
        Me._runTypeLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._evaluationMethodTabPage = New System.Windows.Forms.TabPage()
        Me._evaluationPreviewRichTextBox = New System.Windows.Forms.RichTextBox()
        Me._tabControl = New System.Windows.Forms.TabControl()
        Me._propertiesTabPage.SuspendLayout()
        Me._runTemplateTabPage.SuspendLayout()
        Me._evaluationMethodTabPage.SuspendLayout()
        Me._tabControl.SuspendLayout()
        Me.SuspendLayout()
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 500)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 1
        Me._helpButton.Text = "&Help"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._closeButton.Location = New System.Drawing.Point(376, 500)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.TabIndex = 2
        Me._closeButton.Text = "&Close"
        '
        '_propertiesTabPage
        '
        Me._propertiesTabPage.Controls.Add(Me._saveEvaluationMethodButton)
        Me._propertiesTabPage.Controls.Add(Me._saveRunTemplateButton)
        Me._propertiesTabPage.Controls.Add(Me._publishedDateLabel)
        Me._propertiesTabPage.Controls.Add(Me._publishedDatePicker)
        Me._propertiesTabPage.Controls.Add(Me._folderTextBox)
        Me._propertiesTabPage.Controls.Add(Me._commentTextBox)
        Me._propertiesTabPage.Controls.Add(Me._publishedByTextBox)
        Me._propertiesTabPage.Controls.Add(Me._versionTextBox)
        Me._propertiesTabPage.Controls.Add(Me._nameTextBox)
        Me._propertiesTabPage.Controls.Add(Me._runTypeTextBox)
        Me._propertiesTabPage.Controls.Add(Me._evaluationTypeTextBox)
        Me._propertiesTabPage.Controls.Add(Me._folderLabel)
        Me._propertiesTabPage.Controls.Add(Me._commentLabel)
        Me._propertiesTabPage.Controls.Add(Me._effectiveDateLabel)
        Me._propertiesTabPage.Controls.Add(Me._publishedByLabel)
        Me._propertiesTabPage.Controls.Add(Me._versionLabel)
        Me._propertiesTabPage.Controls.Add(Me._nameLabel)
        Me._propertiesTabPage.Controls.Add(Me._effectiveDatePicker)
        Me._propertiesTabPage.Controls.Add(Me.Label1)
        Me._propertiesTabPage.Controls.Add(Me.Label3)
        Me._propertiesTabPage.Controls.Add(Me.Label4)
        Me._propertiesTabPage.Location = New System.Drawing.Point(4, 22)
        Me._propertiesTabPage.Name = "_propertiesTabPage"
        Me._propertiesTabPage.Size = New System.Drawing.Size(435, 462)
        Me._propertiesTabPage.TabIndex = 0
        Me._propertiesTabPage.Text = "Properties"
        '
        '_saveEvaluationMethodButton
        '
        Me._saveEvaluationMethodButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._saveEvaluationMethodButton.Location = New System.Drawing.Point(347, 424)
        Me._saveEvaluationMethodButton.Name = "_saveEvaluationMethodButton"
        Me._saveEvaluationMethodButton.TabIndex = 20
        Me._saveEvaluationMethodButton.Text = "E&xtract..."
        '
        '_saveRunTemplateButton
        '
        Me._saveRunTemplateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._saveRunTemplateButton.Location = New System.Drawing.Point(347, 400)
        Me._saveRunTemplateButton.Name = "_saveRunTemplateButton"
        Me._saveRunTemplateButton.TabIndex = 17
        Me._saveRunTemplateButton.Text = "&Extract..."
        '
        '_publishedDateLabel
        '
        Me._publishedDateLabel.Location = New System.Drawing.Point(16, 144)
        Me._publishedDateLabel.Name = "_publishedDateLabel"
        Me._publishedDateLabel.Size = New System.Drawing.Size(88, 16)
        Me._publishedDateLabel.TabIndex = 8
        Me._publishedDateLabel.Text = "Published date:"
        '
        '_publishedDatePicker
        '
        Me._publishedDatePicker.Enabled = False
        Me._publishedDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me._publishedDatePicker.Location = New System.Drawing.Point(104, 144)
        Me._publishedDatePicker.Name = "_publishedDatePicker"
        Me._publishedDatePicker.Size = New System.Drawing.Size(184, 20)
        Me._publishedDatePicker.TabIndex = 9
        Me._publishedDatePicker.Value = New Date(2005, 1, 24, 16, 32, 22, 31)
        '
        '_folderTextBox
        '
        Me._folderTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._folderTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._folderTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._folderTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._folderTextBox.Location = New System.Drawing.Point(104, 40)
        Me._folderTextBox.Multiline = True
        Me._folderTextBox.Name = "_folderTextBox"
        Me._folderTextBox.ReadOnly = True
        Me._folderTextBox.Size = New System.Drawing.Size(315, 32)
        Me._folderTextBox.TabIndex = 3
        Me._folderTextBox.Text = ""
        '
        '_commentTextBox
        '
        Me._commentTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._commentTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._commentTextBox.Location = New System.Drawing.Point(104, 208)
        Me._commentTextBox.Multiline = True
        Me._commentTextBox.Name = "_commentTextBox"
        Me._commentTextBox.ReadOnly = True
        Me._commentTextBox.Size = New System.Drawing.Size(315, 152)
        Me._commentTextBox.TabIndex = 13
        Me._commentTextBox.Text = ""
        '
        '_publishedByTextBox
        '
        Me._publishedByTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._publishedByTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._publishedByTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._publishedByTextBox.Location = New System.Drawing.Point(104, 112)
        Me._publishedByTextBox.Name = "_publishedByTextBox"
        Me._publishedByTextBox.ReadOnly = True
        Me._publishedByTextBox.Size = New System.Drawing.Size(315, 13)
        Me._publishedByTextBox.TabIndex = 7
        Me._publishedByTextBox.Text = ""
        '
        '_versionTextBox
        '
        Me._versionTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._versionTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._versionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._versionTextBox.Location = New System.Drawing.Point(104, 80)
        Me._versionTextBox.Name = "_versionTextBox"
        Me._versionTextBox.ReadOnly = True
        Me._versionTextBox.Size = New System.Drawing.Size(315, 13)
        Me._versionTextBox.TabIndex = 5
        Me._versionTextBox.Text = ""
        '
        '_nameTextBox
        '
        Me._nameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._nameTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._nameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._nameTextBox.Location = New System.Drawing.Point(104, 16)
        Me._nameTextBox.Multiline = True
        Me._nameTextBox.Name = "_nameTextBox"
        Me._nameTextBox.ReadOnly = True
        Me._nameTextBox.Size = New System.Drawing.Size(315, 20)
        Me._nameTextBox.TabIndex = 1
        Me._nameTextBox.Text = ""
        '
        '_runTypeTextBox
        '
        Me._runTypeTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._runTypeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._runTypeTextBox.Location = New System.Drawing.Point(96, 400)
        Me._runTypeTextBox.Name = "_runTypeTextBox"
        Me._runTypeTextBox.ReadOnly = True
        Me._runTypeTextBox.Size = New System.Drawing.Size(251, 20)
        Me._runTypeTextBox.TabIndex = 16
        Me._runTypeTextBox.Text = ""
        '
        '_evaluationTypeTextBox
        '
        Me._evaluationTypeTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._evaluationTypeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._evaluationTypeTextBox.Location = New System.Drawing.Point(96, 424)
        Me._evaluationTypeTextBox.Name = "_evaluationTypeTextBox"
        Me._evaluationTypeTextBox.ReadOnly = True
        Me._evaluationTypeTextBox.Size = New System.Drawing.Size(251, 20)
        Me._evaluationTypeTextBox.TabIndex = 19
        Me._evaluationTypeTextBox.Text = ""
        '
        '_folderLabel
        '
        Me._folderLabel.Location = New System.Drawing.Point(16, 40)
        Me._folderLabel.Name = "_folderLabel"
        Me._folderLabel.Size = New System.Drawing.Size(56, 16)
        Me._folderLabel.TabIndex = 2
        Me._folderLabel.Text = "Folder:"
        '
        '_commentLabel
        '
        Me._commentLabel.Location = New System.Drawing.Point(16, 208)
        Me._commentLabel.Name = "_commentLabel"
        Me._commentLabel.Size = New System.Drawing.Size(80, 16)
        Me._commentLabel.TabIndex = 12
        Me._commentLabel.Text = "C&omment:"
        '
        '_effectiveDateLabel
        '
        Me._effectiveDateLabel.Location = New System.Drawing.Point(16, 176)
        Me._effectiveDateLabel.Name = "_effectiveDateLabel"
        Me._effectiveDateLabel.Size = New System.Drawing.Size(80, 16)
        Me._effectiveDateLabel.TabIndex = 10
        Me._effectiveDateLabel.Text = "Effective date:"
        '
        '_publishedByLabel
        '
        Me._publishedByLabel.Location = New System.Drawing.Point(16, 112)
        Me._publishedByLabel.Name = "_publishedByLabel"
        Me._publishedByLabel.Size = New System.Drawing.Size(72, 16)
        Me._publishedByLabel.TabIndex = 6
        Me._publishedByLabel.Text = "Published by:"
        '
        '_versionLabel
        '
        Me._versionLabel.Location = New System.Drawing.Point(16, 80)
        Me._versionLabel.Name = "_versionLabel"
        Me._versionLabel.Size = New System.Drawing.Size(72, 16)
        Me._versionLabel.TabIndex = 4
        Me._versionLabel.Text = "New version:"
        '
        '_nameLabel
        '
        Me._nameLabel.Location = New System.Drawing.Point(16, 16)
        Me._nameLabel.Name = "_nameLabel"
        Me._nameLabel.Size = New System.Drawing.Size(56, 16)
        Me._nameLabel.TabIndex = 0
        Me._nameLabel.Text = "Name:"
        '
        '_effectiveDatePicker
        '
        Me._effectiveDatePicker.Enabled = False
        Me._effectiveDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me._effectiveDatePicker.Location = New System.Drawing.Point(104, 176)
        Me._effectiveDatePicker.Name = "_effectiveDatePicker"
        Me._effectiveDatePicker.Size = New System.Drawing.Size(184, 20)
        Me._effectiveDatePicker.TabIndex = 11
        Me._effectiveDatePicker.Value = New Date(2005, 1, 24, 16, 32, 22, 437)
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(96, 376)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(251, 18)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 400)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 20)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Run"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 424)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 20)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Evaluation"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_runTemplateTabPage
        '
        Me._runTemplateTabPage.Controls.Add(Me._runTemplatePreviewRichTextBox)
        Me._runTemplateTabPage.Controls.Add(Me._runTypeLabel)
        Me._runTemplateTabPage.Controls.Add(Me.Label2)
        Me._runTemplateTabPage.DockPadding.Top = 30
        Me._runTemplateTabPage.Location = New System.Drawing.Point(4, 22)
        Me._runTemplateTabPage.Name = "_runTemplateTabPage"
        Me._runTemplateTabPage.Size = New System.Drawing.Size(435, 462)
        Me._runTemplateTabPage.TabIndex = 1
        Me._runTemplateTabPage.Text = "Run Template/Method"
        '
        '_runTemplatePreviewRichTextBox
        '
        Me._runTemplatePreviewRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._runTemplatePreviewRichTextBox.Location = New System.Drawing.Point(0, 30)
        Me._runTemplatePreviewRichTextBox.Name = "_runTemplatePreviewRichTextBox"
        Me._runTemplatePreviewRichTextBox.ReadOnly = True
        Me._runTemplatePreviewRichTextBox.Size = New System.Drawing.Size(435, 432)
        Me._runTemplatePreviewRichTextBox.TabIndex = 2
        Me._runTemplatePreviewRichTextBox.Text = "RichTextBox1"
        Me._runTemplatePreviewRichTextBox.WordWrap = False
        '
        '_runTypeLabel
        '
        Me._runTypeLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._runTypeLabel.Location = New System.Drawing.Point(72, 8)
        Me._runTypeLabel.Name = "_runTypeLabel"
        Me._runTypeLabel.Size = New System.Drawing.Size(355, 16)
        Me._runTypeLabel.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Run type:"
        '
        '_evaluationMethodTabPage
        '
        Me._evaluationMethodTabPage.Controls.Add(Me._evaluationPreviewRichTextBox)
        Me._evaluationMethodTabPage.Location = New System.Drawing.Point(4, 22)
        Me._evaluationMethodTabPage.Name = "_evaluationMethodTabPage"
        Me._evaluationMethodTabPage.Size = New System.Drawing.Size(435, 462)
        Me._evaluationMethodTabPage.TabIndex = 2
        Me._evaluationMethodTabPage.Text = "Evaluation Method"
        '
        '_evaluationPreviewRichTextBox
        '
        Me._evaluationPreviewRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._evaluationPreviewRichTextBox.Location = New System.Drawing.Point(0, 0)
        Me._evaluationPreviewRichTextBox.Name = "_evaluationPreviewRichTextBox"
        Me._evaluationPreviewRichTextBox.ReadOnly = True
        Me._evaluationPreviewRichTextBox.Size = New System.Drawing.Size(435, 462)
        Me._evaluationPreviewRichTextBox.TabIndex = 0
        Me._evaluationPreviewRichTextBox.Text = "RichTextBox1"
        Me._evaluationPreviewRichTextBox.WordWrap = False
        '
        '_tabControl
        '
        Me._tabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._tabControl.Controls.Add(Me._propertiesTabPage)
        Me._tabControl.Controls.Add(Me._runTemplateTabPage)
        Me._tabControl.Controls.Add(Me._evaluationMethodTabPage)
        Me._tabControl.ItemSize = New System.Drawing.Size(59, 18)
        Me._tabControl.Location = New System.Drawing.Point(8, 8)
        Me._tabControl.Name = "_tabControl"
        Me._tabControl.SelectedIndex = 0
        Me._tabControl.Size = New System.Drawing.Size(443, 488)
        Me._tabControl.TabIndex = 0
        '
        'ViewPublishedProcedureVersionDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(458, 528)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._tabControl)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(466, 555)
        Me.Name = "ViewPublishedProcedureVersionDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "ViewPublishedProcedureVersionDialogBox"
        Me._propertiesTabPage.ResumeLayout(False)
        Me._runTemplateTabPage.ResumeLayout(False)
        Me._evaluationMethodTabPage.ResumeLayout(False)
        Me._tabControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
