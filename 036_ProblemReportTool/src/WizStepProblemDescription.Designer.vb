Partial Class WizStepProblemDescription

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _gbxFrame As System.Windows.Forms.GroupBox
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _problemDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents _problemDescriptionTextbox As System.Windows.Forms.TextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._gbxFrame = New System.Windows.Forms.GroupBox()
        Me._problemDescriptionTextbox = New System.Windows.Forms.TextBox()
        Me._problemDescriptionLabel = New System.Windows.Forms.Label()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._gbxFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        '_gbxFrame
        '
        Me._gbxFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._gbxFrame.Controls.Add(Me._problemDescriptionTextbox)
        Me._gbxFrame.Controls.Add(Me._problemDescriptionLabel)
        Me._gbxFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._gbxFrame.Location = New System.Drawing.Point(0, 0)
        Me._gbxFrame.Name = "_gbxFrame"
        Me._gbxFrame.Size = New System.Drawing.Size(544, 400)
        Me._gbxFrame.TabIndex = 0
        Me._gbxFrame.TabStop = False
        Me._gbxFrame.Tag = "Problem Description"
        '
        '_problemDescriptionTextbox
        '
        Me._problemDescriptionTextbox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._problemDescriptionTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._problemDescriptionTextbox.Location = New System.Drawing.Point(9, 35)
        Me._problemDescriptionTextbox.Multiline = True
        Me._problemDescriptionTextbox.Name = "_problemDescriptionTextbox"
        Me._problemDescriptionTextbox.Size = New System.Drawing.Size(511, 349)
        Me._problemDescriptionTextbox.TabIndex = 5
        Me._problemDescriptionTextbox.Tag = "Problem Description"
        Me._toolTip.SetToolTip(Me._problemDescriptionTextbox, "Please describe the problem so that it can be understood and reproduced by our tec" & _
                "hnicians")
        '
        '_problemDescriptionLabel
        '
        Me._problemDescriptionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._problemDescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._problemDescriptionLabel.Location = New System.Drawing.Point(6, 16)
        Me._problemDescriptionLabel.Name = "_problemDescriptionLabel"
        Me._problemDescriptionLabel.Size = New System.Drawing.Size(520, 16)
        Me._problemDescriptionLabel.TabIndex = 4
        Me._problemDescriptionLabel.Text = "Please describe the problem and how to reproduce it as closely as possible"
        '
        'WizStepProblemDescription
        '
        Me.Controls.Add(Me._gbxFrame)
        Me.Name = "WizStepProblemDescription"
        Me.Size = New System.Drawing.Size(544, 400)
        Me.Tag = "Problem Description"
        Me._gbxFrame.ResumeLayout(False)
        Me._gbxFrame.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
