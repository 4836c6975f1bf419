<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class selectTemplateDialogBoxControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(selectTemplateDialogBoxControl))
        Me._newFolderButton = New System.Windows.Forms.Button()
        Me._upOneLevelButton = New System.Windows.Forms.Button()
        Me._pathComboBox = New System.Windows.Forms.ComboBox()
        Me._myTemplatesListView = New System.Windows.Forms.ListView()
        Me._contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._renameMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._deleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._templatesImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._solratoTemplatesTreeView = New System.Windows.Forms.TreeView()
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._browseOpenLabel = New System.Windows.Forms.Label()
        Me._methodBuilderLabel = New System.Windows.Forms.Label()
        Me._myTemplatesOpenButton = New System.Windows.Forms.Button()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._browseFilesTreeView = New System.Windows.Forms.TreeView()
        Me._browseButton = New System.Windows.Forms.Button()
        Me._solratoTemplatesOpenButton = New System.Windows.Forms.Button()
        Me._contextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        '_newFolderButton
        '
        Me._newFolderButton.Image = CType(resources.GetObject("_newFolderButton.Image"), System.Drawing.Image)
        Me._newFolderButton.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me._newFolderButton.Location = New System.Drawing.Point(795, 638)
        Me._newFolderButton.Name = "_newFolderButton"
        Me._newFolderButton.Size = New System.Drawing.Size(28, 27)
        Me._newFolderButton.TabIndex = 25
        Me._newFolderButton.Visible = False
        '
        '_upOneLevelButton
        '
        Me._upOneLevelButton.Image = CType(resources.GetObject("_upOneLevelButton.Image"), System.Drawing.Image)
        Me._upOneLevelButton.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me._upOneLevelButton.Location = New System.Drawing.Point(1015, 591)
        Me._upOneLevelButton.Name = "_upOneLevelButton"
        Me._upOneLevelButton.Size = New System.Drawing.Size(28, 27)
        Me._upOneLevelButton.TabIndex = 24
        '
        '_pathComboBox
        '
        Me._pathComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me._pathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._pathComboBox.Location = New System.Drawing.Point(798, 591)
        Me._pathComboBox.Name = "_pathComboBox"
        Me._pathComboBox.Size = New System.Drawing.Size(211, 22)
        Me._pathComboBox.TabIndex = 23
        Me._pathComboBox.Visible = False
        '
        '_myTemplatesListView
        '
        Me._myTemplatesListView.ContextMenuStrip = Me._contextMenu
        Me._myTemplatesListView.HideSelection = False
        Me._myTemplatesListView.LabelEdit = True
        Me._myTemplatesListView.Location = New System.Drawing.Point(439, 34)
        Me._myTemplatesListView.MultiSelect = False
        Me._myTemplatesListView.Name = "_myTemplatesListView"
        Me._myTemplatesListView.Size = New System.Drawing.Size(790, 551)
        Me._myTemplatesListView.SmallImageList = Me._templatesImageList
        Me._myTemplatesListView.TabIndex = 26
        Me._myTemplatesListView.UseCompatibleStateImageBehavior = False
        Me._myTemplatesListView.View = System.Windows.Forms.View.Details
        '
        '_contextMenu
        '
        Me._contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._renameMenuItem, Me._deleteMenuItem})
        Me._contextMenu.Name = "_contextMenu"
        Me._contextMenu.Size = New System.Drawing.Size(118, 48)
        '
        '_renameMenuItem
        '
        Me._renameMenuItem.MergeIndex = 1
        Me._renameMenuItem.Name = "_renameMenuItem"
        Me._renameMenuItem.Size = New System.Drawing.Size(117, 22)
        Me._renameMenuItem.Text = "&Rename"
        '
        '_deleteMenuItem
        '
        Me._deleteMenuItem.MergeIndex = 2
        Me._deleteMenuItem.Name = "_deleteMenuItem"
        Me._deleteMenuItem.Size = New System.Drawing.Size(117, 22)
        Me._deleteMenuItem.Text = "&Delete..."
        '
        '_templatesImageList
        '
        Me._templatesImageList.ImageStream = CType(resources.GetObject("_templatesImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._templatesImageList.TransparentColor = System.Drawing.Color.Empty
        Me._templatesImageList.Images.SetKeyName(0, "")
        Me._templatesImageList.Images.SetKeyName(1, "")
        Me._templatesImageList.Images.SetKeyName(2, "select template 16x16.ico")
        Me._templatesImageList.Images.SetKeyName(3, "")
        Me._templatesImageList.Images.SetKeyName(4, "method 16x16.ico")
        '
        '_solratoTemplatesTreeView
        '
        Me._solratoTemplatesTreeView.HideSelection = False
        Me._solratoTemplatesTreeView.ImageIndex = 0
        Me._solratoTemplatesTreeView.ImageList = Me._templatesImageList
        Me._solratoTemplatesTreeView.Location = New System.Drawing.Point(8, 34)
        Me._solratoTemplatesTreeView.Name = "_solratoTemplatesTreeView"
        Me._solratoTemplatesTreeView.SelectedImageIndex = 0
        Me._solratoTemplatesTreeView.ShowPlusMinus = False
        Me._solratoTemplatesTreeView.ShowRootLines = False
        Me._solratoTemplatesTreeView.Size = New System.Drawing.Size(385, 551)
        Me._solratoTemplatesTreeView.TabIndex = 22
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Cyan
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        Me._imageList.Images.SetKeyName(4, "")
        Me._imageList.Images.SetKeyName(5, "")
        Me._imageList.Images.SetKeyName(6, "")
        Me._imageList.Images.SetKeyName(7, "")
        Me._imageList.Images.SetKeyName(8, "")
        Me._imageList.Images.SetKeyName(9, "")
        Me._imageList.Images.SetKeyName(10, "")
        Me._imageList.Images.SetKeyName(11, "")
        Me._imageList.Images.SetKeyName(12, "")
        Me._imageList.Images.SetKeyName(13, "")
        Me._imageList.Images.SetKeyName(14, "")
        Me._imageList.Images.SetKeyName(15, "")
        Me._imageList.Images.SetKeyName(16, "")
        Me._imageList.Images.SetKeyName(17, "")
        '
        '_browseOpenLabel
        '
        Me._browseOpenLabel.AutoSize = True
        Me._browseOpenLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me._browseOpenLabel.Location = New System.Drawing.Point(435, 11)
        Me._browseOpenLabel.Name = "_browseOpenLabel"
        Me._browseOpenLabel.Size = New System.Drawing.Size(107, 20)
        Me._browseOpenLabel.TabIndex = 20
        Me._browseOpenLabel.Text = "My Templates"
        '
        '_methodBuilderLabel
        '
        Me._methodBuilderLabel.AutoSize = True
        Me._methodBuilderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._methodBuilderLabel.Location = New System.Drawing.Point(4, 11)
        Me._methodBuilderLabel.Name = "_methodBuilderLabel"
        Me._methodBuilderLabel.Size = New System.Drawing.Size(141, 20)
        Me._methodBuilderLabel.TabIndex = 19
        Me._methodBuilderLabel.Text = "Solrato Templates"
        '
        '_myTemplatesOpenButton
        '
        Me._myTemplatesOpenButton.Enabled = False
        Me._myTemplatesOpenButton.Location = New System.Drawing.Point(1142, 591)
        Me._myTemplatesOpenButton.Name = "_myTemplatesOpenButton"
        Me._myTemplatesOpenButton.Size = New System.Drawing.Size(87, 27)
        Me._myTemplatesOpenButton.TabIndex = 31
        Me._myTemplatesOpenButton.Text = "&Open..."
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 641)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(87, 27)
        Me._helpButton.TabIndex = 27
        Me._helpButton.Text = "&Help"
        '
        '_browseFilesTreeView
        '
        Me._browseFilesTreeView.Location = New System.Drawing.Point(1126, 37)
        Me._browseFilesTreeView.Name = "_browseFilesTreeView"
        Me._browseFilesTreeView.Size = New System.Drawing.Size(125, 482)
        Me._browseFilesTreeView.TabIndex = 33
        Me._browseFilesTreeView.Visible = False
        '
        '_browseButton
        '
        Me._browseButton.Location = New System.Drawing.Point(1049, 591)
        Me._browseButton.Name = "_browseButton"
        Me._browseButton.Size = New System.Drawing.Size(87, 27)
        Me._browseButton.TabIndex = 34
        Me._browseButton.Text = "&Browse..."
        '
        '_solratoTemplatesOpenButton
        '
        Me._solratoTemplatesOpenButton.Enabled = False
        Me._solratoTemplatesOpenButton.Location = New System.Drawing.Point(306, 594)
        Me._solratoTemplatesOpenButton.Name = "_solratoTemplatesOpenButton"
        Me._solratoTemplatesOpenButton.Size = New System.Drawing.Size(87, 27)
        Me._solratoTemplatesOpenButton.TabIndex = 35
        Me._solratoTemplatesOpenButton.Text = "&Open..."
        '
        'selectTemplateDialogBoxControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._solratoTemplatesOpenButton)
        Me.Controls.Add(Me._browseButton)
        Me.Controls.Add(Me._browseFilesTreeView)
        Me.Controls.Add(Me._myTemplatesOpenButton)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._newFolderButton)
        Me.Controls.Add(Me._upOneLevelButton)
        Me.Controls.Add(Me._pathComboBox)
        Me.Controls.Add(Me._myTemplatesListView)
        Me.Controls.Add(Me._solratoTemplatesTreeView)
        Me.Controls.Add(Me._browseOpenLabel)
        Me.Controls.Add(Me._methodBuilderLabel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!)
        Me.Name = "selectTemplateDialogBoxControl"
        Me.Size = New System.Drawing.Size(1260, 681)
        Me._contextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents _newFolderButton As System.Windows.Forms.Button
    Private WithEvents _upOneLevelButton As System.Windows.Forms.Button

    Private WithEvents _pathComboBox As System.Windows.Forms.ComboBox

    Private WithEvents _myTemplatesListView As System.Windows.Forms.ListView

    Private WithEvents _solratoTemplatesTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _browseOpenLabel As System.Windows.Forms.Label
    Friend WithEvents _methodBuilderLabel As System.Windows.Forms.Label

    Private WithEvents _myTemplatesOpenButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _templatesImageList As System.Windows.Forms.ImageList
    Private WithEvents _contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _renameMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _deleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _imageList As System.Windows.Forms.ImageList
    Friend WithEvents _browseFilesTreeView As System.Windows.Forms.TreeView
    Private WithEvents _browseButton As System.Windows.Forms.Button
    Private WithEvents _solratoTemplatesOpenButton As System.Windows.Forms.Button
End Class
