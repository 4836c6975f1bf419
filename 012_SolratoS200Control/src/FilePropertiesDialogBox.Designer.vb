Partial Class FilePropertiesDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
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
    Private WithEvents _richTextBox As System.Windows.Forms.RichTextBox
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._richTextBox = New System.Windows.Forms.RichTextBox
        Me._closeButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_richTextBox
        '
        Me._richTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._richTextBox.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._richTextBox.Location = New System.Drawing.Point(8, 8)
        Me._richTextBox.Name = "_richTextBox"
        Me._richTextBox.ReadOnly = True
        Me._richTextBox.Size = New System.Drawing.Size(432, 440)
        Me._richTextBox.TabIndex = 1
        Me._richTextBox.Text = ""
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._closeButton.Location = New System.Drawing.Point(368, 456)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.TabIndex = 0
        Me._closeButton.Text = "&Close"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 456)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'FilePropertiesDialogBox
        '
        Me.AcceptButton = Me._closeButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(448, 492)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._richTextBox)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 500)
        Me.Name = "FilePropertiesDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "File Properties"
        Me.ResumeLayout(False)

    End Sub

End Class
