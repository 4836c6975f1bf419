Imports Solrato.ExceptionManagement

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetectorRowsUserControl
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
        Me._rowsListView = New System.Windows.Forms.ListView
        Me._selectedGroupMode = New System.Windows.Forms.ComboBox
        Me._subrowLabel = New System.Windows.Forms.Label
        Me._readingFormatGroupBox = New System.Windows.Forms.GroupBox
        Me._readRawDipsRadioButton = New System.Windows.Forms.RadioButton
        Me._readNormalizedDipsRadioButton = New System.Windows.Forms.RadioButton
        Me._readTypeGroupBox = New System.Windows.Forms.GroupBox
        Me._renameButton = New System.Windows.Forms.Button
        Me._readTypeSelectedRows3 = New System.Windows.Forms.RadioButton
        Me._readTypeSelectedRows2 = New System.Windows.Forms.RadioButton
        Me._userDefinedLabel = New System.Windows.Forms.Label
        Me._PredefinedLabel = New System.Windows.Forms.Label
        Me._readTypeRowsDuringRun = New System.Windows.Forms.RadioButton
        Me._readTypeSelectedRows1 = New System.Windows.Forms.RadioButton
        Me._readTypeIFCrows = New System.Windows.Forms.RadioButton
        Me._readTypeAllRows = New System.Windows.Forms.RadioButton
        Me._readingFormatGroupBox.SuspendLayout()
        Me._readTypeGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_rowsListView
        '
        Me._rowsListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._rowsListView.CheckBoxes = True
        Me._rowsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me._rowsListView.HideSelection = False
        Me._rowsListView.Location = New System.Drawing.Point(190, 6)
        Me._rowsListView.Name = "_rowsListView"
        Me._rowsListView.Size = New System.Drawing.Size(337, 323)
        Me._rowsListView.TabIndex = 4
        Me._rowsListView.UseCompatibleStateImageBehavior = False
        Me._rowsListView.View = System.Windows.Forms.View.List
        '
        '_selectedGroupMode
        '
        Me._selectedGroupMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._selectedGroupMode.Location = New System.Drawing.Point(124, 306)
        Me._selectedGroupMode.Name = "_selectedGroupMode"
        Me._selectedGroupMode.Size = New System.Drawing.Size(56, 21)
        Me._selectedGroupMode.TabIndex = 3
        '
        '_subrowLabel
        '
        Me._subrowLabel.Location = New System.Drawing.Point(14, 309)
        Me._subrowLabel.Name = "_subrowLabel"
        Me._subrowLabel.Size = New System.Drawing.Size(104, 23)
        Me._subrowLabel.TabIndex = 2
        Me._subrowLabel.Text = "Rows in each group"
        '
        '_readingFormatGroupBox
        '
        Me._readingFormatGroupBox.Controls.Add(Me._readRawDipsRadioButton)
        Me._readingFormatGroupBox.Controls.Add(Me._readNormalizedDipsRadioButton)
        Me._readingFormatGroupBox.Location = New System.Drawing.Point(6, 224)
        Me._readingFormatGroupBox.Name = "_readingFormatGroupBox"
        Me._readingFormatGroupBox.Size = New System.Drawing.Size(176, 72)
        Me._readingFormatGroupBox.TabIndex = 1
        Me._readingFormatGroupBox.TabStop = False
        Me._readingFormatGroupBox.Text = "Reading format"
        '
        '_readRawDipsRadioButton
        '
        Me._readRawDipsRadioButton.Checked = True
        Me._readRawDipsRadioButton.Location = New System.Drawing.Point(16, 16)
        Me._readRawDipsRadioButton.Name = "_readRawDipsRadioButton"
        Me._readRawDipsRadioButton.Size = New System.Drawing.Size(144, 24)
        Me._readRawDipsRadioButton.TabIndex = 0
        Me._readRawDipsRadioButton.TabStop = True
        Me._readRawDipsRadioButton.Text = "Read raw dips"
        '
        '_readNormalizedDipsRadioButton
        '
        Me._readNormalizedDipsRadioButton.Location = New System.Drawing.Point(16, 40)
        Me._readNormalizedDipsRadioButton.Name = "_readNormalizedDipsRadioButton"
        Me._readNormalizedDipsRadioButton.Size = New System.Drawing.Size(144, 24)
        Me._readNormalizedDipsRadioButton.TabIndex = 1
        Me._readNormalizedDipsRadioButton.Text = "Read normalized dips"
        '
        '_readTypeGroupBox
        '
        Me._readTypeGroupBox.Controls.Add(Me._renameButton)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeSelectedRows3)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeSelectedRows2)
        Me._readTypeGroupBox.Controls.Add(Me._userDefinedLabel)
        Me._readTypeGroupBox.Controls.Add(Me._PredefinedLabel)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeRowsDuringRun)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeSelectedRows1)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeIFCrows)
        Me._readTypeGroupBox.Controls.Add(Me._readTypeAllRows)
        Me._readTypeGroupBox.Location = New System.Drawing.Point(6, 0)
        Me._readTypeGroupBox.Name = "_readTypeGroupBox"
        Me._readTypeGroupBox.Size = New System.Drawing.Size(176, 216)
        Me._readTypeGroupBox.TabIndex = 0
        Me._readTypeGroupBox.TabStop = False
        Me._readTypeGroupBox.Text = "Row selection"
        '
        '_renameButton
        '
        Me._renameButton.Location = New System.Drawing.Point(95, 187)
        Me._renameButton.Name = "_renameButton"
        Me._renameButton.Size = New System.Drawing.Size(75, 23)
        Me._renameButton.TabIndex = 8
        Me._renameButton.Text = "Rename..."
        Me._renameButton.UseVisualStyleBackColor = True
        '
        '_readTypeSelectedRows3
        '
        Me._readTypeSelectedRows3.Location = New System.Drawing.Point(16, 160)
        Me._readTypeSelectedRows3.Name = "_readTypeSelectedRows3"
        Me._readTypeSelectedRows3.Size = New System.Drawing.Size(154, 24)
        Me._readTypeSelectedRows3.TabIndex = 7
        Me._readTypeSelectedRows3.Text = "3"
        '
        '_readTypeSelectedRows2
        '
        Me._readTypeSelectedRows2.Location = New System.Drawing.Point(16, 140)
        Me._readTypeSelectedRows2.Name = "_readTypeSelectedRows2"
        Me._readTypeSelectedRows2.Size = New System.Drawing.Size(154, 24)
        Me._readTypeSelectedRows2.TabIndex = 6
        Me._readTypeSelectedRows2.Text = "2"
        '
        '_userDefinedLabel
        '
        Me._userDefinedLabel.AutoSize = True
        Me._userDefinedLabel.Location = New System.Drawing.Point(7, 109)
        Me._userDefinedLabel.Name = "_userDefinedLabel"
        Me._userDefinedLabel.Size = New System.Drawing.Size(157, 13)
        Me._userDefinedLabel.TabIndex = 4
        Me._userDefinedLabel.Text = "——————— User defined ———————"
        '
        '_PredefinedLabel
        '
        Me._PredefinedLabel.AutoSize = True
        Me._PredefinedLabel.Location = New System.Drawing.Point(9, 23)
        Me._PredefinedLabel.Name = "_PredefinedLabel"
        Me._PredefinedLabel.Size = New System.Drawing.Size(154, 13)
        Me._PredefinedLabel.TabIndex = 0
        Me._PredefinedLabel.Text = "———————— Predefined ———————"
        '
        '_readTypeRowsDuringRun
        '
        Me._readTypeRowsDuringRun.Location = New System.Drawing.Point(16, 75)
        Me._readTypeRowsDuringRun.Name = "_readTypeRowsDuringRun"
        Me._readTypeRowsDuringRun.Size = New System.Drawing.Size(104, 24)
        Me._readTypeRowsDuringRun.TabIndex = 3
        Me._readTypeRowsDuringRun.Text = "During run"
        '
        '_readTypeSelectedRows1
        '
        Me._readTypeSelectedRows1.Location = New System.Drawing.Point(16, 120)
        Me._readTypeSelectedRows1.Name = "_readTypeSelectedRows1"
        Me._readTypeSelectedRows1.Size = New System.Drawing.Size(154, 24)
        Me._readTypeSelectedRows1.TabIndex = 5
        Me._readTypeSelectedRows1.Text = "1"
        '
        '_readTypeIFCrows
        '
        Me._readTypeIFCrows.Location = New System.Drawing.Point(16, 55)
        Me._readTypeIFCrows.Name = "_readTypeIFCrows"
        Me._readTypeIFCrows.Size = New System.Drawing.Size(104, 24)
        Me._readTypeIFCrows.TabIndex = 2
        Me._readTypeIFCrows.Text = "IFC"
        '
        '_readTypeAllRows
        '
        Me._readTypeAllRows.Location = New System.Drawing.Point(16, 35)
        Me._readTypeAllRows.Name = "_readTypeAllRows"
        Me._readTypeAllRows.Size = New System.Drawing.Size(104, 24)
        Me._readTypeAllRows.TabIndex = 1
        Me._readTypeAllRows.Text = "All"
        '
        'DetectorRowsUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._rowsListView)
        Me.Controls.Add(Me._selectedGroupMode)
        Me.Controls.Add(Me._subrowLabel)
        Me.Controls.Add(Me._readingFormatGroupBox)
        Me.Controls.Add(Me._readTypeGroupBox)
        Me.Name = "DetectorRowsUserControl"
        Me.Size = New System.Drawing.Size(533, 335)
        Me._readingFormatGroupBox.ResumeLayout(False)
        Me._readTypeGroupBox.ResumeLayout(False)
        Me._readTypeGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _rowsListView As System.Windows.Forms.ListView
    Friend WithEvents _selectedGroupMode As System.Windows.Forms.ComboBox
    Friend WithEvents _subrowLabel As System.Windows.Forms.Label
    Friend WithEvents _readingFormatGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _readRawDipsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _readNormalizedDipsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _readTypeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _readTypeRowsDuringRun As System.Windows.Forms.RadioButton
    Friend WithEvents _readTypeSelectedRows1 As System.Windows.Forms.RadioButton
    Friend WithEvents _readTypeIFCrows As System.Windows.Forms.RadioButton
    Friend WithEvents _readTypeAllRows As System.Windows.Forms.RadioButton
    Friend WithEvents _PredefinedLabel As System.Windows.Forms.Label
    Friend WithEvents _userDefinedLabel As System.Windows.Forms.Label
    Friend WithEvents _readTypeSelectedRows3 As System.Windows.Forms.RadioButton
    Friend WithEvents _readTypeSelectedRows2 As System.Windows.Forms.RadioButton
    Friend WithEvents _renameButton As System.Windows.Forms.Button

End Class
