Partial Class MixedModeVariables
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _moveToRunMode As Button
    Private WithEvents _moveToMethodMode As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents _runModeVariablesGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents _methodModeVariablesGrid As Syncfusion.Windows.Forms.Grid.GridControl
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me._moveToMethodMode = New System.Windows.Forms.Button
        Me._moveToRunMode = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._methodModeVariablesGrid = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._runModeVariablesGrid = New Syncfusion.Windows.Forms.Grid.GridControl
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        CType(Me._methodModeVariablesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._runModeVariablesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(254, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Values for these variables are defined in the method."
        '
        '_moveToMethodMode
        '
        Me._moveToMethodMode.Location = New System.Drawing.Point(11, 89)
        Me._moveToMethodMode.Name = "_moveToMethodMode"
        Me._moveToMethodMode.Size = New System.Drawing.Size(70, 23)
        Me._moveToMethodMode.TabIndex = 1
        Me._moveToMethodMode.Text = "<<"
        '
        '_moveToRunMode
        '
        Me._moveToRunMode.Location = New System.Drawing.Point(11, 55)
        Me._moveToRunMode.Name = "_moveToRunMode"
        Me._moveToRunMode.Size = New System.Drawing.Size(71, 23)
        Me._moveToRunMode.TabIndex = 0
        Me._moveToRunMode.Text = ">>"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(253, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Values for these variables will be defined at run time."
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me._methodModeVariablesGrid)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(371, 301)
        Me.Panel1.TabIndex = 0
        '
        '_methodModeVariablesGrid
        '
        Me._methodModeVariablesGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._methodModeVariablesGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._methodModeVariablesGrid.Location = New System.Drawing.Point(9, 16)
        Me._methodModeVariablesGrid.Name = "_methodModeVariablesGrid"
        Me._methodModeVariablesGrid.Size = New System.Drawing.Size(356, 276)
        Me._methodModeVariablesGrid.SmartSizeBox = False
        Me._methodModeVariablesGrid.TabIndex = 1
        Me._methodModeVariablesGrid.Text = "GridControl1"
        '
        '_runModeVariablesGrid
        '
        Me._runModeVariablesGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._runModeVariablesGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._runModeVariablesGrid.Location = New System.Drawing.Point(6, 16)
        Me._runModeVariablesGrid.Name = "_runModeVariablesGrid"
        Me._runModeVariablesGrid.Size = New System.Drawing.Size(349, 276)
        Me._runModeVariablesGrid.SmartSizeBox = False
        Me._runModeVariablesGrid.TabIndex = 1
        Me._runModeVariablesGrid.Text = "GridControl2"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._moveToMethodMode)
        Me.Panel2.Controls.Add(Me._moveToRunMode)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(371, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(89, 301)
        Me.Panel2.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me._runModeVariablesGrid)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(460, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(364, 301)
        Me.Panel3.TabIndex = 2
        '
        'MixedModeVariables
        '
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "MixedModeVariables"
        Me.Size = New System.Drawing.Size(811, 301)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me._methodModeVariablesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._runModeVariablesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
