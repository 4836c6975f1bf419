Partial Class TraceForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents _opacityTrackbar As System.Windows.Forms.TrackBar
    Friend WithEvents _aprogGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _mainMethodGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _gridSplitter As System.Windows.Forms.Splitter

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._aprogGrid = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._opacityTrackbar = New System.Windows.Forms.TrackBar()
        Me._mainMethodGrid = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._gridSplitter = New System.Windows.Forms.Splitter()
        CType(Me._aprogGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._opacityTrackbar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._mainMethodGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_aprogGrid
        '
        Me._aprogGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._aprogGrid.Location = New System.Drawing.Point(0, 80)
        Me._aprogGrid.Name = "_aprogGrid"
        Me._aprogGrid.Size = New System.Drawing.Size(328, 290)
        Me._aprogGrid.TabIndex = 16
        Me._aprogGrid.Text = "GridControl1"
        '
        '_opacityTrackbar
        '
        Me._opacityTrackbar.AutoSize = False
        Me._opacityTrackbar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._opacityTrackbar.Location = New System.Drawing.Point(0, 370)
        Me._opacityTrackbar.Minimum = 3
        Me._opacityTrackbar.Name = "_opacityTrackbar"
        Me._opacityTrackbar.Size = New System.Drawing.Size(328, 32)
        Me._opacityTrackbar.TabIndex = 17
        Me._opacityTrackbar.Value = 8
        '
        '_mainMethodGrid
        '
        Me._mainMethodGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me._mainMethodGrid.Location = New System.Drawing.Point(0, 0)
        Me._mainMethodGrid.Name = "_mainMethodGrid"
        Me._mainMethodGrid.Size = New System.Drawing.Size(328, 80)
        Me._mainMethodGrid.TabIndex = 18
        Me._mainMethodGrid.Text = "GridControl1"
        '
        '_gridSplitter
        '
        Me._gridSplitter.BackColor = System.Drawing.SystemColors.ScrollBar
        Me._gridSplitter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._gridSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me._gridSplitter.Location = New System.Drawing.Point(0, 80)
        Me._gridSplitter.Name = "_gridSplitter"
        Me._gridSplitter.Size = New System.Drawing.Size(328, 5)
        Me._gridSplitter.TabIndex = 19
        Me._gridSplitter.TabStop = False
        '
        'TraceForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(328, 402)
        Me.Controls.Add(Me._gridSplitter)
        Me.Controls.Add(Me._aprogGrid)
        Me.Controls.Add(Me._mainMethodGrid)
        Me.Controls.Add(Me._opacityTrackbar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TraceForm"
        Me.Opacity = 0.8
        Me.ShowInTaskbar = False
        Me.Text = "TraceForm"
        CType(Me._aprogGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._opacityTrackbar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._mainMethodGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
