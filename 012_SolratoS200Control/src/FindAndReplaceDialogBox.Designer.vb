Partial Class FindAndReplaceDialogBox
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------------------------------------
    ' Modify Dispose
    '----------------------------------------------------------------------------------------------------
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Methods - Component Designer"

    Friend WithEvents _findButton As System.Windows.Forms.Button
    Friend WithEvents _matchCaseCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _matchWholeWordCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _optionsPanel As System.Windows.Forms.Panel
    Friend WithEvents _expandDownImageList As System.Windows.Forms.ImageList
    Friend WithEvents _replaceDropDownButton As System.Windows.Forms.Button
    Friend WithEvents _replacePanel As System.Windows.Forms.Panel
    Friend WithEvents _replaceWithComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _closePanel As System.Windows.Forms.Panel
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _replaceWithLabel As System.Windows.Forms.Label
    Friend WithEvents _replaceButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents _replaceAllButton As System.Windows.Forms.Button
    Friend WithEvents _replaceButton As System.Windows.Forms.Button
    Friend WithEvents _findPanel As System.Windows.Forms.Panel
    Friend WithEvents _findWhatComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _findWhatLabel As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer

    '----------------------------------------------------------------------------------------------------
    ' Modify InitializeComponent
    '----------------------------------------------------------------------------------------------------
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FindAndReplaceDialogBox))
        Me._findButton = New System.Windows.Forms.Button
        Me._matchCaseCheckBox = New System.Windows.Forms.CheckBox
        Me._matchWholeWordCheckBox = New System.Windows.Forms.CheckBox
        Me._optionsPanel = New System.Windows.Forms.Panel
        Me._expandDownImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._replaceDropDownButton = New System.Windows.Forms.Button
        Me._replacePanel = New System.Windows.Forms.Panel
        Me._replaceWithComboBox = New System.Windows.Forms.ComboBox
        Me._replaceWithLabel = New System.Windows.Forms.Label
        Me._closePanel = New System.Windows.Forms.Panel
        Me._closeButton = New System.Windows.Forms.Button
        Me._replaceButtonsPanel = New System.Windows.Forms.Panel
        Me._replaceAllButton = New System.Windows.Forms.Button
        Me._replaceButton = New System.Windows.Forms.Button
        Me._findPanel = New System.Windows.Forms.Panel
        Me._findWhatComboBox = New System.Windows.Forms.ComboBox
        Me._findWhatLabel = New System.Windows.Forms.Label
        Me._optionsPanel.SuspendLayout()
        Me._replacePanel.SuspendLayout()
        Me._closePanel.SuspendLayout()
        Me._replaceButtonsPanel.SuspendLayout()
        Me._findPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_findButton
        '
        Me._findButton.Location = New System.Drawing.Point(372, 12)
        Me._findButton.Name = "_findButton"
        Me._findButton.Size = New System.Drawing.Size(88, 24)
        Me._findButton.TabIndex = 3
        Me._findButton.Text = "&Find Next"
        '
        '_matchCaseCheckBox
        '
        Me._matchCaseCheckBox.Location = New System.Drawing.Point(4, 4)
        Me._matchCaseCheckBox.Name = "_matchCaseCheckBox"
        Me._matchCaseCheckBox.Size = New System.Drawing.Size(148, 20)
        Me._matchCaseCheckBox.TabIndex = 0
        Me._matchCaseCheckBox.Text = "Match &case"
        '
        '_matchWholeWordCheckBox
        '
        Me._matchWholeWordCheckBox.Location = New System.Drawing.Point(4, 24)
        Me._matchWholeWordCheckBox.Name = "_matchWholeWordCheckBox"
        Me._matchWholeWordCheckBox.Size = New System.Drawing.Size(156, 20)
        Me._matchWholeWordCheckBox.TabIndex = 1
        Me._matchWholeWordCheckBox.Text = "Match whole &word"
        '
        '_optionsPanel
        '
        Me._optionsPanel.Controls.Add(Me._matchWholeWordCheckBox)
        Me._optionsPanel.Controls.Add(Me._matchCaseCheckBox)
        Me._optionsPanel.Location = New System.Drawing.Point(8, 84)
        Me._optionsPanel.Name = "_optionsPanel"
        Me._optionsPanel.Size = New System.Drawing.Size(196, 52)
        Me._optionsPanel.TabIndex = 2
        '
        '_expandDownImageList
        '
        Me._expandDownImageList.ImageSize = New System.Drawing.Size(13, 20)
        Me._expandDownImageList.ImageStream = CType(resources.GetObject("_expandDownImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._expandDownImageList.TransparentColor = System.Drawing.Color.Lime
        '
        '_replaceDropDownButton
        '
        Me._replaceDropDownButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._replaceDropDownButton.ImageIndex = 0
        Me._replaceDropDownButton.ImageList = Me._expandDownImageList
        Me._replaceDropDownButton.Location = New System.Drawing.Point(372, 40)
        Me._replaceDropDownButton.Name = "_replaceDropDownButton"
        Me._replaceDropDownButton.Size = New System.Drawing.Size(88, 24)
        Me._replaceDropDownButton.TabIndex = 4
        Me._replaceDropDownButton.Text = "&Replace"
        '
        '_replacePanel
        '
        Me._replacePanel.Controls.Add(Me._replaceWithComboBox)
        Me._replacePanel.Controls.Add(Me._replaceWithLabel)
        Me._replacePanel.Location = New System.Drawing.Point(8, 44)
        Me._replacePanel.Name = "_replacePanel"
        Me._replacePanel.Size = New System.Drawing.Size(356, 32)
        Me._replacePanel.TabIndex = 1
        '
        '_replaceWithComboBox
        '
        Me._replaceWithComboBox.Location = New System.Drawing.Point(76, 0)
        Me._replaceWithComboBox.Name = "_replaceWithComboBox"
        Me._replaceWithComboBox.Size = New System.Drawing.Size(280, 21)
        Me._replaceWithComboBox.TabIndex = 1
        Me._replaceWithComboBox.Text = "_replaceWithComboBox"
        '
        '_replaceWithLabel
        '
        Me._replaceWithLabel.Location = New System.Drawing.Point(0, 4)
        Me._replaceWithLabel.Name = "_replaceWithLabel"
        Me._replaceWithLabel.Size = New System.Drawing.Size(74, 20)
        Me._replaceWithLabel.TabIndex = 0
        Me._replaceWithLabel.Text = "Re&place with:"
        '
        '_closePanel
        '
        Me._closePanel.Controls.Add(Me._closeButton)
        Me._closePanel.Location = New System.Drawing.Point(380, 156)
        Me._closePanel.Name = "_closePanel"
        Me._closePanel.Size = New System.Drawing.Size(88, 36)
        Me._closePanel.TabIndex = 6
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._closeButton.Location = New System.Drawing.Point(0, 4)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(88, 24)
        Me._closeButton.TabIndex = 0
        Me._closeButton.Text = "&Close"
        '
        '_replaceButtonsPanel
        '
        Me._replaceButtonsPanel.Controls.Add(Me._replaceAllButton)
        Me._replaceButtonsPanel.Controls.Add(Me._replaceButton)
        Me._replaceButtonsPanel.Location = New System.Drawing.Point(268, 108)
        Me._replaceButtonsPanel.Name = "_replaceButtonsPanel"
        Me._replaceButtonsPanel.Size = New System.Drawing.Size(88, 56)
        Me._replaceButtonsPanel.TabIndex = 5
        '
        '_replaceAllButton
        '
        Me._replaceAllButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._replaceAllButton.Location = New System.Drawing.Point(0, 32)
        Me._replaceAllButton.Name = "_replaceAllButton"
        Me._replaceAllButton.Size = New System.Drawing.Size(88, 24)
        Me._replaceAllButton.TabIndex = 1
        Me._replaceAllButton.Text = "Replace &All"
        '
        '_replaceButton
        '
        Me._replaceButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._replaceButton.Location = New System.Drawing.Point(0, 4)
        Me._replaceButton.Name = "_replaceButton"
        Me._replaceButton.Size = New System.Drawing.Size(88, 24)
        Me._replaceButton.TabIndex = 0
        Me._replaceButton.Text = "&Replace"
        '
        '_findPanel
        '
        Me._findPanel.Controls.Add(Me._findWhatComboBox)
        Me._findPanel.Controls.Add(Me._findWhatLabel)
        Me._findPanel.Location = New System.Drawing.Point(8, 12)
        Me._findPanel.Name = "_findPanel"
        Me._findPanel.Size = New System.Drawing.Size(356, 32)
        Me._findPanel.TabIndex = 0
        '
        '_findWhatComboBox
        '
        Me._findWhatComboBox.ItemHeight = 13
        Me._findWhatComboBox.Location = New System.Drawing.Point(76, 2)
        Me._findWhatComboBox.Name = "_findWhatComboBox"
        Me._findWhatComboBox.Size = New System.Drawing.Size(280, 21)
        Me._findWhatComboBox.TabIndex = 1
        Me._findWhatComboBox.Text = "_findWhatComboBox"
        '
        '_findWhatLabel
        '
        Me._findWhatLabel.Location = New System.Drawing.Point(0, 6)
        Me._findWhatLabel.Name = "_findWhatLabel"
        Me._findWhatLabel.Size = New System.Drawing.Size(64, 20)
        Me._findWhatLabel.TabIndex = 0
        Me._findWhatLabel.Text = "Fi&nd what:"
        '
        'FindAndReplaceDialogBox
        '
        Me.AcceptButton = Me._findButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(466, 266)
        Me.Controls.Add(Me._findPanel)
        Me.Controls.Add(Me._replaceButtonsPanel)
        Me.Controls.Add(Me._closePanel)
        Me.Controls.Add(Me._replacePanel)
        Me.Controls.Add(Me._replaceDropDownButton)
        Me.Controls.Add(Me._optionsPanel)
        Me.Controls.Add(Me._findButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FindAndReplaceDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Find"
        Me._optionsPanel.ResumeLayout(False)
        Me._replacePanel.ResumeLayout(False)
        Me._closePanel.ResumeLayout(False)
        Me._replaceButtonsPanel.ResumeLayout(False)
        Me._findPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
