Option Explicit On 
Option Strict On

Partial Class ReadOptionsDialog
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    Friend WithEvents _settingsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _detectorRowsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _rowChartTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _pixelChartTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _pixelChartUserControl As PixelChartUserControl
    Friend WithEvents _detectorRowsUserControl As DipCheck.DetectorRowsUserControl
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents _rowChartUserControl As DipCheck.RowChartUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._settingsTabControl = New System.Windows.Forms.TabControl
        Me._detectorRowsTabPage = New System.Windows.Forms.TabPage
        Me._detectorRowsUserControl = New DipCheck.DetectorRowsUserControl
        Me._pixelChartTabPage = New System.Windows.Forms.TabPage
        Me._pixelChartUserControl = New DipCheck.PixelChartUserControl
        Me._rowChartTabPage = New System.Windows.Forms.TabPage
        Me._rowChartUserControl = New DipCheck.RowChartUserControl
        Me._cancelButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._settingsTabControl.SuspendLayout()
        Me._detectorRowsTabPage.SuspendLayout()
        Me._pixelChartTabPage.SuspendLayout()
        Me._rowChartTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        '_settingsTabControl
        '
        Me._settingsTabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._settingsTabControl.Controls.Add(Me._detectorRowsTabPage)
        Me._settingsTabControl.Controls.Add(Me._pixelChartTabPage)
        Me._settingsTabControl.Controls.Add(Me._rowChartTabPage)
        Me._settingsTabControl.Location = New System.Drawing.Point(1, 2)
        Me._settingsTabControl.Name = "_settingsTabControl"
        Me._settingsTabControl.SelectedIndex = 0
        Me._settingsTabControl.Size = New System.Drawing.Size(637, 368)
        Me._settingsTabControl.TabIndex = 0
        '
        '_detectorRowsTabPage
        '
        Me._detectorRowsTabPage.Controls.Add(Me._detectorRowsUserControl)
        Me._detectorRowsTabPage.Location = New System.Drawing.Point(4, 22)
        Me._detectorRowsTabPage.Name = "_detectorRowsTabPage"
        Me._detectorRowsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me._detectorRowsTabPage.Size = New System.Drawing.Size(629, 342)
        Me._detectorRowsTabPage.TabIndex = 0
        Me._detectorRowsTabPage.Text = "Detector Rows"
        Me._detectorRowsTabPage.UseVisualStyleBackColor = True
        '
        '_detectorRowsUserControl
        '
        Me._detectorRowsUserControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._detectorRowsUserControl.Location = New System.Drawing.Point(3, 3)
        Me._detectorRowsUserControl.Name = "_detectorRowsUserControl"
        Me._detectorRowsUserControl.Size = New System.Drawing.Size(623, 336)
        Me._detectorRowsUserControl.TabIndex = 0
        '
        '_pixelChartTabPage
        '
        Me._pixelChartTabPage.Controls.Add(Me._pixelChartUserControl)
        Me._pixelChartTabPage.Location = New System.Drawing.Point(4, 22)
        Me._pixelChartTabPage.Name = "_pixelChartTabPage"
        Me._pixelChartTabPage.Size = New System.Drawing.Size(629, 302)
        Me._pixelChartTabPage.TabIndex = 2
        Me._pixelChartTabPage.Text = "Pixel Chart"
        Me._pixelChartTabPage.UseVisualStyleBackColor = True
        '
        '_pixelChartUserControl
        '
        Me._pixelChartUserControl.AutoSize = True
        Me._pixelChartUserControl.Location = New System.Drawing.Point(7, 3)
        Me._pixelChartUserControl.Name = "_pixelChartUserControl"
        Me._pixelChartUserControl.Size = New System.Drawing.Size(512, 185)
        Me._pixelChartUserControl.TabIndex = 0
        '
        '_rowChartTabPage
        '
        Me._rowChartTabPage.Controls.Add(Me._rowChartUserControl)
        Me._rowChartTabPage.Location = New System.Drawing.Point(4, 22)
        Me._rowChartTabPage.Name = "_rowChartTabPage"
        Me._rowChartTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me._rowChartTabPage.Size = New System.Drawing.Size(629, 302)
        Me._rowChartTabPage.TabIndex = 1
        Me._rowChartTabPage.Text = "Row Chart"
        Me._rowChartTabPage.UseVisualStyleBackColor = True
        '
        '_rowChartUserControl
        '
        Me._rowChartUserControl.AutoSize = True
        Me._rowChartUserControl.Location = New System.Drawing.Point(7, 3)
        Me._rowChartUserControl.Name = "_rowChartUserControl"
        Me._rowChartUserControl.Size = New System.Drawing.Size(512, 188)
        Me._rowChartUserControl.TabIndex = 0
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(561, 377)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 12
        Me._cancelButton.Text = "Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(469, 377)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 11
        Me._okButton.Text = "OK"
        '
        'ReadOptionsDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(645, 412)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._settingsTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReadOptionsDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Read Options"
        Me._settingsTabControl.ResumeLayout(False)
        Me._detectorRowsTabPage.ResumeLayout(False)
        Me._pixelChartTabPage.ResumeLayout(False)
        Me._pixelChartTabPage.PerformLayout()
        Me._rowChartTabPage.ResumeLayout(False)
        Me._rowChartTabPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
