Partial Friend Class VialMappingIssuesDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    ' Required by the Windows Form Designer.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _reasonsListBox As System.Windows.Forms.ListBox
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _iconPictureBox As System.Windows.Forms.PictureBox

    ' NOTE: The following procedure is required by the Windows Form Designer 
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me._reasonsListBox = New System.Windows.Forms.ListBox
        Me._helpButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._iconPictureBox = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(84, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The automatic vial mapping failed."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(84, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "&Reason(s):"
        '
        '_reasonsListBox
        '
        Me._reasonsListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._reasonsListBox.Location = New System.Drawing.Point(84, 48)
        Me._reasonsListBox.Name = "_reasonsListBox"
        Me._reasonsListBox.Size = New System.Drawing.Size(664, 212)
        Me._reasonsListBox.TabIndex = 2
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 268)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 3
        Me._helpButton.Text = "&Help"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._okButton.Location = New System.Drawing.Point(672, 268)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 4
        Me._okButton.Text = "OK"
        '
        '_iconPictureBox
        '
        Me._iconPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._iconPictureBox.Location = New System.Drawing.Point(0, 4)
        Me._iconPictureBox.Name = "_iconPictureBox"
        Me._iconPictureBox.Size = New System.Drawing.Size(84, 256)
        Me._iconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me._iconPictureBox.TabIndex = 5
        Me._iconPictureBox.TabStop = False
        '
        'VialMappingIssuesDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(756, 297)
        Me.Controls.Add(Me._iconPictureBox)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._reasonsListBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(268, 208)
        Me.Name = "VialMappingIssuesDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vial Mapping Failure"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
