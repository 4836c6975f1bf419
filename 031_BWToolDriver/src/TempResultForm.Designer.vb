<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TempResultForm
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
        Me.components = New System.ComponentModel.Container
        Me._richTextBox = New System.Windows.Forms.RichTextBox
        Me._closeButton = New System.Windows.Forms.Button
        Me._refreshButton = New System.Windows.Forms.Button
        Me._refreshInfoLabel = New System.Windows.Forms.Label
        Me._labelHideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        '_richTextBox
        '
        Me._richTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._richTextBox.Font = New System.Drawing.Font("Arial", 9.0!)
        Me._richTextBox.Location = New System.Drawing.Point(12, 12)
        Me._richTextBox.Name = "_richTextBox"
        Me._richTextBox.Size = New System.Drawing.Size(676, 612)
        Me._richTextBox.TabIndex = 0
        Me._richTextBox.Text = ""
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(610, 630)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 1
        Me._closeButton.Text = "Close"
        Me._closeButton.UseVisualStyleBackColor = True
        '
        '_refreshButton
        '
        Me._refreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._refreshButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me._refreshButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._refreshButton.Location = New System.Drawing.Point(464, 630)
        Me._refreshButton.Name = "_refreshButton"
        Me._refreshButton.Size = New System.Drawing.Size(91, 23)
        Me._refreshButton.TabIndex = 2
        Me._refreshButton.Text = "Refresh result"
        Me._refreshButton.UseVisualStyleBackColor = False
        '
        '_refreshInfoLabel
        '
        Me._refreshInfoLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._refreshInfoLabel.AutoSize = True
        Me._refreshInfoLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me._refreshInfoLabel.Location = New System.Drawing.Point(327, 635)
        Me._refreshInfoLabel.Name = "_refreshInfoLabel"
        Me._refreshInfoLabel.Size = New System.Drawing.Size(131, 13)
        Me._refreshInfoLabel.TabIndex = 3
        Me._refreshInfoLabel.Text = "Result has been refreshed"
        Me._refreshInfoLabel.Visible = False
        '
        '_labelHideTimer
        '
        Me._labelHideTimer.Interval = 5000
        '
        'TempResultForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(700, 665)
        Me.Controls.Add(Me._refreshInfoLabel)
        Me.Controls.Add(Me._refreshButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._richTextBox)
        Me.Name = "TempResultForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Temp Result From Tool"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _richTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _refreshButton As System.Windows.Forms.Button
    Friend WithEvents _refreshInfoLabel As System.Windows.Forms.Label
    Friend WithEvents _labelHideTimer As System.Windows.Forms.Timer
End Class
