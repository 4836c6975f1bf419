Partial Class WizStepWelcomeMoreInfo

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents _rtf As System.Windows.Forms.RichTextBox
    Friend WithEvents _btnClose As System.Windows.Forms.Button
    Friend WithEvents _versionLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._rtf = New System.Windows.Forms.RichTextBox
        Me._btnClose = New System.Windows.Forms.Button
        Me._versionLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        '_rtf
        '
        Me._rtf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._rtf.Location = New System.Drawing.Point(8, 8)
        Me._rtf.Name = "_rtf"
        Me._rtf.ReadOnly = True
        Me._rtf.Size = New System.Drawing.Size(488, 368)
        Me._rtf.TabIndex = 0
        Me._rtf.Text = ""
        '
        '_btnClose
        '
        Me._btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnClose.Location = New System.Drawing.Point(432, 384)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(64, 24)
        Me._btnClose.TabIndex = 1
        Me._btnClose.Text = "Close"
        '
        '_versionLabel
        '
        Me._versionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._versionLabel.Location = New System.Drawing.Point(8, 392)
        Me._versionLabel.Name = "_versionLabel"
        Me._versionLabel.Size = New System.Drawing.Size(416, 16)
        Me._versionLabel.TabIndex = 2
        Me._versionLabel.Text = "_versionLabel"
        '
        'WizStepWelcomeMoreInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 414)
        Me.Controls.Add(Me._versionLabel)
        Me.Controls.Add(Me._btnClose)
        Me.Controls.Add(Me._rtf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(200, 150)
        Me.Name = "WizStepWelcomeMoreInfo"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Software Problem Report Wizard - More Information"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
