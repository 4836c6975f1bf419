<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetectorViewUserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows.Forms Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.gridPanel = New System.Windows.Forms.Panel()
        Me.bottomBar = New System.Windows.Forms.Panel()
        Me.rightBar = New System.Windows.Forms.Panel()
        Me.gridToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'gridPanel
        '
        Me.gridPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPanel.Location = New System.Drawing.Point(0, 0)
        Me.gridPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.gridPanel.Name = "gridPanel"
        Me.gridPanel.Size = New System.Drawing.Size(488, 488)
        Me.gridPanel.TabIndex = 0
        '
        'bottomBar
        '
        Me.bottomBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bottomBar.BackColor = System.Drawing.Color.Firebrick
        Me.bottomBar.Location = New System.Drawing.Point(0, 488)
        Me.bottomBar.Margin = New System.Windows.Forms.Padding(0)
        Me.bottomBar.Name = "bottomBar"
        Me.bottomBar.Size = New System.Drawing.Size(488, 12)
        Me.bottomBar.TabIndex = 1
        '
        'rightBar
        '
        Me.rightBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rightBar.BackColor = System.Drawing.Color.Firebrick
        Me.rightBar.Location = New System.Drawing.Point(488, 0)
        Me.rightBar.Margin = New System.Windows.Forms.Padding(0)
        Me.rightBar.Name = "rightBar"
        Me.rightBar.Size = New System.Drawing.Size(12, 488)
        Me.rightBar.TabIndex = 2
        '
        'DetectorViewUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rightBar)
        Me.Controls.Add(Me.bottomBar)
        Me.Controls.Add(Me.gridPanel)
        Me.Name = "DetectorViewUserControl"
        Me.Size = New System.Drawing.Size(500, 500)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridPanel As System.Windows.Forms.Panel
    Friend WithEvents bottomBar As System.Windows.Forms.Panel
    Friend WithEvents rightBar As System.Windows.Forms.Panel
    Friend WithEvents gridToolTip As System.Windows.Forms.ToolTip

End Class
