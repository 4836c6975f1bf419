Partial Class LightIntensityDialog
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer Code"
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LightIntensityDialog))
        Me._lightLink = New AxBCOMLNKLib.AxBComLnk
        Me._intensityTextBox = New System.Windows.Forms.TextBox
        Me._intensityLabel1 = New System.Windows.Forms.Label
        Me._intensityLabel2 = New System.Windows.Forms.Label
        Me._setButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._restoreButton = New System.Windows.Forms.Button
        CType(Me._lightLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_lightLink
        '
        Me._lightLink.Enabled = True
        Me._lightLink.Location = New System.Drawing.Point(208, 0)
        Me._lightLink.Name = "_lightLink"
        Me._lightLink.OcxState = CType(resources.GetObject("_lightLink.OcxState"), System.Windows.Forms.AxHost.State)
        Me._lightLink.Size = New System.Drawing.Size(24, 23)
        Me._lightLink.TabIndex = 0
        '
        '_intensityTextBox
        '
        Me._intensityTextBox.Location = New System.Drawing.Point(70, 24)
        Me._intensityTextBox.Name = "_intensityTextBox"
        Me._intensityTextBox.Size = New System.Drawing.Size(100, 20)
        Me._intensityTextBox.TabIndex = 1
        '
        '_intensityLabel1
        '
        Me._intensityLabel1.Location = New System.Drawing.Point(6, 24)
        Me._intensityLabel1.Name = "_intensityLabel1"
        Me._intensityLabel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._intensityLabel1.Size = New System.Drawing.Size(56, 23)
        Me._intensityLabel1.TabIndex = 2
        Me._intensityLabel1.Text = "Intensity"
        '
        '_intensityLabel2
        '
        Me._intensityLabel2.Location = New System.Drawing.Point(174, 24)
        Me._intensityLabel2.Name = "_intensityLabel2"
        Me._intensityLabel2.Size = New System.Drawing.Size(32, 23)
        Me._intensityLabel2.TabIndex = 3
        Me._intensityLabel2.Text = "%"
        '
        '_setButton
        '
        Me._setButton.Location = New System.Drawing.Point(232, 16)
        Me._setButton.Name = "_setButton"
        Me._setButton.Size = New System.Drawing.Size(75, 23)
        Me._setButton.TabIndex = 2
        Me._setButton.Text = "&Set"
        '
        '_closeButton
        '
        Me._closeButton.CausesValidation = False
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(232, 96)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Text = "&Close"
        '
        '_restoreButton
        '
        Me._restoreButton.CausesValidation = False
        Me._restoreButton.Location = New System.Drawing.Point(232, 48)
        Me._restoreButton.Name = "_restoreButton"
        Me._restoreButton.Size = New System.Drawing.Size(75, 23)
        Me._restoreButton.TabIndex = 3
        Me._restoreButton.Text = "&Restore"
        '
        'LightIntensityDialog
        '
        Me.AcceptButton = Me._setButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(312, 125)
        Me.ControlBox = False
        Me.Controls.Add(Me._restoreButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._setButton)
        Me.Controls.Add(Me._intensityLabel2)
        Me.Controls.Add(Me._intensityLabel1)
        Me.Controls.Add(Me._intensityTextBox)
        Me.Controls.Add(Me._lightLink)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LightIntensityDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Light"
        CType(Me._lightLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents _lightLink As AxBCOMLNKLib.AxBComLnk
    Friend WithEvents _intensityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _intensityLabel1 As System.Windows.Forms.Label
    Friend WithEvents _intensityLabel2 As System.Windows.Forms.Label
    Friend WithEvents _setButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _restoreButton As System.Windows.Forms.Button

#End Region

End Class
