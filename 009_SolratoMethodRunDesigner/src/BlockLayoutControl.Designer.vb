Imports Syncfusion.Windows.Forms.Grid

Partial Class BlockLayoutControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BlockLayoutControl))
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._blocksGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_blocksGridControl
        '
        Me._blocksGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._blocksGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._blocksGridControl.Location = New System.Drawing.Point(0, 0)
        Me._blocksGridControl.Name = "_blocksGridControl"
        Me._blocksGridControl.Size = New System.Drawing.Size(598, 328)
        Me._blocksGridControl.SmartSizeBox = False
        Me._blocksGridControl.TabIndex = 0
        Me._blocksGridControl.Text = "GridControl1"
        '
        '_imageList
        '
        Me._imageList.ImageSize = New System.Drawing.Size(16, 16)
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'BlockLayoutControl
        '
        Me.Controls.Add(Me._blocksGridControl)
        Me.Name = "BlockLayoutControl"
        Me.Size = New System.Drawing.Size(598, 328)
        CType(Me._blocksGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _blocksGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents _imageList As System.Windows.Forms.ImageList
End Class
