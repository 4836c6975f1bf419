<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LedLastCurrentDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LedLastCurrentDialog))
        Me._ledLastCurrentLabel = New System.Windows.Forms.Label
        Me._ledLastCurrentTextBox = New System.Windows.Forms.TextBox
        Me._ledLastCurrentLink = New AxBCOMLNKLib.AxBComLnk
        Me._setButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._intervalLabel = New System.Windows.Forms.Label
        Me._infoTextLabel = New System.Windows.Forms.Label
        Me._infoTextGroupBox = New System.Windows.Forms.GroupBox
        CType(Me._ledLastCurrentLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._infoTextGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_ledLastCurrentLabel
        '
        Me._ledLastCurrentLabel.Location = New System.Drawing.Point(0, 102)
        Me._ledLastCurrentLabel.Name = "_ledLastCurrentLabel"
        Me._ledLastCurrentLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ledLastCurrentLabel.Size = New System.Drawing.Size(92, 23)
        Me._ledLastCurrentLabel.TabIndex = 3
        Me._ledLastCurrentLabel.Text = "Led Last Current"
        '
        '_ledLastCurrentTextBox
        '
        Me._ledLastCurrentTextBox.Location = New System.Drawing.Point(94, 99)
        Me._ledLastCurrentTextBox.Name = "_ledLastCurrentTextBox"
        Me._ledLastCurrentTextBox.Size = New System.Drawing.Size(94, 20)
        Me._ledLastCurrentTextBox.TabIndex = 4
        '
        '_ledLastCurrentLink
        '
        Me._ledLastCurrentLink.Enabled = True
        Me._ledLastCurrentLink.Location = New System.Drawing.Point(12, 150)
        Me._ledLastCurrentLink.Name = "_ledLastCurrentLink"
        Me._ledLastCurrentLink.OcxState = CType(resources.GetObject("_ledLastCurrentLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._ledLastCurrentLink.Size = New System.Drawing.Size(24, 23)
        Me._ledLastCurrentLink.TabIndex = 5
        '
        '_setButton
        '
        Me._setButton.Location = New System.Drawing.Point(256, 102)
        Me._setButton.Name = "_setButton"
        Me._setButton.Size = New System.Drawing.Size(75, 23)
        Me._setButton.TabIndex = 6
        Me._setButton.Text = "&Set"
        '
        '_closeButton
        '
        Me._closeButton.CausesValidation = False
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(256, 150)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 7
        Me._closeButton.Text = "&Close"
        '
        '_intervalLabel
        '
        Me._intervalLabel.Location = New System.Drawing.Point(194, 102)
        Me._intervalLabel.Name = "_intervalLabel"
        Me._intervalLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._intervalLabel.Size = New System.Drawing.Size(56, 23)
        Me._intervalLabel.TabIndex = 8
        Me._intervalLabel.Text = "(x-xxxx)"
        '
        '_infoTextLabel
        '
        Me._infoTextLabel.AutoSize = True
        Me._infoTextLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._infoTextLabel.Location = New System.Drawing.Point(6, 16)
        Me._infoTextLabel.Name = "_infoTextLabel"
        Me._infoTextLabel.Size = New System.Drawing.Size(307, 39)
        Me._infoTextLabel.TabIndex = 9
        Me._infoTextLabel.Text = "To restore light intensity to its original value, run Normalize or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "set led_last_current to the value of t" & _
            "he default_led_last_current " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "config entry."
        '
        '_infoTextGroupBox
        '
        Me._infoTextGroupBox.Controls.Add(Me._infoTextLabel)
        Me._infoTextGroupBox.Location = New System.Drawing.Point(3, 12)
        Me._infoTextGroupBox.Name = "_infoTextGroupBox"
        Me._infoTextGroupBox.Size = New System.Drawing.Size(338, 64)
        Me._infoTextGroupBox.TabIndex = 10
        Me._infoTextGroupBox.TabStop = False
        Me._infoTextGroupBox.Text = "Observe"
        '
        'LedLastCurrentDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(343, 181)
        Me.ControlBox = False
        Me.Controls.Add(Me._infoTextGroupBox)
        Me.Controls.Add(Me._intervalLabel)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._setButton)
        Me.Controls.Add(Me._ledLastCurrentLink)
        Me.Controls.Add(Me._ledLastCurrentTextBox)
        Me.Controls.Add(Me._ledLastCurrentLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LedLastCurrentDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Led Last Current"
        CType(Me._ledLastCurrentLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me._infoTextGroupBox.ResumeLayout(False)
        Me._infoTextGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _ledLastCurrentLabel As System.Windows.Forms.Label
    Friend WithEvents _ledLastCurrentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _ledLastCurrentLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _setButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _intervalLabel As System.Windows.Forms.Label
    Friend WithEvents _infoTextLabel As System.Windows.Forms.Label
    Friend WithEvents _infoTextGroupBox As System.Windows.Forms.GroupBox
End Class
