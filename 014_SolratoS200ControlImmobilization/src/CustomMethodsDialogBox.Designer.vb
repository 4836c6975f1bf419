Partial Class CustomMethodsDialogBox
    Inherits System.Windows.Forms.Form

    '''<summary>
    ''' Clean up any resources being used.
    '''</summary>
    ''' <param name="disposing"></param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomMethodsDialogBox))
        Me.Label1 = New System.Windows.Forms.Label
        Me._methodsListBox = New System.Windows.Forms.ListBox
        Me._copyMethodButton = New System.Windows.Forms.Button
        Me._deleteMethodButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me._methodListView = New System.Windows.Forms.ListView
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._newButton = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me._nameTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me._washButton = New System.Windows.Forms.Button
        Me._injectButton = New System.Windows.Forms.Button
        Me._mixButton = New System.Windows.Forms.Button
        Me._preConcButton = New System.Windows.Forms.Button
        Me._editButton = New System.Windows.Forms.Button
        Me._deleteButton = New System.Windows.Forms.Button
        Me._moveUpButton = New System.Windows.Forms.Button
        Me._moveDownButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Methods:"
        '
        '_methodsListBox
        '
        Me._methodsListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._methodsListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me._methodsListBox.Location = New System.Drawing.Point(60, 8)
        Me._methodsListBox.Name = "_methodsListBox"
        Me._methodsListBox.Size = New System.Drawing.Size(512, 134)
        Me._methodsListBox.TabIndex = 1
        '
        '_copyMethodButton
        '
        Me._copyMethodButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._copyMethodButton.Location = New System.Drawing.Point(580, 36)
        Me._copyMethodButton.Name = "_copyMethodButton"
        Me._copyMethodButton.Size = New System.Drawing.Size(75, 23)
        Me._copyMethodButton.TabIndex = 3
        Me._copyMethodButton.Text = "&Copy"
        '
        '_deleteMethodButton
        '
        Me._deleteMethodButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._deleteMethodButton.Location = New System.Drawing.Point(580, 64)
        Me._deleteMethodButton.Name = "_deleteMethodButton"
        Me._deleteMethodButton.Size = New System.Drawing.Size(75, 23)
        Me._deleteMethodButton.TabIndex = 4
        Me._deleteMethodButton.Text = "Delete"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 144)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(648, 4)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        '_methodListView
        '
        Me._methodListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._methodListView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._methodListView.FullRowSelect = True
        Me._methodListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me._methodListView.HideSelection = False
        Me._methodListView.LabelWrap = False
        Me._methodListView.Location = New System.Drawing.Point(8, 184)
        Me._methodListView.MultiSelect = False
        Me._methodListView.Name = "_methodListView"
        Me._methodListView.Size = New System.Drawing.Size(536, 328)
        Me._methodListView.SmallImageList = Me._imageList
        Me._methodListView.TabIndex = 8
        Me._methodListView.UseCompatibleStateImageBehavior = False
        Me._methodListView.View = System.Windows.Forms.View.Details
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Lime
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        Me._imageList.Images.SetKeyName(4, "")
        Me._imageList.Images.SetKeyName(5, "")
        Me._imageList.Images.SetKeyName(6, "")
        '
        '_newButton
        '
        Me._newButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._newButton.Location = New System.Drawing.Point(580, 8)
        Me._newButton.Name = "_newButton"
        Me._newButton.Size = New System.Drawing.Size(75, 23)
        Me._newButton.TabIndex = 2
        Me._newButton.Text = "&New"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 160)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 20)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Method n&ame:"
        '
        '_nameTextBox
        '
        Me._nameTextBox.Location = New System.Drawing.Point(84, 156)
        Me._nameTextBox.Name = "_nameTextBox"
        Me._nameTextBox.Size = New System.Drawing.Size(188, 20)
        Me._nameTextBox.TabIndex = 7
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Location = New System.Drawing.Point(556, 332)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(100, 4)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        '
        '_washButton
        '
        Me._washButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._washButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._washButton.ImageIndex = 4
        Me._washButton.ImageList = Me._imageList
        Me._washButton.Location = New System.Drawing.Point(555, 292)
        Me._washButton.Name = "_washButton"
        Me._washButton.Size = New System.Drawing.Size(100, 32)
        Me._washButton.TabIndex = 12
        Me._washButton.Text = "&Wash..."
        Me._washButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_injectButton
        '
        Me._injectButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._injectButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._injectButton.ImageIndex = 0
        Me._injectButton.ImageList = Me._imageList
        Me._injectButton.Location = New System.Drawing.Point(555, 220)
        Me._injectButton.Name = "_injectButton"
        Me._injectButton.Size = New System.Drawing.Size(100, 32)
        Me._injectButton.TabIndex = 10
        Me._injectButton.Text = "&Inject...     "
        Me._injectButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_mixButton
        '
        Me._mixButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._mixButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._mixButton.ImageIndex = 3
        Me._mixButton.ImageList = Me._imageList
        Me._mixButton.Location = New System.Drawing.Point(555, 256)
        Me._mixButton.Name = "_mixButton"
        Me._mixButton.Size = New System.Drawing.Size(100, 32)
        Me._mixButton.TabIndex = 11
        Me._mixButton.Text = "Mi&x && Inject...     "
        Me._mixButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_preConcButton
        '
        Me._preConcButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._preConcButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._preConcButton.ImageIndex = 2
        Me._preConcButton.ImageList = Me._imageList
        Me._preConcButton.Location = New System.Drawing.Point(555, 184)
        Me._preConcButton.Name = "_preConcButton"
        Me._preConcButton.Size = New System.Drawing.Size(100, 32)
        Me._preConcButton.TabIndex = 9
        Me._preConcButton.Text = "&Pre-conc..."
        Me._preConcButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_editButton
        '
        Me._editButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._editButton.Location = New System.Drawing.Point(555, 352)
        Me._editButton.Name = "_editButton"
        Me._editButton.Size = New System.Drawing.Size(100, 23)
        Me._editButton.TabIndex = 14
        Me._editButton.Text = "&Edit..."
        '
        '_deleteButton
        '
        Me._deleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._deleteButton.Location = New System.Drawing.Point(555, 380)
        Me._deleteButton.Name = "_deleteButton"
        Me._deleteButton.Size = New System.Drawing.Size(100, 23)
        Me._deleteButton.TabIndex = 15
        Me._deleteButton.Text = "Delete"
        '
        '_moveUpButton
        '
        Me._moveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveUpButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveUpButton.ImageIndex = 5
        Me._moveUpButton.ImageList = Me._imageList
        Me._moveUpButton.Location = New System.Drawing.Point(555, 412)
        Me._moveUpButton.Name = "_moveUpButton"
        Me._moveUpButton.Size = New System.Drawing.Size(100, 23)
        Me._moveUpButton.TabIndex = 16
        Me._moveUpButton.Text = "        Move &Up"
        Me._moveUpButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_moveDownButton
        '
        Me._moveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveDownButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._moveDownButton.ImageIndex = 6
        Me._moveDownButton.ImageList = Me._imageList
        Me._moveDownButton.Location = New System.Drawing.Point(555, 440)
        Me._moveDownButton.Name = "_moveDownButton"
        Me._moveDownButton.Size = New System.Drawing.Size(100, 23)
        Me._moveDownButton.TabIndex = 17
        Me._moveDownButton.Text = "        Move &Down"
        Me._moveDownButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(580, 524)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 20
        Me._cancelButton.Text = "Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(496, 524)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 19
        Me._okButton.Text = "OK"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 524)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 18
        Me._helpButton.Text = "&Help"
        '
        'CustomMethodsDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(664, 553)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._moveDownButton)
        Me.Controls.Add(Me._moveUpButton)
        Me.Controls.Add(Me._deleteButton)
        Me.Controls.Add(Me._editButton)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me._nameTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._newButton)
        Me.Controls.Add(Me._methodListView)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._deleteMethodButton)
        Me.Controls.Add(Me._copyMethodButton)
        Me.Controls.Add(Me._methodsListBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._preConcButton)
        Me.Controls.Add(Me._injectButton)
        Me.Controls.Add(Me._mixButton)
        Me.Controls.Add(Me._washButton)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(660, 460)
        Me.Name = "CustomMethodsDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Custom Methods"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _copyMethodButton As System.Windows.Forms.Button
    Private WithEvents _deleteMethodButton As System.Windows.Forms.Button
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents _methodsListBox As System.Windows.Forms.ListBox
    Private WithEvents _methodListView As System.Windows.Forms.ListView
    Private WithEvents _newButton As System.Windows.Forms.Button
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _imageList As System.Windows.Forms.ImageList
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents _washButton As System.Windows.Forms.Button
    Private WithEvents _injectButton As System.Windows.Forms.Button
    Private WithEvents _mixButton As System.Windows.Forms.Button
    Private WithEvents _preConcButton As System.Windows.Forms.Button
    Private WithEvents _editButton As System.Windows.Forms.Button
    Private WithEvents _deleteButton As System.Windows.Forms.Button
    Private WithEvents _moveUpButton As System.Windows.Forms.Button
    Private WithEvents _moveDownButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
End Class
