Option Strict On
Option Explicit On

Partial Class WashDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _solutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _addButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '------ DESIGNER START
        Me.Label1 = New System.Windows.Forms.Label
        Me._solutionTextBox = New System.Windows.Forms.TextBox
        Me._addButton = New System.Windows.Forms.Button
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Solution:"
        '
        '_solutionTextBox
        '
        Me._solutionTextBox.Location = New System.Drawing.Point(64, 8)
        Me._solutionTextBox.Name = "_solutionTextBox"
        Me._solutionTextBox.Size = New System.Drawing.Size(176, 20)
        Me._solutionTextBox.TabIndex = 1
        Me._solutionTextBox.Text = ""
        '
        '_addButton
        '
        Me._addButton.Location = New System.Drawing.Point(0, 8)
        Me._addButton.Name = "_addButton"
        Me._addButton.TabIndex = 1
        Me._addButton.Text = "&Add"
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._buttonsPanel.Controls.Add(Me._okButton)
        Me._buttonsPanel.Controls.Add(Me._cancelButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._addButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(248, 0)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(84, 100)
        Me._buttonsPanel.TabIndex = 2
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(0, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 0
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(0, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "Cancel"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(0, 68)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 3
        Me._helpButton.Text = "&Help"
        '
        'WashDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(330, 100)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._solutionTextBox)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WashDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wash"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

        '------ DESIGNER END
    End Sub
End Class
