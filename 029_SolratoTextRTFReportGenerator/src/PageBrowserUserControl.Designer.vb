Partial Public Class PageBrowserUserControl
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _pagesImageList As System.Windows.Forms.ImageList
    Friend WithEvents _pagesToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PageBrowserUserControl))
        Me._pagesImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._pagesToolBar = New System.Windows.Forms.ToolBar
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.SuspendLayout()
        '
        '_pagesImageList
        '
        Me._pagesImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me._pagesImageList.ImageStream = CType(resources.GetObject("_pagesImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._pagesImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        '_pagesToolBar
        '
        Me._pagesToolBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._pagesToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton1})
        Me._pagesToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me._pagesToolBar.DropDownArrows = True
        Me._pagesToolBar.ImageList = Me._pagesImageList
        Me._pagesToolBar.Location = New System.Drawing.Point(0, 0)
        Me._pagesToolBar.Name = "_pagesToolBar"
        Me._pagesToolBar.ShowToolTips = True
        Me._pagesToolBar.Size = New System.Drawing.Size(150, 28)
        Me._pagesToolBar.TabIndex = 1
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 0
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'PageBrowserUserControl
        '
        Me.Controls.Add(Me._pagesToolBar)
        Me.Name = "PageBrowserUserControl"
        Me.Size = New System.Drawing.Size(152, 28)
        Me.ResumeLayout(False)

    End Sub

End Class
