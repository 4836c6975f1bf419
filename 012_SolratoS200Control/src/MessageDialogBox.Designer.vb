Partial Class MessageDialogBox
  Inherits Solrato.Windows.Forms.CloseableBaseForm


  Friend WithEvents _iconPictureBox As System.Windows.Forms.PictureBox

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me._iconPictureBox = New System.Windows.Forms.PictureBox()
    Me.SuspendLayout()
    '
    '_iconPictureBox
    '
    Me._iconPictureBox.Location = New System.Drawing.Point(12, 24)
    Me._iconPictureBox.Name = "_iconPictureBox"
    Me._iconPictureBox.Size = New System.Drawing.Size(36, 36)
    Me._iconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me._iconPictureBox.TabIndex = 0
    Me._iconPictureBox.TabStop = False
    '
    'MessageDialogBox
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
    Me.ClientSize = New System.Drawing.Size(292, 197)
    Me.Controls.Add(Me._iconPictureBox)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "MessageDialogBox"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "MessageDialogBox"
    Me.ResumeLayout(False)

  End Sub

End Class
