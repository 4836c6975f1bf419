Partial Class ToolsDialogBox

	''' <summary>
	''' Required by the Windows Form Designer
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary>
	''' Releases the unmanaged resources used by the <see cref="T:System.Windows.Forms.Form"></see> and optionally releases the managed resources.
	''' </summary>
	''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
	''' <filterpriority>2</filterpriority>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region "Windows form designer generated code"
	''' <summary>
	''' The treeview which lists all service tools. 
	''' </summary>
	Friend WithEvents _toolsTreeView As System.Windows.Forms.TreeView
	''' <summary>Displays help text for a tool. </summary>
	Friend WithEvents _helpLabel As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	''' <summary>
	''' Groupbox which displays help text for a tool.
	''' </summary>
	Friend WithEvents _helpGroupBox As System.Windows.Forms.GroupBox
	''' <summary>
	''' Displays the last run time of the selected tool. 
	''' </summary>
	Friend WithEvents _statusGroupBox As System.Windows.Forms.GroupBox
	''' <summary>
	''' The last run time of the selected tool. 
	''' </summary>
	Friend WithEvents _lastRunTimeLabel As System.Windows.Forms.Label
	''' <summary>
	''' Displays help for selected tool.
	''' </summary>
	Friend WithEvents _helpButton As System.Windows.Forms.Button
	''' <summary>Start tool execution. </summary>
	Friend WithEvents _startButton As System.Windows.Forms.Button
	''' <summary>Close dialog box. </summary>
	Friend WithEvents _cancelButton As System.Windows.Forms.Button
	Friend WithEvents _imageList As System.Windows.Forms.ImageList
	''' <summary>
	''' CheckBox used to determine whether the tool timing needs to be enabled or not.
	''' </summary>	
	Friend WithEvents _performToolTimingCheckBox As System.Windows.Forms.CheckBox

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ToolsDialogBox))
		Me._toolsTreeView = New System.Windows.Forms.TreeView()
		Me._imageList = New System.Windows.Forms.ImageList(Me.components)
		Me._helpLabel = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me._helpGroupBox = New System.Windows.Forms.GroupBox()
		Me._statusGroupBox = New System.Windows.Forms.GroupBox()
		Me._lastRunTimeLabel = New System.Windows.Forms.Label()
		Me._helpButton = New System.Windows.Forms.Button()
		Me._performToolTimingCheckBox = New System.Windows.Forms.CheckBox()
		Me._startButton = New System.Windows.Forms.Button()
		Me._cancelButton = New System.Windows.Forms.Button()
		Me._helpGroupBox.SuspendLayout()
		Me._statusGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'_toolsTreeView
		'
		Me._toolsTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._toolsTreeView.HideSelection = False
		Me._toolsTreeView.ImageList = Me._imageList
		Me._toolsTreeView.Location = New System.Drawing.Point(8, 8)
		Me._toolsTreeView.Name = "_toolsTreeView"
		Me._toolsTreeView.SelectedImageIndex = 1
		Me._toolsTreeView.Size = New System.Drawing.Size(364, 220)
		Me._toolsTreeView.TabIndex = 0
		'
		'_imageList
		'
		Me._imageList.ImageSize = New System.Drawing.Size(16, 16)
		Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me._imageList.TransparentColor = System.Drawing.Color.Cyan
		'
		'_helpLabel
		'
		Me._helpLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._helpLabel.Location = New System.Drawing.Point(4, 13)
		Me._helpLabel.Name = "_helpLabel"
		Me._helpLabel.Size = New System.Drawing.Size(356, 71)
		Me._helpLabel.TabIndex = 0
		Me._helpLabel.Text = "_helpLabel"
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(4, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(84, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Last run time:"
		'
		'_helpGroupBox
		'
		Me._helpGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._helpGroupBox.Controls.Add(Me._helpLabel)
		Me._helpGroupBox.Location = New System.Drawing.Point(8, 228)
		Me._helpGroupBox.Name = "_helpGroupBox"
		Me._helpGroupBox.Size = New System.Drawing.Size(364, 88)
		Me._helpGroupBox.TabIndex = 3
		Me._helpGroupBox.TabStop = False
		'
		'_statusGroupBox
		'
		Me._statusGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._statusGroupBox.Controls.Add(Me._lastRunTimeLabel)
		Me._statusGroupBox.Controls.Add(Me.Label1)
		Me._statusGroupBox.Location = New System.Drawing.Point(8, 316)
		Me._statusGroupBox.Name = "_statusGroupBox"
		Me._statusGroupBox.Size = New System.Drawing.Size(364, 32)
		Me._statusGroupBox.TabIndex = 4
		Me._statusGroupBox.TabStop = False
		'
		'_lastRunTimeLabel
		'
		Me._lastRunTimeLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._lastRunTimeLabel.Location = New System.Drawing.Point(76, 13)
		Me._lastRunTimeLabel.Name = "_lastRunTimeLabel"
		Me._lastRunTimeLabel.Size = New System.Drawing.Size(284, 16)
		Me._lastRunTimeLabel.TabIndex = 1
		Me._lastRunTimeLabel.Text = "_lastRunTimeLabel"
		'
		'_helpButton
		'
		Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
		Me._helpButton.Location = New System.Drawing.Point(8, 356)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.TabIndex = 5
		Me._helpButton.Text = "&Help"
		'
		'_performToolTimingCheckBox
		'
		Me._performToolTimingCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
		Me._performToolTimingCheckBox.Location = New System.Drawing.Point(88, 356)
		Me._performToolTimingCheckBox.Name = "_performToolTimingCheckBox"
		Me._performToolTimingCheckBox.Size = New System.Drawing.Size(132, 24)
		Me._performToolTimingCheckBox.TabIndex = 6
		Me._performToolTimingCheckBox.Text = "&Perform tool timing"
		'
		'_startButton
		'
		Me._startButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
		Me._startButton.Location = New System.Drawing.Point(216, 356)
		Me._startButton.Name = "_startButton"
		Me._startButton.TabIndex = 7
		Me._startButton.Text = "&Start..."
		'
		'_cancelButton
		'
		Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(296, 356)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.TabIndex = 8
		Me._cancelButton.Text = "Cancel"
		'
		'ToolsDialogBox
		'
		Me.AcceptButton = Me._startButton
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.CancelButton = Me._cancelButton
		Me.ClientSize = New System.Drawing.Size(378, 386)
		Me.Controls.Add(Me._cancelButton)
		Me.Controls.Add(Me._startButton)
		Me.Controls.Add(Me._performToolTimingCheckBox)
		Me.Controls.Add(Me._helpButton)
		Me.Controls.Add(Me._statusGroupBox)
		Me.Controls.Add(Me._helpGroupBox)
		Me.Controls.Add(Me._toolsTreeView)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(386, 340)
		Me.Name = "ToolsDialogBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "ToolDialogBox"
		Me._helpGroupBox.ResumeLayout(False)
		Me._statusGroupBox.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region

End Class
