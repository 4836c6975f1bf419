Partial Public Class WaitingForImportDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents _infoLabel As System.Windows.Forms.Label
    Private WithEvents _animationImageList As System.Windows.Forms.ImageList
    Friend WithEvents _animationPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents _animationAndPollTimer As System.Windows.Forms.Timer
    Friend WithEvents _cancelButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WaitingForImportDialogBox))
        Me._infoLabel = New System.Windows.Forms.Label
        Me._animationAndPollTimer = New System.Windows.Forms.Timer(Me.components)
        Me._animationImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._animationPictureBox = New System.Windows.Forms.PictureBox
        Me._cancelButton = New System.Windows.Forms.Button
        CType(Me._animationPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_infoLabel
        '
        Me._infoLabel.AutoSize = True
        Me._infoLabel.Location = New System.Drawing.Point(56, 20)
        Me._infoLabel.Name = "_infoLabel"
        Me._infoLabel.Size = New System.Drawing.Size(202, 13)
        Me._infoLabel.TabIndex = 0
        Me._infoLabel.Text = RACK_POSITOINS_INFO
        '
        '_animationAndPollTimer
        '
        Me._animationAndPollTimer.Enabled = True
        Me._animationAndPollTimer.Interval = 250
        '
        '_animationImageList
        '
        Me._animationImageList.ImageStream = CType(resources.GetObject("_animationImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._animationImageList.TransparentColor = System.Drawing.Color.Transparent
        Me._animationImageList.Images.SetKeyName(0, "")
        Me._animationImageList.Images.SetKeyName(1, "")
        Me._animationImageList.Images.SetKeyName(2, "")
        Me._animationImageList.Images.SetKeyName(3, "")
        Me._animationImageList.Images.SetKeyName(4, "")
        Me._animationImageList.Images.SetKeyName(5, "")
        Me._animationImageList.Images.SetKeyName(6, "")
        Me._animationImageList.Images.SetKeyName(7, "")
        Me._animationImageList.Images.SetKeyName(8, "")
        '
        '_animationPictureBox
        '
        Me._animationPictureBox.Location = New System.Drawing.Point(8, 16)
        Me._animationPictureBox.Name = "_animationPictureBox"
        Me._animationPictureBox.Size = New System.Drawing.Size(32, 32)
        Me._animationPictureBox.TabIndex = 1
        Me._animationPictureBox.TabStop = False
        '
        '_cancelButton
        '
        Me._cancelButton.Location = New System.Drawing.Point(112, 52)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "Cancel"
        '
        'WaitingForImportDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(298, 82)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._animationPictureBox)
        Me.Controls.Add(Me._infoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WaitingForImportDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = RACK_POSITIONS_DIALOG_TEXT
        CType(Me._animationPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
