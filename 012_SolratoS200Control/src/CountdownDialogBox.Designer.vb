Partial Class CountdownDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _countdownLabel As System.Windows.Forms.Label
    Friend WithEvents _countdownTimer As System.Windows.Forms.Timer
    Friend WithEvents _workTimer As System.Windows.Forms.Timer
    Friend WithEvents _frame1PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _frame2PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _frame3PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _animationTimer As System.Windows.Forms.Timer
    Friend WithEvents _animationPictureBox As System.Windows.Forms.PictureBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CountdownDialogBox))
        Me._countdownLabel = New System.Windows.Forms.Label
        Me._countdownTimer = New System.Windows.Forms.Timer(Me.components)
        Me._workTimer = New System.Windows.Forms.Timer(Me.components)
        Me._animationPictureBox = New System.Windows.Forms.PictureBox
        Me._frame1PictureBox = New System.Windows.Forms.PictureBox
        Me._frame2PictureBox = New System.Windows.Forms.PictureBox
        Me._frame3PictureBox = New System.Windows.Forms.PictureBox
        Me._animationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        '_countdownLabel
        '
        Me._countdownLabel.AutoSize = True
        Me._countdownLabel.Location = New System.Drawing.Point(52, 28)
        Me._countdownLabel.Name = "_countdownLabel"
        Me._countdownLabel.Size = New System.Drawing.Size(93, 16)
        Me._countdownLabel.TabIndex = 0
        Me._countdownLabel.Text = "_countdownLabel"
        '
        '_countdownTimer
        '
        Me._countdownTimer.Interval = 500
        '
        '_animationPictureBox
        '
        Me._animationPictureBox.Image = CType(resources.GetObject("_animationPictureBox.Image"), System.Drawing.Image)
        Me._animationPictureBox.Location = New System.Drawing.Point(12, 20)
        Me._animationPictureBox.Name = "_animationPictureBox"
        Me._animationPictureBox.Size = New System.Drawing.Size(32, 28)
        Me._animationPictureBox.TabIndex = 1
        Me._animationPictureBox.TabStop = False
        '
        '_frame1PictureBox
        '
        Me._frame1PictureBox.Image = CType(resources.GetObject("_frame1PictureBox.Image"), System.Drawing.Image)
        Me._frame1PictureBox.Location = New System.Drawing.Point(52, 52)
        Me._frame1PictureBox.Name = "_frame1PictureBox"
        Me._frame1PictureBox.Size = New System.Drawing.Size(32, 28)
        Me._frame1PictureBox.TabIndex = 2
        Me._frame1PictureBox.TabStop = False
        Me._frame1PictureBox.Visible = False
        '
        '_frame2PictureBox
        '
        Me._frame2PictureBox.Image = CType(resources.GetObject("_frame2PictureBox.Image"), System.Drawing.Image)
        Me._frame2PictureBox.Location = New System.Drawing.Point(84, 52)
        Me._frame2PictureBox.Name = "_frame2PictureBox"
        Me._frame2PictureBox.Size = New System.Drawing.Size(32, 28)
        Me._frame2PictureBox.TabIndex = 3
        Me._frame2PictureBox.TabStop = False
        Me._frame2PictureBox.Visible = False
        '
        '_frame3PictureBox
        '
        Me._frame3PictureBox.Image = CType(resources.GetObject("_frame3PictureBox.Image"), System.Drawing.Image)
        Me._frame3PictureBox.Location = New System.Drawing.Point(116, 52)
        Me._frame3PictureBox.Name = "_frame3PictureBox"
        Me._frame3PictureBox.Size = New System.Drawing.Size(32, 28)
        Me._frame3PictureBox.TabIndex = 4
        Me._frame3PictureBox.TabStop = False
        Me._frame3PictureBox.Visible = False
        '
        '_animationTimer
        '
        Me._animationTimer.Interval = 350
        '
        'CountdownDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(246, 79)
        Me.ControlBox = False
        Me.Controls.Add(Me._frame3PictureBox)
        Me.Controls.Add(Me._frame2PictureBox)
        Me.Controls.Add(Me._frame1PictureBox)
        Me.Controls.Add(Me._animationPictureBox)
        Me.Controls.Add(Me._countdownLabel)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.DockPadding.All = 16
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CountdownDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Solrato S200 Control Software"
        Me.ResumeLayout(False)

    End Sub

End Class
