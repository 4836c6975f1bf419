Option Strict On
Option Explicit On 

Partial Class PreConcDialogBox

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose( disposing )
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _addButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._addButton = New System.Windows.Forms.Button
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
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
        Me._buttonsPanel.Location = New System.Drawing.Point(280, 0)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(84, 100)
        Me._buttonsPanel.TabIndex = 1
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
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(272, 76)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The preconcentration command is only used with aim for immobilized level."
        '
        'PreConcDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(362, 99)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._buttonsPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreConcDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preconcentration"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
