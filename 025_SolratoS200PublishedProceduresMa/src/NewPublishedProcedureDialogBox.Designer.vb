Partial Class NewPublishedProcedureDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._generalGroupBox = New System.Windows.Forms.GroupBox()
        Me._folderTextBox = New System.Windows.Forms.TextBox()
        Me._folderLabel = New System.Windows.Forms.Label()
        Me._commentLabel = New System.Windows.Forms.Label()
        Me._commentTextBox = New System.Windows.Forms.TextBox()
        Me._effectiveDateLabel = New System.Windows.Forms.Label()
        Me._publishedByTextBox = New System.Windows.Forms.TextBox()
        Me._publishedByLabel = New System.Windows.Forms.Label()
        Me._versionTextBox = New System.Windows.Forms.TextBox()
        Me._versionLabel = New System.Windows.Forms.Label()
        Me._nameTextBox = New System.Windows.Forms.TextBox()
        Me._nameLabel = New System.Windows.Forms.Label()
        Me._effectiveDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me._selectEvaluationMethodButton = New System.Windows.Forms.Button()
        Me._selectRunTemplateButton = New System.Windows.Forms.Button()
        Me._evaluationTemplateComboBox = New System.Windows.Forms.ComboBox()
        Me._runTemplateComboBox = New System.Windows.Forms.ComboBox()
        Me._evaluationTypeTextBox = New System.Windows.Forms.TextBox()
        Me._runTypeTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._saveButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._generalGroupBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_generalGroupBox
        '
        Me._generalGroupBox.Controls.Add(Me._folderTextBox)
        Me._generalGroupBox.Controls.Add(Me._folderLabel)
        Me._generalGroupBox.Controls.Add(Me._commentLabel)
        Me._generalGroupBox.Controls.Add(Me._commentTextBox)
        Me._generalGroupBox.Controls.Add(Me._effectiveDateLabel)
        Me._generalGroupBox.Controls.Add(Me._publishedByTextBox)
        Me._generalGroupBox.Controls.Add(Me._publishedByLabel)
        Me._generalGroupBox.Controls.Add(Me._versionTextBox)
        Me._generalGroupBox.Controls.Add(Me._versionLabel)
        Me._generalGroupBox.Controls.Add(Me._nameTextBox)
        Me._generalGroupBox.Controls.Add(Me._nameLabel)
        Me._generalGroupBox.Controls.Add(Me._effectiveDatePicker)
        Me._generalGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._generalGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._generalGroupBox.Name = "_generalGroupBox"
        Me._generalGroupBox.Size = New System.Drawing.Size(448, 248)
        Me._generalGroupBox.TabIndex = 0
        Me._generalGroupBox.TabStop = False
        Me._generalGroupBox.Text = "General"
        '
        '_folderTextBox
        '
        Me._folderTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._folderTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._folderTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._folderTextBox.Location = New System.Drawing.Point(96, 48)
        Me._folderTextBox.Multiline = True
        Me._folderTextBox.Name = "_folderTextBox"
        Me._folderTextBox.ReadOnly = True
        Me._folderTextBox.Size = New System.Drawing.Size(344, 32)
        Me._folderTextBox.TabIndex = 3
        '
        '_folderLabel
        '
        Me._folderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._folderLabel.Location = New System.Drawing.Point(8, 48)
        Me._folderLabel.Name = "_folderLabel"
        Me._folderLabel.Size = New System.Drawing.Size(56, 16)
        Me._folderLabel.TabIndex = 2
        Me._folderLabel.Text = "&Folder:"
        '
        '_commentLabel
        '
        Me._commentLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._commentLabel.Location = New System.Drawing.Point(8, 184)
        Me._commentLabel.Name = "_commentLabel"
        Me._commentLabel.Size = New System.Drawing.Size(80, 16)
        Me._commentLabel.TabIndex = 10
        Me._commentLabel.Text = "&Comment:"
        '
        '_commentTextBox
        '
        Me._commentTextBox.BackColor = System.Drawing.SystemColors.Window
        Me._commentTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._commentTextBox.Location = New System.Drawing.Point(96, 184)
        Me._commentTextBox.Multiline = True
        Me._commentTextBox.Name = "_commentTextBox"
        Me._commentTextBox.Size = New System.Drawing.Size(344, 56)
        Me._commentTextBox.TabIndex = 11
        '
        '_effectiveDateLabel
        '
        Me._effectiveDateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._effectiveDateLabel.Location = New System.Drawing.Point(8, 152)
        Me._effectiveDateLabel.Name = "_effectiveDateLabel"
        Me._effectiveDateLabel.Size = New System.Drawing.Size(80, 16)
        Me._effectiveDateLabel.TabIndex = 8
        Me._effectiveDateLabel.Text = "Effec&tive date:"
        '
        '_publishedByTextBox
        '
        Me._publishedByTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._publishedByTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._publishedByTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._publishedByTextBox.Location = New System.Drawing.Point(96, 120)
        Me._publishedByTextBox.Name = "_publishedByTextBox"
        Me._publishedByTextBox.ReadOnly = True
        Me._publishedByTextBox.Size = New System.Drawing.Size(336, 13)
        Me._publishedByTextBox.TabIndex = 7
        '
        '_publishedByLabel
        '
        Me._publishedByLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._publishedByLabel.Location = New System.Drawing.Point(8, 120)
        Me._publishedByLabel.Name = "_publishedByLabel"
        Me._publishedByLabel.Size = New System.Drawing.Size(72, 16)
        Me._publishedByLabel.TabIndex = 6
        Me._publishedByLabel.Text = "&Published by:"
        '
        '_versionTextBox
        '
        Me._versionTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._versionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._versionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._versionTextBox.Location = New System.Drawing.Point(96, 88)
        Me._versionTextBox.Name = "_versionTextBox"
        Me._versionTextBox.ReadOnly = True
        Me._versionTextBox.Size = New System.Drawing.Size(344, 13)
        Me._versionTextBox.TabIndex = 5
        '
        '_versionLabel
        '
        Me._versionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._versionLabel.Location = New System.Drawing.Point(8, 88)
        Me._versionLabel.Name = "_versionLabel"
        Me._versionLabel.Size = New System.Drawing.Size(72, 16)
        Me._versionLabel.TabIndex = 4
        Me._versionLabel.Text = "N&ew version:"
        '
        '_nameTextBox
        '
        Me._nameTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._nameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._nameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._nameTextBox.Location = New System.Drawing.Point(96, 24)
        Me._nameTextBox.Name = "_nameTextBox"
        Me._nameTextBox.ReadOnly = True
        Me._nameTextBox.Size = New System.Drawing.Size(336, 13)
        Me._nameTextBox.TabIndex = 1
        '
        '_nameLabel
        '
        Me._nameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._nameLabel.Location = New System.Drawing.Point(8, 24)
        Me._nameLabel.Name = "_nameLabel"
        Me._nameLabel.Size = New System.Drawing.Size(56, 16)
        Me._nameLabel.TabIndex = 0
        Me._nameLabel.Text = "&Name:"
        '
        '_effectiveDatePicker
        '
        Me._effectiveDatePicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._effectiveDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me._effectiveDatePicker.Location = New System.Drawing.Point(96, 152)
        Me._effectiveDatePicker.Name = "_effectiveDatePicker"
        Me._effectiveDatePicker.Size = New System.Drawing.Size(184, 20)
        Me._effectiveDatePicker.TabIndex = 9
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me._selectEvaluationMethodButton)
        Me.GroupBox1.Controls.Add(Me._selectRunTemplateButton)
        Me.GroupBox1.Controls.Add(Me._evaluationTemplateComboBox)
        Me.GroupBox1.Controls.Add(Me._runTemplateComboBox)
        Me.GroupBox1.Controls.Add(Me._evaluationTypeTextBox)
        Me.GroupBox1.Controls.Add(Me._runTypeTextBox)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 264)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 136)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "P&ublish"
        '
        '_selectEvaluationMethodButton
        '
        Me._selectEvaluationMethodButton.Location = New System.Drawing.Point(416, 82)
        Me._selectEvaluationMethodButton.Name = "_selectEvaluationMethodButton"
        Me._selectEvaluationMethodButton.Size = New System.Drawing.Size(24, 20)
        Me._selectEvaluationMethodButton.TabIndex = 9
        Me._selectEvaluationMethodButton.Text = "..."
        '
        '_selectRunTemplateButton
        '
        Me._selectRunTemplateButton.Location = New System.Drawing.Point(416, 56)
        Me._selectRunTemplateButton.Name = "_selectRunTemplateButton"
        Me._selectRunTemplateButton.Size = New System.Drawing.Size(24, 20)
        Me._selectRunTemplateButton.TabIndex = 5
        Me._selectRunTemplateButton.Text = "..."
        '
        '_evaluationTemplateComboBox
        '
        Me._evaluationTemplateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._evaluationTemplateComboBox.Location = New System.Drawing.Point(232, 82)
        Me._evaluationTemplateComboBox.Name = "_evaluationTemplateComboBox"
        Me._evaluationTemplateComboBox.Size = New System.Drawing.Size(184, 23)
        Me._evaluationTemplateComboBox.TabIndex = 8
        '
        '_runTemplateComboBox
        '
        Me._runTemplateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._runTemplateComboBox.Location = New System.Drawing.Point(232, 56)
        Me._runTemplateComboBox.Name = "_runTemplateComboBox"
        Me._runTemplateComboBox.Size = New System.Drawing.Size(184, 23)
        Me._runTemplateComboBox.TabIndex = 4
        '
        '_evaluationTypeTextBox
        '
        Me._evaluationTypeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._evaluationTypeTextBox.Location = New System.Drawing.Point(88, 82)
        Me._evaluationTypeTextBox.Name = "_evaluationTypeTextBox"
        Me._evaluationTypeTextBox.ReadOnly = True
        Me._evaluationTypeTextBox.Size = New System.Drawing.Size(144, 21)
        Me._evaluationTypeTextBox.TabIndex = 7
        '
        '_runTypeTextBox
        '
        Me._runTypeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._runTypeTextBox.Location = New System.Drawing.Point(88, 56)
        Me._runTypeTextBox.Name = "_runTypeTextBox"
        Me._runTypeTextBox.ReadOnly = True
        Me._runTypeTextBox.Size = New System.Drawing.Size(144, 21)
        Me._runTypeTextBox.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(8, 82)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Evaluation"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Run"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(88, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(232, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(208, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Template/Method"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_saveButton
        '
        Me._saveButton.Location = New System.Drawing.Point(304, 408)
        Me._saveButton.Name = "_saveButton"
        Me._saveButton.Size = New System.Drawing.Size(75, 23)
        Me._saveButton.TabIndex = 3
        Me._saveButton.Text = "&Save"
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(384, 408)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "Cancel"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 408)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'NewPublishedProcedureDialogBox
        '
        Me.AcceptButton = Me._saveButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(466, 440)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._saveButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._generalGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewPublishedProcedureDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Published Procedure"
        Me._generalGroupBox.ResumeLayout(False)
        Me._generalGroupBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#Region " WinForm Designer Variables and Properties "

    Private WithEvents _generalGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _nameLabel As System.Windows.Forms.Label
    Private WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _versionLabel As System.Windows.Forms.Label
    Private WithEvents _versionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _publishedByTextBox As System.Windows.Forms.TextBox
    Private WithEvents _publishedByLabel As System.Windows.Forms.Label
    Private WithEvents _effectiveDateLabel As System.Windows.Forms.Label
    Private WithEvents _effectiveDatePicker As System.Windows.Forms.DateTimePicker
    Private WithEvents _commentTextBox As System.Windows.Forms.TextBox
    Private WithEvents _commentLabel As System.Windows.Forms.Label
    Private WithEvents _saveButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _folderTextBox As System.Windows.Forms.TextBox
    Private WithEvents _folderLabel As System.Windows.Forms.Label
    Private WithEvents _evaluationTemplateComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _runTemplateComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _selectRunTemplateButton As System.Windows.Forms.Button
    Private WithEvents _selectEvaluationMethodButton As System.Windows.Forms.Button
    Private WithEvents _runTypeTextBox As System.Windows.Forms.TextBox
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents _evaluationTypeTextBox As System.Windows.Forms.TextBox
#End Region

End Class
