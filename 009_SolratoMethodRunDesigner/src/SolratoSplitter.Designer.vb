Partial Class SolratoSplitter
    Inherits System.Windows.Forms.Splitter

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows.Forms Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows.Forms Form Designer
    'It can be modified using the Windows.Forms Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _imageList41x4 As System.Windows.Forms.ImageList
    Friend WithEvents _imageList4x41 As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SolratoSplitter))
        Me._imageList41x4 = New System.Windows.Forms.ImageList(Me.components)
        Me._imageList4x41 = New System.Windows.Forms.ImageList(Me.components)
        '
        '_imageList41x4
        '
        Me._imageList41x4.ImageSize = New System.Drawing.Size(41, 4)
        Me._imageList41x4.ImageStream = CType(resources.GetObject("_imageList41x4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList41x4.TransparentColor = System.Drawing.Color.Transparent
        '
        '_imageList4x41
        '
        Me._imageList4x41.ImageSize = New System.Drawing.Size(4, 41)
        Me._imageList4x41.ImageStream = CType(resources.GetObject("_imageList4x41.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList4x41.TransparentColor = System.Drawing.Color.Transparent

    End Sub

End Class
