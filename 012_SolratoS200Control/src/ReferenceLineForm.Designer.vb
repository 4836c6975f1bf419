Partial Class ReferenceLineForm
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  'Required by the Windows Form Designer
  Friend WithEvents _statusLabel As System.Windows.Forms.Label
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me._statusLabel = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    '_statusLabel
    '
    Me._statusLabel.Dock = System.Windows.Forms.DockStyle.Fill
    Me._statusLabel.Location = New System.Drawing.Point(0, 0)
    Me._statusLabel.Name = "_statusLabel"
    Me._statusLabel.Size = New System.Drawing.Size(106, 12)
    Me._statusLabel.TabIndex = 0
    Me._statusLabel.Text = "_statusLabel"
    '
    'ReferenceLineForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(106, 12)
    Me.Controls.Add(Me._statusLabel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ReferenceLineForm"
    Me.ShowInTaskbar = False
    Me.Text = "Reference Line"
    Me.ResumeLayout(False)

  End Sub

End Class
