Partial Public Class DegasserFailureForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _iconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _failureInCycleLabel As System.Windows.Forms.Label
    Friend WithEvents _failureLabel As System.Windows.Forms.Label
    Friend WithEvents _helpButton As System.Windows.Forms.Button

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._okButton = New System.Windows.Forms.Button
        Me._failureInCycleLabel = New System.Windows.Forms.Label
        Me._iconPictureBox = New System.Windows.Forms.PictureBox
        Me._failureLabel = New System.Windows.Forms.Label
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(144, 56)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 0
        Me._okButton.Text = "OK"
        '
        '_failureInCycleLabel
        '
        Me._failureInCycleLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me._failureInCycleLabel.Location = New System.Drawing.Point(60, 12)
        Me._failureInCycleLabel.Name = "_failureInCycleLabel"
        Me._failureInCycleLabel.Size = New System.Drawing.Size(156, 36)
        Me._failureInCycleLabel.TabIndex = 1
        Me._failureInCycleLabel.Text = "Degasser failure in cycle: #"
        Me._failureInCycleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_iconPictureBox
        '
        Me._iconPictureBox.Location = New System.Drawing.Point(12, 12)
        Me._iconPictureBox.Name = "_iconPictureBox"
        Me._iconPictureBox.Size = New System.Drawing.Size(36, 36)
        Me._iconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._iconPictureBox.TabIndex = 2
        Me._iconPictureBox.TabStop = False
        '
        '_failureLabel
        '
        Me._failureLabel.Location = New System.Drawing.Point(60, 12)
        Me._failureLabel.Name = "_failureLabel"
        Me._failureLabel.Size = New System.Drawing.Size(156, 36)
        Me._failureLabel.TabIndex = 3
        Me._failureLabel.Text = "Degasser failure"
        Me._failureLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 56)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'DegasserFailureForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(230, 86)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._iconPictureBox)
        Me.Controls.Add(Me._failureInCycleLabel)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._failureLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DegasserFailureForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Degasser Failure"
        Me.ResumeLayout(False)

    End Sub

End Class
