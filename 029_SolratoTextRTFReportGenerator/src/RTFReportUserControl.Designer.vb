Partial Public Class RTFReportUserControl
    Inherits System.Windows.Forms.UserControl

    'Control overrides dispose to clean up the component list.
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
    Friend WithEvents _mainImageList As System.Windows.Forms.ImageList
    Friend WithEvents _pageSetupDialog As System.Windows.Forms.PageSetupDialog
    Friend WithEvents _printDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents _mainToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents _saveToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _printToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _pageBrowserUserControl As PageBrowserUserControl
    Friend WithEvents _richTextBox As System.Windows.Forms.RichTextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RTFReportUserControl))
        Me._mainImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._pageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me._printDialog = New System.Windows.Forms.PrintDialog
        Me._mainToolBar = New System.Windows.Forms.ToolBar
        Me._saveToolBarButton = New System.Windows.Forms.ToolBarButton
        Me._printToolBarButton = New System.Windows.Forms.ToolBarButton
        Me._pageBrowserUserControl = New PageBrowserUserControl
        Me._richTextBox = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        '_mainImageList
        '
        Me._mainImageList.ImageStream = CType(resources.GetObject("_mainImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._mainImageList.TransparentColor = System.Drawing.Color.Magenta
        Me._mainImageList.Images.SetKeyName(0, "")
        Me._mainImageList.Images.SetKeyName(1, "")
        '
        '_mainToolBar
        '
        Me._mainToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me._saveToolBarButton, Me._printToolBarButton})
        Me._mainToolBar.DropDownArrows = True
        Me._mainToolBar.ImageList = Me._mainImageList
        Me._mainToolBar.Location = New System.Drawing.Point(0, 0)
        Me._mainToolBar.Name = "_mainToolBar"
        Me._mainToolBar.ShowToolTips = True
        Me._mainToolBar.Size = New System.Drawing.Size(484, 28)
        Me._mainToolBar.TabIndex = 1
        '
        '_saveToolBarButton
        '
        Me._saveToolBarButton.ImageIndex = 0
        Me._saveToolBarButton.Name = "_saveToolBarButton"
        '
        '_printToolBarButton
        '
        Me._printToolBarButton.ImageIndex = 1
        Me._printToolBarButton.Name = "_printToolBarButton"
        '
        '_pageBrowserUserControl
        '
        Me._pageBrowserUserControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._pageBrowserUserControl.Appearance = Solrato.Text.RTFReportGenerator.RTFReportAppearance.Normal
        Me._pageBrowserUserControl.CurrentPageNumber = 0
        Me._pageBrowserUserControl.Location = New System.Drawing.Point(60, 0)
        Me._pageBrowserUserControl.Name = "_pageBrowserUserControl"
        Me._pageBrowserUserControl.PageCount = 1
        Me._pageBrowserUserControl.Size = New System.Drawing.Size(420, 28)
        Me._pageBrowserUserControl.TabIndex = 2
        '
        '_richTextBox
        '
        Me._richTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._richTextBox.BackColor = System.Drawing.SystemColors.Window
        Me._richTextBox.Location = New System.Drawing.Point(0, 28)
        Me._richTextBox.Name = "_richTextBox"
        Me._richTextBox.ReadOnly = True
        Me._richTextBox.Size = New System.Drawing.Size(482, 442)
        Me._richTextBox.TabIndex = 3
        Me._richTextBox.Text = "_richTextBox"
        Me._richTextBox.WordWrap = False
        '
        'RTFReportUserControl
        '
        Me.Controls.Add(Me._richTextBox)
        Me.Controls.Add(Me._pageBrowserUserControl)
        Me.Controls.Add(Me._mainToolBar)
        Me.Name = "RTFReportUserControl"
        Me.Size = New System.Drawing.Size(484, 472)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
