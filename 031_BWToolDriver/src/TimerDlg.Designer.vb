Partial Class TimerDlg
    Inherits BWToolDriver.TooldriverBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Public WithEvents TickTmr As System.Windows.Forms.Timer
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents TimeLbl As System.Windows.Forms.Label
    Public WithEvents TextLbl As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TimerDlg))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.TickTmr = New System.Windows.Forms.Timer(components)
        Me.Line1 = New System.Windows.Forms.Label
        Me.TimeLbl = New System.Windows.Forms.Label
        Me.TextLbl = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TickTmr
        '
        Me.TickTmr.Interval = 1
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(8, 88)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(296, 1)
        Me.Line1.TabIndex = 3
        '
        'TimeLbl
        '
        Me.TimeLbl.AutoSize = True
        Me.TimeLbl.BackColor = System.Drawing.SystemColors.Control
        Me.TimeLbl.Cursor = System.Windows.Forms.Cursors.Default
        Me.TimeLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TimeLbl.Location = New System.Drawing.Point(104, 112)
        Me.TimeLbl.Name = "TimeLbl"
        Me.TimeLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TimeLbl.Size = New System.Drawing.Size(0, 16)
        Me.TimeLbl.TabIndex = 1
        '
        'TextLbl
        '
        Me.TextLbl.AutoSize = True
        Me.TextLbl.BackColor = System.Drawing.SystemColors.Control
        Me.TextLbl.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextLbl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TextLbl.Location = New System.Drawing.Point(8, 8)
        Me.TextLbl.Name = "TextLbl"
        Me.TextLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextLbl.Size = New System.Drawing.Size(0, 16)
        Me.TextLbl.TabIndex = 0
        '
        'TimerDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(312, 213)
        Me.ControlBox = False
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.TimeLbl)
        Me.Controls.Add(Me.TextLbl)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TimerDlg"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub

End Class
