Partial Class S200StatusBar
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required designer variable.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _temperatureTimer As System.Windows.Forms.Timer
    Friend WithEvents _countdownTimer As System.Windows.Forms.Timer
    Friend WithEvents _statusStripLower As System.Windows.Forms.StatusStrip
    Friend WithEvents _lowerLeftLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _mainStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusStripUpper As System.Windows.Forms.StatusStrip
    Friend WithEvents _connectionLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _temperatureLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _runStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusStripNotconnected As System.Windows.Forms.StatusStrip
    Friend WithEvents _connectionLabelNotConnected As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _mainStatusLabelNotconnected As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _durationTimeStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _calculatedTimeStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _durationTimer As System.Windows.Forms.Timer


    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._temperatureTimer = New System.Windows.Forms.Timer(Me.components)
        Me._countdownTimer = New System.Windows.Forms.Timer(Me.components)
        Me._statusStripLower = New System.Windows.Forms.StatusStrip
        Me._lowerLeftLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._durationTimeStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._calculatedTimeStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._mainStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._statusStripUpper = New System.Windows.Forms.StatusStrip
        Me._connectionLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._temperatureLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._runStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me._statusStripNotconnected = New System.Windows.Forms.StatusStrip
        Me._connectionLabelNotConnected = New System.Windows.Forms.ToolStripStatusLabel
        Me._mainStatusLabelNotconnected = New System.Windows.Forms.ToolStripStatusLabel
        Me._durationTimer = New System.Windows.Forms.Timer(Me.components)
        Me._statusStripLower.SuspendLayout()
        Me._statusStripUpper.SuspendLayout()
        Me._statusStripNotconnected.SuspendLayout()
        Me.SuspendLayout()
        '
        '_statusStripLower
        '
        Me._statusStripLower.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._lowerLeftLabel, Me._durationTimeStatusLabel, Me._calculatedTimeStatusLabel, Me._mainStatusLabel})
        Me._statusStripLower.Location = New System.Drawing.Point(0, 24)
        Me._statusStripLower.Name = "_statusStripLower"
        Me._statusStripLower.Size = New System.Drawing.Size(684, 22)
        Me._statusStripLower.TabIndex = 7
        Me._statusStripLower.Text = "StatusStrip1"
        '
        '_lowerLeftLabel
        '
        Me._lowerLeftLabel.AutoSize = False
        Me._lowerLeftLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._lowerLeftLabel.Name = "_lowerLeftLabel"
        Me._lowerLeftLabel.Size = New System.Drawing.Size(338, 17)
        Me._lowerLeftLabel.Text = "Sample compartment temperature - current: 27 °C   set: 25 °C "
        Me._lowerLeftLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_durationTimeStatusLabel
        '
        Me._durationTimeStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._durationTimeStatusLabel.Name = "_durationTimeStatusLabel"
        Me._durationTimeStatusLabel.Size = New System.Drawing.Size(121, 17)
        Me._durationTimeStatusLabel.Text = "Run time: 1 h  1 min     "
        '
        '_calculatedTimeStatusLabel
        '
        Me._calculatedTimeStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._calculatedTimeStatusLabel.Name = "_calculatedTimeStatusLabel"
        Me._calculatedTimeStatusLabel.Size = New System.Drawing.Size(172, 17)
        Me._calculatedTimeStatusLabel.Text = "Extimated run time: 1 h 25 min     "
        '
        '_mainStatusLabel
        '
        Me._mainStatusLabel.Name = "_mainStatusLabel"
        Me._mainStatusLabel.Size = New System.Drawing.Size(7, 17)
        Me._mainStatusLabel.Spring = True
        Me._mainStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_statusStripUpper
        '
        Me._statusStripUpper.Dock = System.Windows.Forms.DockStyle.Top
        Me._statusStripUpper.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._connectionLabel, Me._temperatureLabel, Me._runStatusLabel})
        Me._statusStripUpper.Location = New System.Drawing.Point(0, 0)
        Me._statusStripUpper.Name = "_statusStripUpper"
        Me._statusStripUpper.Size = New System.Drawing.Size(684, 22)
        Me._statusStripUpper.SizingGrip = False
        Me._statusStripUpper.TabIndex = 8
        Me._statusStripUpper.Text = "StatusStrip2"
        '
        '_connectionLabel
        '
        Me._connectionLabel.AutoSize = False
        Me._connectionLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._connectionLabel.Name = "_connectionLabel"
        Me._connectionLabel.Size = New System.Drawing.Size(169, 17)
        Me._connectionLabel.Text = "Not connected"
        Me._connectionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_temperatureLabel
        '
        Me._temperatureLabel.AutoSize = False
        Me._temperatureLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._temperatureLabel.Name = "_temperatureLabel"
        Me._temperatureLabel.Size = New System.Drawing.Size(169, 17)
        Me._temperatureLabel.Text = "Current temperature: 26 °C"
        Me._temperatureLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_runStatusLabel
        '
        Me._runStatusLabel.Name = "_runStatusLabel"
        Me._runStatusLabel.Size = New System.Drawing.Size(331, 17)
        Me._runStatusLabel.Spring = True
        Me._runStatusLabel.Text = "Running method..."
        Me._runStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_statusStripNotconnected
        '
        Me._statusStripNotconnected.Dock = System.Windows.Forms.DockStyle.None
        Me._statusStripNotconnected.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._connectionLabelNotConnected, Me._mainStatusLabelNotconnected})
        Me._statusStripNotconnected.Location = New System.Drawing.Point(174, 11)
        Me._statusStripNotconnected.Name = "_statusStripNotconnected"
        Me._statusStripNotconnected.Size = New System.Drawing.Size(181, 22)
        Me._statusStripNotconnected.TabIndex = 9
        Me._statusStripNotconnected.Text = "Not connected"
        Me._statusStripNotconnected.Visible = False
        '
        '_connectionLabelNotConnected
        '
        Me._connectionLabelNotConnected.AutoSize = False
        Me._connectionLabelNotConnected.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me._connectionLabelNotConnected.Name = "_connectionLabelNotConnected"
        Me._connectionLabelNotConnected.Size = New System.Drawing.Size(164, 17)
        Me._connectionLabelNotConnected.Text = "Not connected"
        Me._connectionLabelNotConnected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_mainStatusLabelNotconnected
        '
        Me._mainStatusLabelNotconnected.Name = "_mainStatusLabelNotconnected"
        Me._mainStatusLabelNotconnected.Size = New System.Drawing.Size(2, 17)
        Me._mainStatusLabelNotconnected.Spring = True
        Me._mainStatusLabelNotconnected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_durationTimer
        '
        Me._durationTimer.Interval = 1000
        '
        'S200StatusBar
        '
        Me.Controls.Add(Me._statusStripNotconnected)
        Me.Controls.Add(Me._statusStripLower)
        Me.Controls.Add(Me._statusStripUpper)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "S200StatusBar"
        Me.Size = New System.Drawing.Size(684, 46)
        Me._statusStripLower.ResumeLayout(False)
        Me._statusStripLower.PerformLayout()
        Me._statusStripUpper.ResumeLayout(False)
        Me._statusStripUpper.PerformLayout()
        Me._statusStripNotconnected.ResumeLayout(False)
        Me._statusStripNotconnected.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
