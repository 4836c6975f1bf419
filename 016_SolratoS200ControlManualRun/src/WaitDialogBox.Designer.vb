Partial Public Class WaitDialogBox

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

    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _waitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _waitTimer As System.Windows.Forms.Timer
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._okButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me._waitTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._waitTimer = New System.Windows.Forms.Timer(Me.components)
        Me._helpButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(154, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(154, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "OK"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(120, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "(s)"
        '
        '_waitTextBox
        '
        Me._waitTextBox.Location = New System.Drawing.Point(76, 8)
        Me._waitTextBox.MaxLength = 6
        Me._waitTextBox.Name = "_waitTextBox"
        Me._waitTextBox.Size = New System.Drawing.Size(40, 20)
        Me._waitTextBox.TabIndex = 1
        Me._waitTextBox.Text = "20"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 20)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "&Wait time:"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(154, 68)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 5
        Me._helpButton.Text = "&Help"
        '
        'WaitDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(234, 99)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me._waitTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WaitDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wait"
        Me.ResumeLayout(False)

    End Sub

End Class
