Partial Class SimulatedCycleRunList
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

#Region "Windows Form Designer generated code"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Do not modify the following code with the code editor. The Windows Form Designer
    'can be modified by using the Windows Form Designer. 
    Friend WithEvents _label As System.Windows.Forms.Label
    Friend WithEvents _runListGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _blocksGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SolratoSplitter1 As SolratoSplitter
    Friend WithEvents _helpButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._runListGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._blocksGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._closeButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SolratoSplitter1 = New SolratoSplitter()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._label = New System.Windows.Forms.Label()
        CType(Me._runListGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_runListGridControl
        '
        Me._runListGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._runListGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._runListGridControl.Location = New System.Drawing.Point(342, 0)
        Me._runListGridControl.Name = "_runListGridControl"
        Me._runListGridControl.Size = New System.Drawing.Size(426, 321)
        Me._runListGridControl.SmartSizeBox = False
        Me._runListGridControl.TabIndex = 2
        Me._runListGridControl.Text = "_runListGridControl"
        '
        '_blocksGridControl
        '
        Me._blocksGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._blocksGridControl.Dock = System.Windows.Forms.DockStyle.Left
        Me._blocksGridControl.Location = New System.Drawing.Point(0, 0)
        Me._blocksGridControl.Name = "_blocksGridControl"
        Me._blocksGridControl.Size = New System.Drawing.Size(336, 321)
        Me._blocksGridControl.SmartSizeBox = False
        Me._blocksGridControl.TabIndex = 0
        Me._blocksGridControl.Text = "_blocksGridControl"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._closeButton.Location = New System.Drawing.Point(701, 358)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 2
        Me._closeButton.Text = "&Close"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me._runListGridControl)
        Me.Panel1.Controls.Add(Me.SolratoSplitter1)
        Me.Panel1.Controls.Add(Me._blocksGridControl)
        Me.Panel1.Location = New System.Drawing.Point(8, 31)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 321)
        Me.Panel1.TabIndex = 0
        '
        'SolratoSplitter1
        '
        Me.SolratoSplitter1.BorderStyle = SolratoSplitter.Border.None
        Me.SolratoSplitter1.Location = New System.Drawing.Point(336, 0)
        Me.SolratoSplitter1.Name = "SolratoSplitter1"
        Me.SolratoSplitter1.Size = New System.Drawing.Size(6, 321)
        Me.SolratoSplitter1.TabIndex = 1
        Me.SolratoSplitter1.TabStop = False
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 358)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_label
        '
        Me._label.AutoSize = True
        Me._label.Location = New System.Drawing.Point(8, 8)
        Me._label.Name = "_label"
        Me._label.Size = New System.Drawing.Size(653, 13)
        Me._label.TabIndex = 3
        Me._label.Text = "Enter the number of cycles you plan to run for each assay step in the left panel." & _
            " The list of cycles for the run is displayed in the right panel."
        '
        'SimulatedCycleRunList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(784, 393)
        Me.ControlBox = False
        Me.Controls.Add(Me._label)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "SimulatedCycleRunList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Simulated Cycle Run List"
        CType(Me._runListGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
