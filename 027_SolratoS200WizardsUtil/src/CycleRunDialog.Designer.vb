<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CycleRunDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Not (_cycleRunListView Is Nothing) Then
                _cycleRunListView.Dispose()
                _cycleRunListView = Nothing
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Designer Code"
    ' Required method for Designer support - do not modify
    ' the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
      Private Sub InitializeComponent()
        Me._panel = New System.Windows.Forms.Panel
        Me._closeButton = New System.Windows.Forms.Button
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._printButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_panel
        '
        Me._panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._panel.Location = New System.Drawing.Point(0, 1)
        Me._panel.Name = "_panel"
        Me._panel.Size = New System.Drawing.Size(402, 296)
        Me._panel.TabIndex = 0
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(324, 10)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 2
        Me._closeButton.Text = "&Close"
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._buttonsPanel.Controls.Add(Me._printButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(0, 303)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(402, 41)
        Me._buttonsPanel.TabIndex = 1
        '
        '_printButton
        '
        Me._printButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._printButton.Location = New System.Drawing.Point(84, 10)
        Me._printButton.Name = "_printButton"
        Me._printButton.Size = New System.Drawing.Size(75, 23)
        Me._printButton.TabIndex = 1
        Me._printButton.Text = "&Print"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(3, 10)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        'CycleRunDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 346)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._panel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(411, 380)
        Me.Name = "CycleRunDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cycle run list"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

    Protected WithEvents _panel As System.Windows.Forms.Panel
    Protected WithEvents _closeButton As System.Windows.Forms.Button
    Protected WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Protected WithEvents _helpButton As System.Windows.Forms.Button
    Protected WithEvents _printButton As System.Windows.Forms.Button

End Class
