Partial Public Class VariableTable
	Inherits System.Windows.Forms.UserControl

   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
     ' Check to see if Dispose has already been called. 
     If _isDisposed = False Then
       ' If you have code to dispose managed resources, call it here. 
       If disposing Then
         If Not components Is Nothing Then
           components.Dispose()
         End If

         ' If you have code to dispose unmanaged resources, call it here.
       End If
       _isDisposed = True
     End If
     ' Call the base class implementation.
     Try
       MyBase.Dispose(disposing)
     Catch ex As Exception
       ' ignore
     End Try
   End Sub

#Region " Windows Form Designer generated code "

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
	Friend WithEvents _variablesGridControl As Syncfusion.Windows.Forms.Grid.GridControl
	Friend WithEvents _variableGridContextMenu As System.Windows.Forms.ContextMenu
	Friend WithEvents _removeRowMenuItem As System.Windows.Forms.MenuItem
	Friend WithEvents _insertRowMenuItem As System.Windows.Forms.MenuItem
	Friend WithEvents _userViewGridControl As Syncfusion.Windows.Forms.Grid.GridControl
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents _userViewPanel As System.Windows.Forms.Panel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents _pasteMenuItem As System.Windows.Forms.MenuItem
	Friend WithEvents _separator1MenuItem As System.Windows.Forms.MenuItem
	Friend WithEvents _copyMenuItem As System.Windows.Forms.MenuItem
	Friend WithEvents _cutMenuItem As System.Windows.Forms.MenuItem
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me._variablesGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
		Me._variableGridContextMenu = New System.Windows.Forms.ContextMenu
		Me._cutMenuItem = New System.Windows.Forms.MenuItem
		Me._copyMenuItem = New System.Windows.Forms.MenuItem
		Me._pasteMenuItem = New System.Windows.Forms.MenuItem
		Me._separator1MenuItem = New System.Windows.Forms.MenuItem
		Me._insertRowMenuItem = New System.Windows.Forms.MenuItem
		Me._removeRowMenuItem = New System.Windows.Forms.MenuItem
		Me._userViewGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
		Me.Label1 = New System.Windows.Forms.Label
		Me._userViewPanel = New System.Windows.Forms.Panel
		Me.Panel1 = New System.Windows.Forms.Panel
		CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me._userViewGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
		Me._userViewPanel.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'_variablesGridControl
		'
		Me._variablesGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me._variablesGridControl.ContextMenu = Me._variableGridContextMenu
		Me._variablesGridControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me._variablesGridControl.Location = New System.Drawing.Point(0, 0)
		Me._variablesGridControl.Name = "_variablesGridControl"
		Me._variablesGridControl.Size = New System.Drawing.Size(912, 266)
		Me._variablesGridControl.SmartSizeBox = False
		Me._variablesGridControl.TabIndex = 0
		Me._variablesGridControl.Text = "GridControl1"
		'
		'_variableGridContextMenu
		'
		Me._variableGridContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._cutMenuItem, Me._copyMenuItem, Me._pasteMenuItem, Me._separator1MenuItem, Me._insertRowMenuItem, Me._removeRowMenuItem})
		'
		'_cutMenuItem
		'
		Me._cutMenuItem.Index = 0
		Me._cutMenuItem.Text = "Cu&t"
		'
		'_copyMenuItem
		'
		Me._copyMenuItem.Index = 1
		Me._copyMenuItem.Text = "&Copy"
		'
		'_pasteMenuItem
		'
		Me._pasteMenuItem.Index = 2
		Me._pasteMenuItem.Text = "&Paste"
		'
		'_separator1MenuItem
		'
		Me._separator1MenuItem.Index = 3
		Me._separator1MenuItem.Text = "-"
		'
		'_insertRowMenuItem
		'
		Me._insertRowMenuItem.Index = 4
		Me._insertRowMenuItem.Text = "&Insert Row"
		'
		'_removeRowMenuItem
		'
		Me._removeRowMenuItem.Index = 5
		Me._removeRowMenuItem.Text = "&Remove Row(s)"
		'
		'_userViewGridControl
		'
		Me._userViewGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me._userViewGridControl.Dock = System.Windows.Forms.DockStyle.Bottom
		Me._userViewGridControl.Location = New System.Drawing.Point(0, 24)
		Me._userViewGridControl.Name = "_userViewGridControl"
		Me._userViewGridControl.Size = New System.Drawing.Size(912, 160)
		Me._userViewGridControl.SmartSizeBox = False
		Me._userViewGridControl.TabIndex = 1
		Me._userViewGridControl.Text = "GridControl1"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(0, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(342, 13)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "This is what the 'Sample && Assay Setup' will look like during Run Setup."
		'
		'_userViewPanel
		'
		Me._userViewPanel.Controls.Add(Me._userViewGridControl)
		Me._userViewPanel.Controls.Add(Me.Label1)
		Me._userViewPanel.Dock = System.Windows.Forms.DockStyle.Bottom
		Me._userViewPanel.Location = New System.Drawing.Point(0, 266)
		Me._userViewPanel.Name = "_userViewPanel"
		Me._userViewPanel.Size = New System.Drawing.Size(912, 184)
		Me._userViewPanel.TabIndex = 0
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me._variablesGridControl)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel1.Location = New System.Drawing.Point(0, 0)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(912, 266)
		Me.Panel1.TabIndex = 9
		'
		'VariableTable
		'
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me._userViewPanel)
		Me.Name = "VariableTable"
		Me.Size = New System.Drawing.Size(912, 450)
		CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me._userViewGridControl, System.ComponentModel.ISupportInitialize).EndInit()
		Me._userViewPanel.ResumeLayout(False)
		Me._userViewPanel.PerformLayout()
		Me.Panel1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Private components As System.ComponentModel.IContainer

#End Region

End Class
