Partial Class MethodForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components) Is Nothing Then
                components.Dispose()
            End If
            If Not (_runData) Is Nothing Then
                _runData.CloseFile()
                _runData = Nothing
            End If
            If Not (_instrumentManager) Is Nothing Then
                _instrumentManager = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
        _disposed = True
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _methodTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _mainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents _editPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _runPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _runMethodMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _prerunMethodMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _undoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _cutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _copyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _pasteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _deleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _selectAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _adjustMethodPopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _adjustMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _adjustSecondsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _servicePopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _rackBaseForPrerunMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _findMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _replaceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _commentSelectionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _uncommentSelectionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _saveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _saveAsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _filePopupMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _closeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents _fileSeparatorAfterCloseMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _editSeparator1MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _editSeparator2MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _editSeparator3MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _editSeparator4MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _editSeparator5MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _runSeparator1MenuItem As System.Windows.Forms.ToolStripSeparator


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MethodForm))
        Me._methodTextBox = New System.Windows.Forms.TextBox()
        Me._mainMenu = New System.Windows.Forms.MenuStrip()
        Me._filePopupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._closeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._saveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._saveAsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._editPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._undoMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._cutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._copyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._pasteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._deleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._adjustMethodPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._adjustMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._adjustSecondsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._findMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._replaceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._commentSelectionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._uncommentSelectionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._selectAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._runPopupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._runMethodMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._prerunMethodMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._servicePopupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._rackBaseForPrerunMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._fileSeparatorAfterCloseMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._editSeparator1MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._editSeparator2MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._editSeparator3MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._editSeparator4MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._editSeparator5MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._runSeparator1MenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me._mainMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        '_methodTextBox
        '
        Me._methodTextBox.AcceptsReturn = True
        Me._methodTextBox.AcceptsTab = True
        Me._methodTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._methodTextBox.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._methodTextBox.Location = New System.Drawing.Point(0, 0)
        Me._methodTextBox.MaxLength = 0
        Me._methodTextBox.Multiline = True
        Me._methodTextBox.Name = "_methodTextBox"
        Me._methodTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._methodTextBox.Size = New System.Drawing.Size(356, 345)
        Me._methodTextBox.TabIndex = 0
        Me._methodTextBox.WordWrap = False
        '
        '_mainMenu
        '
        Me._mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._filePopupMenuItem, Me._editPopupMenuItem, Me._runPopupMenuItem, Me._servicePopupMenuItem})
        Me._mainMenu.Location = New System.Drawing.Point(0, 0)
        Me._mainMenu.Name = "_mainMenu"
        Me._mainMenu.Size = New System.Drawing.Size(356, 24)
        Me._mainMenu.TabIndex = 1
        Me._mainMenu.Visible = False
        '
        '_filePopupMenuItem
        '
        Me._filePopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._closeMenuItem, Me._fileSeparatorAfterCloseMenuItem, Me._saveMenuItem, Me._saveAsMenuItem})
        Me._filePopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me._filePopupMenuItem.MergeIndex = 0
        Me._filePopupMenuItem.Name = "_filePopupMenuItem"
        Me._filePopupMenuItem.Size = New System.Drawing.Size(35, 20)
        Me._filePopupMenuItem.Text = "&File"
        '
        '_closeMenuItem
        '
        Me._closeMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._closeMenuItem.MergeIndex = 6
        Me._closeMenuItem.Name = "_closeMenuItem"
        Me._closeMenuItem.Size = New System.Drawing.Size(152, 22)
        Me._closeMenuItem.Text = "&Close"
        '
        '_saveMenuItem
        '
        Me._saveMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._saveMenuItem.MergeIndex = 8
        Me._saveMenuItem.Name = "_saveMenuItem"
        Me._saveMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me._saveMenuItem.Size = New System.Drawing.Size(152, 22)
        Me._saveMenuItem.Text = "&Save"
        '
        '_saveAsMenuItem
        '
        Me._saveAsMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._saveAsMenuItem.MergeIndex = 9
        Me._saveAsMenuItem.Name = "_saveAsMenuItem"
        Me._saveAsMenuItem.Size = New System.Drawing.Size(152, 22)
        Me._saveAsMenuItem.Text = "Save &As..."
        '
        '_editPopupMenuItem
        '
        Me._editPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._undoMenuItem, Me._editSeparator1MenuItem, Me._cutMenuItem, Me._copyMenuItem, Me._pasteMenuItem, Me._deleteMenuItem, Me._editSeparator2MenuItem, Me._adjustMethodPopupMenuItem, Me._editSeparator3MenuItem, Me._findMenuItem, Me._replaceMenuItem, Me._editSeparator4MenuItem, Me._commentSelectionMenuItem, Me._uncommentSelectionMenuItem, Me._editSeparator5MenuItem, Me._selectAllMenuItem})
        Me._editPopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._editPopupMenuItem.MergeIndex = 1
        Me._editPopupMenuItem.Name = "_editPopupMenuItem"
        Me._editPopupMenuItem.Size = New System.Drawing.Size(37, 20)
        Me._editPopupMenuItem.Text = "&Edit"
        '
        '_undoMenuItem
        '
        Me._undoMenuItem.MergeIndex = 0
        Me._undoMenuItem.Name = "_undoMenuItem"
        Me._undoMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me._undoMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._undoMenuItem.Text = "&Undo"
        '
        '_cutMenuItem
        '
        Me._cutMenuItem.MergeIndex = 2
        Me._cutMenuItem.Name = "_cutMenuItem"
        Me._cutMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me._cutMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._cutMenuItem.Text = "Cu&t"
        '
        '_copyMenuItem
        '
        Me._copyMenuItem.MergeIndex = 3
        Me._copyMenuItem.Name = "_copyMenuItem"
        Me._copyMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me._copyMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._copyMenuItem.Text = "&Copy"
        '
        '_pasteMenuItem
        '
        Me._pasteMenuItem.MergeIndex = 4
        Me._pasteMenuItem.Name = "_pasteMenuItem"
        Me._pasteMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me._pasteMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._pasteMenuItem.Text = "&Paste"
        '
        '_deleteMenuItem
        '
        Me._deleteMenuItem.MergeIndex = 5
        Me._deleteMenuItem.Name = "_deleteMenuItem"
        Me._deleteMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._deleteMenuItem.Text = "&Delete"
        '
        '_adjustMethodPopupMenuItem
        '
        Me._adjustMethodPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._adjustMinutesMenuItem, Me._adjustSecondsMenuItem})
        Me._adjustMethodPopupMenuItem.MergeIndex = 7
        Me._adjustMethodPopupMenuItem.Name = "_adjustMethodPopupMenuItem"
        Me._adjustMethodPopupMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._adjustMethodPopupMenuItem.Text = "(Service) &Adjust MDL Method"
        '
        '_adjustMinutesMenuItem
        '
        Me._adjustMinutesMenuItem.MergeIndex = 0
        Me._adjustMinutesMenuItem.Name = "_adjustMinutesMenuItem"
        Me._adjustMinutesMenuItem.Size = New System.Drawing.Size(171, 22)
        Me._adjustMinutesMenuItem.Text = "(Service) &Minutes"
        '
        '_adjustSecondsMenuItem
        '
        Me._adjustSecondsMenuItem.MergeIndex = 1
        Me._adjustSecondsMenuItem.Name = "_adjustSecondsMenuItem"
        Me._adjustSecondsMenuItem.Size = New System.Drawing.Size(171, 22)
        Me._adjustSecondsMenuItem.Text = "(Service) &Seconds"
        '
        '_findMenuItem
        '
        Me._findMenuItem.MergeIndex = 9
        Me._findMenuItem.Name = "_findMenuItem"
        Me._findMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me._findMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._findMenuItem.Text = "&Find..."
        '
        '_replaceMenuItem
        '
        Me._replaceMenuItem.MergeIndex = 10
        Me._replaceMenuItem.Name = "_replaceMenuItem"
        Me._replaceMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me._replaceMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._replaceMenuItem.Text = "&Replace..."
        '
        '_commentSelectionMenuItem
        '
        Me._commentSelectionMenuItem.MergeIndex = 12
        Me._commentSelectionMenuItem.Name = "_commentSelectionMenuItem"
        Me._commentSelectionMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me._commentSelectionMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._commentSelectionMenuItem.Text = "C&omment Selection"
        '
        '_uncommentSelectionMenuItem
        '
        Me._uncommentSelectionMenuItem.MergeIndex = 13
        Me._uncommentSelectionMenuItem.Name = "_uncommentSelectionMenuItem"
        Me._uncommentSelectionMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
        Me._uncommentSelectionMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._uncommentSelectionMenuItem.Text = "&Uncomment Selection"
        '
        '_selectAllMenuItem
        '
        Me._selectAllMenuItem.MergeIndex = 15
        Me._selectAllMenuItem.Name = "_selectAllMenuItem"
        Me._selectAllMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me._selectAllMenuItem.Size = New System.Drawing.Size(226, 22)
        Me._selectAllMenuItem.Text = "&Select All"
        '
        '_runPopupMenuItem
        '
        Me._runPopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._runSeparator1MenuItem, Me._runMethodMenuItem, Me._prerunMethodMenuItem})
        Me._runPopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me._runPopupMenuItem.MergeIndex = 2
        Me._runPopupMenuItem.Name = "_runPopupMenuItem"
        Me._runPopupMenuItem.Size = New System.Drawing.Size(38, 20)
        Me._runPopupMenuItem.Text = "&Run"
        '
        '_runMethodMenuItem
        '
        Me._runMethodMenuItem.MergeIndex = 1
        Me._runMethodMenuItem.Name = "_runMethodMenuItem"
        Me._runMethodMenuItem.Size = New System.Drawing.Size(269, 22)
        Me._runMethodMenuItem.Text = "(Service) R&un MDL Method"
        '
        '_prerunMethodMenuItem
        '
        Me._prerunMethodMenuItem.MergeIndex = 2
        Me._prerunMethodMenuItem.Name = "_prerunMethodMenuItem"
        Me._prerunMethodMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F5), System.Windows.Forms.Keys)
        Me._prerunMethodMenuItem.Size = New System.Drawing.Size(269, 22)
        Me._prerunMethodMenuItem.Text = "(Service) Prerun MDL Me&thod"
        '
        '_servicePopupMenuItem
        '
        Me._servicePopupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._rackBaseForPrerunMenuItem})
        Me._servicePopupMenuItem.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me._servicePopupMenuItem.MergeIndex = 3
        Me._servicePopupMenuItem.Name = "_servicePopupMenuItem"
        Me._servicePopupMenuItem.Size = New System.Drawing.Size(54, 20)
        Me._servicePopupMenuItem.Text = "&Service"
        '
        '_rackBaseForPrerunMenuItem
        '
        Me._rackBaseForPrerunMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._rackBaseForPrerunMenuItem.MergeIndex = 2
        Me._rackBaseForPrerunMenuItem.Name = "_rackBaseForPrerunMenuItem"
        Me._rackBaseForPrerunMenuItem.Size = New System.Drawing.Size(152, 22)
        Me._rackBaseForPrerunMenuItem.Text = "&Rack Base..."
        '
        '_fileSeparatorAfterCloseMenuItem
        '
        Me._fileSeparatorAfterCloseMenuItem.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me._fileSeparatorAfterCloseMenuItem.MergeIndex = 7
        Me._fileSeparatorAfterCloseMenuItem.Name = "_fileSeparatorAfterCloseMenuItem"
        Me._fileSeparatorAfterCloseMenuItem.Size = New System.Drawing.Size(149, 6)
        '
        '_editSeparator1MenuItem
        '
        Me._editSeparator1MenuItem.MergeIndex = 1
        Me._editSeparator1MenuItem.Name = "_editSeparator1MenuItem"
        Me._editSeparator1MenuItem.Size = New System.Drawing.Size(223, 6)
        '
        '_editSeparator2MenuItem
        '
        Me._editSeparator2MenuItem.MergeIndex = 6
        Me._editSeparator2MenuItem.Name = "_editSeparator2MenuItem"
        Me._editSeparator2MenuItem.Size = New System.Drawing.Size(223, 6)
        '
        '_editSeparator3MenuItem
        '
        Me._editSeparator3MenuItem.MergeIndex = 8
        Me._editSeparator3MenuItem.Name = "_editSeparator3MenuItem"
        Me._editSeparator3MenuItem.Size = New System.Drawing.Size(223, 6)
        '
        '_editSeparator4MenuItem
        '
        Me._editSeparator4MenuItem.MergeIndex = 11
        Me._editSeparator4MenuItem.Name = "_editSeparator4MenuItem"
        Me._editSeparator4MenuItem.Size = New System.Drawing.Size(223, 6)
        '
        '_editSeparator5MenuItem
        '
        Me._editSeparator5MenuItem.MergeIndex = 14
        Me._editSeparator5MenuItem.Name = "_editSeparator5MenuItem"
        Me._editSeparator5MenuItem.Size = New System.Drawing.Size(223, 6)
        '
        '_runSeparator1MenuItem
        '
        Me._runSeparator1MenuItem.MergeIndex = 0
        Me._runSeparator1MenuItem.Name = "_runSeparator1MenuItem"
        Me._runSeparator1MenuItem.Size = New System.Drawing.Size(266, 6)
        '
        'MethodForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(356, 345)
        Me.Controls.Add(Me._methodTextBox)
        Me.Controls.Add(Me._mainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me._mainMenu
        Me.Name = "MethodForm"
        Me.Text = "MethodForm"
        Me._mainMenu.ResumeLayout(False)
        Me._mainMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
