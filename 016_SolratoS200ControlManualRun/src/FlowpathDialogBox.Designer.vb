Partial Class FlowpathDialogBox
    Inherits Windows.Forms.CloseableBaseForm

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _flowpathAndDetectionUserControl As FlowpathAndDetectionUserControl
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._cancelButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._flowpathAndDetectionUserControl = New FlowpathAndDetectionUserControl
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(334, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._okButton.Location = New System.Drawing.Point(334, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 1
        Me._okButton.Text = "OK"
        '
        '_flowpathAndDetectionUserControl
        '
        Me._flowpathAndDetectionUserControl.DetectionMode = ""
        Me._flowpathAndDetectionUserControl.EditDetectionMode = False
        Me._flowpathAndDetectionUserControl.FlowPath = ""
        Me._flowpathAndDetectionUserControl.Location = New System.Drawing.Point(8, 4)
        Me._flowpathAndDetectionUserControl.Name = "_flowpathAndDetectionUserControl"
        Me._flowpathAndDetectionUserControl.Size = New System.Drawing.Size(324, 200)
        Me._flowpathAndDetectionUserControl.TabIndex = 0
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(334, 72)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 3
        Me._helpButton.Text = "&Help"
        '
        'FlowpathDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(414, 215)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._flowpathAndDetectionUserControl)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FlowpathDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Flow Path"
        Me.ResumeLayout(False)

    End Sub

End Class
