Partial Class AdministratePublishedProceduresDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    '''<summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _newPublishedProcedureButton As System.Windows.Forms.Button
    Private WithEvents _openPublishedProcedureButton As System.Windows.Forms.Button
    Private WithEvents _publishedProceduresListView As System.Windows.Forms.ListView
    Private WithEvents _pathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _newFolderButton As System.Windows.Forms.Button
    Private WithEvents _upOneLevelButton As System.Windows.Forms.Button
    Private WithEvents _detailsButton As System.Windows.Forms.Button
    Private WithEvents _startButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _toolTip As System.Windows.Forms.ToolTip
    Private WithEvents _pathLabel As System.Windows.Forms.Label
    Private WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents _imageList As System.Windows.Forms.ImageList
    Private WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdministratePublishedProceduresDialogBox))
        Me._helpButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._openPublishedProcedureButton = New System.Windows.Forms.Button
        Me._newPublishedProcedureButton = New System.Windows.Forms.Button
        Me._publishedProceduresListView = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._newFolderButton = New System.Windows.Forms.Button
        Me._upOneLevelButton = New System.Windows.Forms.Button
        Me._pathLabel = New System.Windows.Forms.Label
        Me._pathComboBox = New System.Windows.Forms.ComboBox
        Me._detailsButton = New System.Windows.Forms.Button
        Me._startButton = New System.Windows.Forms.Button
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 338)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 5
        Me._helpButton.Text = "&Help"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(698, 338)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 10
        Me._closeButton.Text = "&Close"
        '
        '_openPublishedProcedureButton
        '
        Me._openPublishedProcedureButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._openPublishedProcedureButton.Location = New System.Drawing.Point(618, 338)
        Me._openPublishedProcedureButton.Name = "_openPublishedProcedureButton"
        Me._openPublishedProcedureButton.Size = New System.Drawing.Size(75, 23)
        Me._openPublishedProcedureButton.TabIndex = 9
        Me._openPublishedProcedureButton.Text = "&Open..."
        '
        '_newPublishedProcedureButton
        '
        Me._newPublishedProcedureButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._newPublishedProcedureButton.Location = New System.Drawing.Point(88, 338)
        Me._newPublishedProcedureButton.Name = "_newPublishedProcedureButton"
        Me._newPublishedProcedureButton.Size = New System.Drawing.Size(168, 23)
        Me._newPublishedProcedureButton.TabIndex = 6
        Me._newPublishedProcedureButton.Text = "&New Published Procedure..."
        '
        '_publishedProceduresListView
        '
        Me._publishedProceduresListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, _
                    Me.ColumnHeader2, _
                    Me.ColumnHeader3, _
                    Me.ColumnHeader4, _
                    Me.ColumnHeader5, _
                    Me.ColumnHeader6, _
                    Me.ColumnHeader7, _
                    Me.ColumnHeader8})
        Me._publishedProceduresListView.HideSelection = False
        Me._publishedProceduresListView.LabelEdit = True
        Me._publishedProceduresListView.Location = New System.Drawing.Point(8, 40)
        Me._publishedProceduresListView.Name = "_publishedProceduresListView"
        Me._publishedProceduresListView.Size = New System.Drawing.Size(760, 288)
        Me._publishedProceduresListView.SmallImageList = Me._imageList
        Me._publishedProceduresListView.TabIndex = 4
        Me._publishedProceduresListView.UseCompatibleStateImageBehavior = False
        Me._publishedProceduresListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 168
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "State"
        Me.ColumnHeader2.Width = 72
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Run Type"
        Me.ColumnHeader3.Width = 88
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Evaluation"
        Me.ColumnHeader4.Width = 76
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Approved By"
        Me.ColumnHeader5.Width = 108
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Version"
        Me.ColumnHeader6.Width = 52
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Effective Date"
        Me.ColumnHeader7.Width = 95
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Approved Date"
        Me.ColumnHeader8.Width = 95
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Empty
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "bpp 16x16.png")
        '
        '_newFolderButton
        '
        Me._newFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._newFolderButton.Image = CType(resources.GetObject("_newFolderButton.Image"), System.Drawing.Image)
        Me._newFolderButton.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me._newFolderButton.Location = New System.Drawing.Point(376, 8)
        Me._newFolderButton.Name = "_newFolderButton"
        Me._newFolderButton.Size = New System.Drawing.Size(24, 23)
        Me._newFolderButton.TabIndex = 3
        '
        '_upOneLevelButton
        '
        Me._upOneLevelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._upOneLevelButton.Image = CType(resources.GetObject("_upOneLevelButton.Image"), System.Drawing.Image)
        Me._upOneLevelButton.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me._upOneLevelButton.Location = New System.Drawing.Point(352, 8)
        Me._upOneLevelButton.Name = "_upOneLevelButton"
        Me._upOneLevelButton.Size = New System.Drawing.Size(24, 23)
        Me._upOneLevelButton.TabIndex = 2
        '
        '_pathLabel
        '
        Me._pathLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._pathLabel.Location = New System.Drawing.Point(8, 12)
        Me._pathLabel.Name = "_pathLabel"
        Me._pathLabel.Size = New System.Drawing.Size(48, 16)
        Me._pathLabel.TabIndex = 0
        Me._pathLabel.Text = "&Look in:"
        '
        '_pathComboBox
        '
        Me._pathComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._pathComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me._pathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._pathComboBox.Location = New System.Drawing.Point(64, 8)
        Me._pathComboBox.Name = "_pathComboBox"
        Me._pathComboBox.Size = New System.Drawing.Size(280, 21)
        Me._pathComboBox.TabIndex = 1
        '
        '_detailsButton
        '
        Me._detailsButton.Location = New System.Drawing.Point(440, 338)
        Me._detailsButton.Name = "_detailsButton"
        Me._detailsButton.Size = New System.Drawing.Size(75, 23)
        Me._detailsButton.TabIndex = 7
        Me._detailsButton.Text = "&Details..."
        '
        '_startButton
        '
        Me._startButton.Location = New System.Drawing.Point(520, 338)
        Me._startButton.Name = "_startButton"
        Me._startButton.Size = New System.Drawing.Size(75, 23)
        Me._startButton.TabIndex = 8
        Me._startButton.Text = "&Start"
        '
        'AdministratePublishedProceduresDialogBox
        '
        Me.AcceptButton = Me._openPublishedProcedureButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(778, 368)
        Me.Controls.Add(Me._startButton)
        Me.Controls.Add(Me._detailsButton)
        Me.Controls.Add(Me._newFolderButton)
        Me.Controls.Add(Me._upOneLevelButton)
        Me.Controls.Add(Me._pathLabel)
        Me.Controls.Add(Me._pathComboBox)
        Me.Controls.Add(Me._publishedProceduresListView)
        Me.Controls.Add(Me._newPublishedProcedureButton)
        Me.Controls.Add(Me._openPublishedProcedureButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._helpButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdministratePublishedProceduresDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Published Procedures"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
