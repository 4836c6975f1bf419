Partial Class ScaleDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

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

    Friend WithEvents _xScaleAxisSettings As Solrato.S200.Control.ScaleAxisSettingsUserControl
    Friend WithEvents _yScaleAxisSettings As Solrato.S200.Control.ScaleAxisSettingsUserControl
    Friend WithEvents _rightScaleAxisSettings As Solrato.S200.Control.ScaleAxisSettingsUserControl
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._xScaleAxisSettings = New Solrato.S200.Control.ScaleAxisSettingsUserControl()
        Me._yScaleAxisSettings = New Solrato.S200.Control.ScaleAxisSettingsUserControl()
        Me._rightScaleAxisSettings = New Solrato.S200.Control.ScaleAxisSettingsUserControl()
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        '_xScaleAxisSettings
        '
        Me._xScaleAxisSettings.Location = New System.Drawing.Point(8, 4)
        Me._xScaleAxisSettings.MethodScaleAxisSettings = Nothing
        Me._xScaleAxisSettings.Name = "_xScaleAxisSettings"
        Me._xScaleAxisSettings.Size = New System.Drawing.Size(156, 208)
        Me._xScaleAxisSettings.TabIndex = 2
        Me._xScaleAxisSettings.TextCaption = "&X Axis Scale"
        Me._xScaleAxisSettings.UseTimeScale = False
        '
        '_yScaleAxisSettings
        '
        Me._yScaleAxisSettings.Location = New System.Drawing.Point(168, 4)
        Me._yScaleAxisSettings.MethodScaleAxisSettings = Nothing
        Me._yScaleAxisSettings.Name = "_yScaleAxisSettings"
        Me._yScaleAxisSettings.Size = New System.Drawing.Size(156, 208)
        Me._yScaleAxisSettings.TabIndex = 3
        Me._yScaleAxisSettings.TextCaption = "&Y Axis Scale"
        Me._yScaleAxisSettings.UseTimeScale = False
        '
        '_rightScaleAxisSettings
        '
        Me._rightScaleAxisSettings.Location = New System.Drawing.Point(328, 4)
        Me._rightScaleAxisSettings.MethodScaleAxisSettings = Nothing
        Me._rightScaleAxisSettings.Name = "_rightScaleAxisSettings"
        Me._rightScaleAxisSettings.Size = New System.Drawing.Size(156, 208)
        Me._rightScaleAxisSettings.TabIndex = 4
        Me._rightScaleAxisSettings.TextCaption = "&Right Axis Scale"
        Me._rightScaleAxisSettings.UseTimeScale = False
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(328, 220)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 7
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(408, 220)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 8
        Me._cancelButton.Text = "Cancel"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 220)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 6
        Me._helpButton.Text = "&Help"
        '
        'ScaleDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(490, 251)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._rightScaleAxisSettings)
        Me.Controls.Add(Me._yScaleAxisSettings)
        Me.Controls.Add(Me._xScaleAxisSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ScaleDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Scale"
        Me.ResumeLayout(False)

    End Sub

End Class
