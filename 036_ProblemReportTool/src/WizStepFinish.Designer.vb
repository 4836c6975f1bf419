Partial Class WizStepFinish

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _gbxFrame As System.Windows.Forms.GroupBox
    Friend WithEvents _sfdSaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _finishMessagePanel As System.Windows.Forms.Panel
    Friend WithEvents _reportFileNameTextbox As System.Windows.Forms.TextBox
    Friend WithEvents _saveButton As System.Windows.Forms.Button
    Friend WithEvents _previewButton As System.Windows.Forms.Button
    Friend WithEvents _printButton As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not _fontHeader Is Nothing Then
                _fontHeader.Dispose()
                _fontHeader = Nothing
            End If
            If Not _fontInstruction Is Nothing Then
                _fontInstruction.Dispose()
                _fontInstruction = Nothing
            End If
            If Not _bBlack Is Nothing Then
                _bBlack.Dispose()
                _bBlack = Nothing
            End If
            If Not _bBlue Is Nothing Then
                _bBlue.Dispose()
                _bBlue = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._gbxFrame = New System.Windows.Forms.GroupBox()
        Me._finishMessagePanel = New System.Windows.Forms.Panel()
        Me._reportFileNameTextbox = New System.Windows.Forms.TextBox()
        Me._saveButton = New System.Windows.Forms.Button()
        Me._previewButton = New System.Windows.Forms.Button()
        Me._printButton = New System.Windows.Forms.Button()
        Me._sfdSaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._gbxFrame.SuspendLayout()
        Me._finishMessagePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_gbxFrame
        '
        Me._gbxFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._gbxFrame.Controls.Add(Me._finishMessagePanel)
        Me._gbxFrame.Controls.Add(Me._saveButton)
        Me._gbxFrame.Controls.Add(Me._previewButton)
        Me._gbxFrame.Controls.Add(Me._printButton)
        Me._gbxFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._gbxFrame.Location = New System.Drawing.Point(0, 0)
        Me._gbxFrame.Name = "_gbxFrame"
        Me._gbxFrame.Size = New System.Drawing.Size(496, 232)
        Me._gbxFrame.TabIndex = 0
        Me._gbxFrame.TabStop = False
        Me._gbxFrame.Tag = "Completion"
        '
        '_finishMessagePanel
        '
        Me._finishMessagePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._finishMessagePanel.Controls.Add(Me._reportFileNameTextbox)
        Me._finishMessagePanel.Location = New System.Drawing.Point(8, 16)
        Me._finishMessagePanel.Name = "_finishMessagePanel"
        Me._finishMessagePanel.Size = New System.Drawing.Size(482, 180)
        Me._finishMessagePanel.TabIndex = 3
        '
        '_reportFileNameTextbox
        '
        Me._reportFileNameTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._reportFileNameTextbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._reportFileNameTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._reportFileNameTextbox.Location = New System.Drawing.Point(8, HEIGHT_INSTR_NOT_SAVED)
        Me._reportFileNameTextbox.Multiline = True
        Me._reportFileNameTextbox.Name = "_reportFileNameTextbox"
        Me._reportFileNameTextbox.ReadOnly = True
        Me._reportFileNameTextbox.Size = New System.Drawing.Size(466, 69)
        Me._reportFileNameTextbox.TabIndex = 0
        '
        '_saveButton
        '
        Me._saveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._saveButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._saveButton.Location = New System.Drawing.Point(8, 202)
        Me._saveButton.Name = "_saveButton"
        Me._saveButton.Size = New System.Drawing.Size(72, 24)
        Me._saveButton.TabIndex = 2
        Me._saveButton.Text = "&Save"
        Me._toolTip.SetToolTip(Me._saveButton, "Save the collected information to a problem report file")
        '
        '_previewButton
        '
        Me._previewButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._previewButton.Location = New System.Drawing.Point(86, 202)
        Me._previewButton.Name = "_previewButton"
        Me._previewButton.Size = New System.Drawing.Size(72, 24)
        Me._previewButton.TabIndex = 4
        Me._previewButton.Text = "Pre&view"
        Me._toolTip.SetToolTip(Me._previewButton, "Preview the problem report")
        '
        '_printButton
        '
        Me._printButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._printButton.Location = New System.Drawing.Point(164, 202)
        Me._printButton.Name = "_printButton"
        Me._printButton.Size = New System.Drawing.Size(72, 24)
        Me._printButton.TabIndex = 5
        Me._printButton.Text = "&Print"
        Me._toolTip.SetToolTip(Me._printButton, "Print the problem report")
        '
        'WizStepFinish
        '
        Me.Controls.Add(Me._gbxFrame)
        Me.Name = "WizStepFinish"
        Me.Size = New System.Drawing.Size(496, 232)
        Me.Tag = "Completion"
        Me._gbxFrame.ResumeLayout(False)
        Me._finishMessagePanel.ResumeLayout(False)
        Me._finishMessagePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
