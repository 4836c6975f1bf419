Imports System.Windows.Forms

Partial Class CancelPublicationDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._commentGroupBox = New System.Windows.Forms.GroupBox
        Me._commentTextBox = New System.Windows.Forms.TextBox
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._userLabel = New System.Windows.Forms.Label
        Me._userTextBox = New System.Windows.Forms.TextBox
        Me._helpButton = New System.Windows.Forms.Button
        Me._commentGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_commentGroupBox
        '
        Me._commentGroupBox.Controls.Add(Me._commentTextBox)
        Me._commentGroupBox.Location = New System.Drawing.Point(8, 32)
        Me._commentGroupBox.Name = "_commentGroupBox"
        Me._commentGroupBox.Size = New System.Drawing.Size(384, 144)
        Me._commentGroupBox.TabIndex = 0
        Me._commentGroupBox.TabStop = False
        Me._commentGroupBox.Text = "Comment"
        '
        '_commentTextBox
        '
        Me._commentTextBox.Location = New System.Drawing.Point(8, 24)
        Me._commentTextBox.Multiline = True
        Me._commentTextBox.Name = "_commentTextBox"
        Me._commentTextBox.Size = New System.Drawing.Size(368, 112)
        Me._commentTextBox.TabIndex = 0
        Me._commentTextBox.Text = ""
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(240, 184)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 2
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(320, 184)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 3
        Me._cancelButton.Text = "Cancel"
        '
        '_userLabel
        '
        Me._userLabel.Location = New System.Drawing.Point(8, 8)
        Me._userLabel.Name = "_userLabel"
        Me._userLabel.Size = New System.Drawing.Size(64, 23)
        Me._userLabel.TabIndex = 4
        Me._userLabel.Text = "User:"
        '
        '_userTextBox
        '
        Me._userTextBox.BackColor = System.Drawing.SystemColors.Control
        Me._userTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._userTextBox.Location = New System.Drawing.Point(72, 10)
        Me._userTextBox.Name = "_userTextBox"
        Me._userTextBox.ReadOnly = True
        Me._userTextBox.Size = New System.Drawing.Size(320, 13)
        Me._userTextBox.TabIndex = 5
        Me._userTextBox.Text = ""
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 184)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 1
        Me._helpButton.Text = "&Help"
        '
        'CancelPublicationDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(400, 216)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._userTextBox)
        Me.Controls.Add(Me._userLabel)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._commentGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CancelPublicationDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cancel Publication"
        Me._commentGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ' Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private WithEvents _commentGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _commentTextBox As System.Windows.Forms.TextBox
    Private WithEvents _userLabel As System.Windows.Forms.Label
    Private WithEvents _userTextBox As System.Windows.Forms.TextBox
    Private WithEvents _helpButton As System.Windows.Forms.Button

End Class
