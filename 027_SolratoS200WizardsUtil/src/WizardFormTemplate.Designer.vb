Partial Class WizardFormTemplate
    Inherits Solrato.Windows.Forms.CloseableBaseForm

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Friend WithEvents BackButton As System.Windows.Forms.Button
    Protected Friend WithEvents NextButton As System.Windows.Forms.Button
    Protected Friend WithEvents CloseButton As System.Windows.Forms.Button
    Protected Friend WithEvents wizardHelpButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.wizardHelpButton = New System.Windows.Forms.Button
        Me.BackButton = New System.Windows.Forms.Button
        Me.NextButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'wizardHelpButton
        '
        Me.wizardHelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.wizardHelpButton.Location = New System.Drawing.Point(10, 469)
        Me.wizardHelpButton.Name = "wizardHelpButton"
        Me.wizardHelpButton.TabIndex = 0
        Me.wizardHelpButton.Text = "&Help"
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Location = New System.Drawing.Point(517, 471)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.TabIndex = 1
        Me.BackButton.Text = "< &Back"
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(591, 471)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.TabIndex = 2
        Me.NextButton.Text = "&Next >"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(683, 471)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "&Close"
        '
        'WizardFormTemplate
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(762, 501)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.wizardHelpButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizardFormTemplate"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "WizardFormTemplate"
        Me.ResumeLayout(False)

End Sub

End Class
