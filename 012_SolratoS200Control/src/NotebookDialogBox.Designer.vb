Partial Public Class NotebookDialogBox
	Inherits Solrato.Windows.Forms.CloseableBaseForm

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._notebookTextBox = New System.Windows.Forms.TextBox
		Me._helpButton = New System.Windows.Forms.Button
		Me._cancelButton = New System.Windows.Forms.Button
		Me._okButton = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'_notebookTextBox
		'
		Me._notebookTextBox.AcceptsReturn = True
		Me._notebookTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._notebookTextBox.Location = New System.Drawing.Point(8, 8)
		Me._notebookTextBox.Multiline = True
		Me._notebookTextBox.Name = "_notebookTextBox"
		Me._notebookTextBox.Size = New System.Drawing.Size(424, 248)
		Me._notebookTextBox.TabIndex = 0
		Me._notebookTextBox.Text = ""
		'
		'_helpButton
		'
		Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._helpButton.Location = New System.Drawing.Point(8, 264)
		Me._helpButton.Name = "_helpButton"
		Me._helpButton.TabIndex = 1
		Me._helpButton.Text = "&Help"
		'
		'_cancelButton
		'
		Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me._cancelButton.Location = New System.Drawing.Point(360, 264)
		Me._cancelButton.Name = "_cancelButton"
		Me._cancelButton.TabIndex = 3
		Me._cancelButton.Text = "Cancel"
		'
		'_okButton
		'
		Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
		Me._okButton.Location = New System.Drawing.Point(280, 264)
		Me._okButton.Name = "_okButton"
		Me._okButton.TabIndex = 2
		Me._okButton.Text = "OK"
		'
		'NotebookDialogBox
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me._cancelButton
		Me.ClientSize = New System.Drawing.Size(440, 294)
		Me.Controls.Add(Me._helpButton)
		Me.Controls.Add(Me._cancelButton)
		Me.Controls.Add(Me._okButton)
		Me.Controls.Add(Me._notebookTextBox)
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(448, 328)
		Me.Name = "NotebookDialogBox"
		Me.ShowInTaskbar = False
		Me.Text = "Notebook"
		Me.ResumeLayout(False)

	End Sub

	Private WithEvents _notebookTextBox As System.Windows.Forms.TextBox
	Private WithEvents _helpButton As System.Windows.Forms.Button
	Private WithEvents _cancelButton As System.Windows.Forms.Button
	Private WithEvents _okButton As System.Windows.Forms.Button
End Class
