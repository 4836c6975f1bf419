Partial Class StaticRunModeVariables
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Private WithEvents _runModeVariablesGrid As Syncfusion.Windows.Forms.Grid.GridControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._runModeVariablesGrid = New Syncfusion.Windows.Forms.Grid.GridControl
        CType(Me._runModeVariablesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_runModeVariablesGrid
        '
        Me._runModeVariablesGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._runModeVariablesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._runModeVariablesGrid.Location = New System.Drawing.Point(0, 0)
        Me._runModeVariablesGrid.Name = "_runModeVariablesGrid"
        Me._runModeVariablesGrid.Size = New System.Drawing.Size(468, 372)
        Me._runModeVariablesGrid.SmartSizeBox = False
        Me._runModeVariablesGrid.TabIndex = 0
        Me._runModeVariablesGrid.Text = "GridControl1"
        '
        'StaticRunModeVariables
        '
        Me.Controls.Add(Me._runModeVariablesGrid)
        Me.Name = "StaticRunModeVariables"
        Me.Size = New System.Drawing.Size(468, 372)
        CType(Me._runModeVariablesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
