<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebugHelpForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DebugHelpForm))
        Me._refreshButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._blocksRadioButton = New System.Windows.Forms.RadioButton
        Me._cycleTypeRadioButton = New System.Windows.Forms.RadioButton
        Me._showReportPointsCheckBox = New System.Windows.Forms.CheckBox
        Me._globalSettingsRadioButton = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        '_refreshButton
        '
        Me._refreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._refreshButton.Location = New System.Drawing.Point(270, 410)
        Me._refreshButton.Name = "_refreshButton"
        Me._refreshButton.Size = New System.Drawing.Size(75, 23)
        Me._refreshButton.TabIndex = 1
        Me._refreshButton.Text = "Refresh"
        Me._refreshButton.UseVisualStyleBackColor = True
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.Location = New System.Drawing.Point(400, 410)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 2
        Me._closeButton.Text = "Close"
        Me._closeButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "View"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Location = New System.Drawing.Point(12, 31)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(463, 373)
        Me.Panel1.TabIndex = 3
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        Me._imageList.Images.SetKeyName(0, "Red.ico")
        '
        '_blocksRadioButton
        '
        Me._blocksRadioButton.AutoSize = True
        Me._blocksRadioButton.Location = New System.Drawing.Point(48, 7)
        Me._blocksRadioButton.Name = "_blocksRadioButton"
        Me._blocksRadioButton.Size = New System.Drawing.Size(57, 17)
        Me._blocksRadioButton.TabIndex = 7
        Me._blocksRadioButton.TabStop = True
        Me._blocksRadioButton.Text = "Blocks"
        Me._blocksRadioButton.UseVisualStyleBackColor = True
        '
        '_cycleTypeRadioButton
        '
        Me._cycleTypeRadioButton.AutoSize = True
        Me._cycleTypeRadioButton.Location = New System.Drawing.Point(136, 7)
        Me._cycleTypeRadioButton.Name = "_cycleTypeRadioButton"
        Me._cycleTypeRadioButton.Size = New System.Drawing.Size(83, 17)
        Me._cycleTypeRadioButton.TabIndex = 8
        Me._cycleTypeRadioButton.TabStop = True
        Me._cycleTypeRadioButton.Text = "Cycle Types"
        Me._cycleTypeRadioButton.UseVisualStyleBackColor = True
        '
        '_showReportPointsCheckBox
        '
        Me._showReportPointsCheckBox.AutoSize = True
        Me._showReportPointsCheckBox.Location = New System.Drawing.Point(361, 8)
        Me._showReportPointsCheckBox.Name = "_showReportPointsCheckBox"
        Me._showReportPointsCheckBox.Size = New System.Drawing.Size(114, 17)
        Me._showReportPointsCheckBox.TabIndex = 9
        Me._showReportPointsCheckBox.Text = "Show report points"
        Me._showReportPointsCheckBox.UseVisualStyleBackColor = True
        '
        '_globalSettingsRadioButton
        '
        Me._globalSettingsRadioButton.AutoSize = True
        Me._globalSettingsRadioButton.Location = New System.Drawing.Point(250, 7)
        Me._globalSettingsRadioButton.Name = "_globalSettingsRadioButton"
        Me._globalSettingsRadioButton.Size = New System.Drawing.Size(94, 17)
        Me._globalSettingsRadioButton.TabIndex = 10
        Me._globalSettingsRadioButton.TabStop = True
        Me._globalSettingsRadioButton.Text = "Global settings"
        Me._globalSettingsRadioButton.UseVisualStyleBackColor = True
        '
        'DebugHelpForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 445)
        Me.Controls.Add(Me._globalSettingsRadioButton)
        Me.Controls.Add(Me._showReportPointsCheckBox)
        Me.Controls.Add(Me._cycleTypeRadioButton)
        Me.Controls.Add(Me._blocksRadioButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._refreshButton)
        Me.Name = "DebugHelpForm"
        Me.Text = "DebugHelpForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _refreshButton As System.Windows.Forms.Button
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents _blocksRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _cycleTypeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _showReportPointsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _imageList As System.Windows.Forms.ImageList
    Friend WithEvents _globalSettingsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _infoTabControl As System.Windows.Forms.TabControl
End Class
