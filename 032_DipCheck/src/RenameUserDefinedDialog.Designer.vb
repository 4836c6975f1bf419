Option Explicit On 
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenameUserDefinedDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._Item1Label = New System.Windows.Forms.Label
        Me._Item3Label = New System.Windows.Forms.Label
        Me._Item2Label = New System.Windows.Forms.Label
        Me._name1TextBox = New System.Windows.Forms.TextBox
        Me._name2TextBox = New System.Windows.Forms.TextBox
        Me._name3TextBox = New System.Windows.Forms.TextBox
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_Item1Label
        '
        Me._Item1Label.AutoSize = True
        Me._Item1Label.Location = New System.Drawing.Point(13, 13)
        Me._Item1Label.Name = "_Item1Label"
        Me._Item1Label.Size = New System.Drawing.Size(13, 13)
        Me._Item1Label.TabIndex = 0
        Me._Item1Label.Text = "1"
        '
        '_Item3Label
        '
        Me._Item3Label.AutoSize = True
        Me._Item3Label.Location = New System.Drawing.Point(13, 81)
        Me._Item3Label.Name = "_Item3Label"
        Me._Item3Label.Size = New System.Drawing.Size(13, 13)
        Me._Item3Label.TabIndex = 1
        Me._Item3Label.Text = "3"
        '
        '_Item2Label
        '
        Me._Item2Label.AutoSize = True
        Me._Item2Label.Location = New System.Drawing.Point(13, 47)
        Me._Item2Label.Name = "_Item2Label"
        Me._Item2Label.Size = New System.Drawing.Size(13, 13)
        Me._Item2Label.TabIndex = 2
        Me._Item2Label.Text = "2"
        '
        '_name1TextBox
        '
        Me._name1TextBox.Location = New System.Drawing.Point(33, 11)
        Me._name1TextBox.MaxLength = 20
        Me._name1TextBox.Name = "_name1TextBox"
        Me._name1TextBox.Size = New System.Drawing.Size(132, 20)
        Me._name1TextBox.TabIndex = 3
        '
        '_name2TextBox
        '
        Me._name2TextBox.Location = New System.Drawing.Point(33, 45)
        Me._name2TextBox.MaxLength = 20
        Me._name2TextBox.Name = "_name2TextBox"
        Me._name2TextBox.Size = New System.Drawing.Size(132, 20)
        Me._name2TextBox.TabIndex = 4
        '
        '_name3TextBox
        '
        Me._name3TextBox.Location = New System.Drawing.Point(33, 79)
        Me._name3TextBox.MaxLength = 20
        Me._name3TextBox.Name = "_name3TextBox"
        Me._name3TextBox.Size = New System.Drawing.Size(132, 20)
        Me._name3TextBox.TabIndex = 5
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(17, 118)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 6
        Me._okButton.Text = "OK"
        Me._okButton.UseVisualStyleBackColor = True
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(107, 118)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 7
        Me._cancelButton.Text = "Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'RenameUserDefinedDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(189, 149)
        Me.ControlBox = False
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._name3TextBox)
        Me.Controls.Add(Me._name2TextBox)
        Me.Controls.Add(Me._name1TextBox)
        Me.Controls.Add(Me._Item2Label)
        Me.Controls.Add(Me._Item3Label)
        Me.Controls.Add(Me._Item1Label)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RenameUserDefinedDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename User Defined"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#Region " Windows Form Designer generated fields "

    Friend WithEvents _Item1Label As System.Windows.Forms.Label
    Friend WithEvents _Item3Label As System.Windows.Forms.Label
    Friend WithEvents _Item2Label As System.Windows.Forms.Label
    Friend WithEvents _name1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents _name2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents _name3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
#End Region
End Class
