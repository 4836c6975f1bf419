<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InjectionSequenceGraphics
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InjectionSequenceGraphics))
        Me._dialogSequenceGrid = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        CType(Me._dialogSequenceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_dialogSequenceGrid
        '
        Me._dialogSequenceGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._dialogSequenceGrid.HScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        Me._dialogSequenceGrid.Location = New System.Drawing.Point(0, 0)
        Me._dialogSequenceGrid.Name = "_dialogSequenceGrid"
        Me._dialogSequenceGrid.Size = New System.Drawing.Size(190, 273)
        Me._dialogSequenceGrid.SmartSizeBox = False
        Me._dialogSequenceGrid.TabIndex = 1
        Me._dialogSequenceGrid.TabStop = False
        Me._dialogSequenceGrid.Text = "GridControl1"
        Me._dialogSequenceGrid.VScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        '
        'InjectionSequenceGraphics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._dialogSequenceGrid)
        Me.Name = "InjectionSequenceGraphics"
        Me.Size = New System.Drawing.Size(190, 273)
        CType(Me._dialogSequenceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _dialogSequenceGrid As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _imageList As System.Windows.Forms.ImageList

End Class
