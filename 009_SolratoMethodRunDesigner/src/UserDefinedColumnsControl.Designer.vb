Partial Class UserDefinedColumnsControl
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents _removeUserDefinedColumnButton As System.Windows.Forms.Button
    Friend WithEvents _newUserDefinedColumnButton As System.Windows.Forms.Button
    Friend WithEvents _userDefinedColumnsListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _predefinedListView As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _Name As System.Windows.Forms.ColumnHeader
    Private WithEvents _valueTypeColumn As System.Windows.Forms.ColumnHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ListViewItem16 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Dilution factor", "Numeric", "Yes"}, -1)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._predefinedListView = New System.Windows.Forms.ListView
        Me._Name = New System.Windows.Forms.ColumnHeader
        Me._valueTypeColumn = New System.Windows.Forms.ColumnHeader
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me._removeUserDefinedColumnButton = New System.Windows.Forms.Button
        Me._newUserDefinedColumnButton = New System.Windows.Forms.Button
        Me._userDefinedColumnsListView = New System.Windows.Forms.ListView
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._predefinedListView)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(247, 200)
        Me.Panel1.TabIndex = 0
        '
        '_predefinedListView
        '
        Me._predefinedListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._predefinedListView.CheckBoxes = True
        Me._predefinedListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._Name, Me._valueTypeColumn})
        Me._predefinedListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me._predefinedListView.Location = New System.Drawing.Point(6, 24)
        Me._predefinedListView.Name = "_predefinedListView"
        Me._predefinedListView.Size = New System.Drawing.Size(234, 174)
        Me._predefinedListView.TabIndex = 1
        Me._predefinedListView.View = System.Windows.Forms.View.Details
        '
        '_Name
        '
        Me._Name.Text = "Name"
        Me._Name.Width = 112
        '
        '_valueTypeColumn
        '
        Me._valueTypeColumn.Text = "Value type"
        Me._valueTypeColumn.Width = 72
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(162, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Predefined variables:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me._removeUserDefinedColumnButton)
        Me.Panel2.Controls.Add(Me._newUserDefinedColumnButton)
        Me.Panel2.Controls.Add(Me._userDefinedColumnsListView)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 200)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(247, 214)
        Me.Panel2.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(162, 18)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "User-defined variables:"
        '
        '_removeUserDefinedColumnButton
        '
        Me._removeUserDefinedColumnButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._removeUserDefinedColumnButton.Location = New System.Drawing.Point(92, 180)
        Me._removeUserDefinedColumnButton.Name = "_removeUserDefinedColumnButton"
        Me._removeUserDefinedColumnButton.TabIndex = 3
        Me._removeUserDefinedColumnButton.Text = "&Delete"
        '
        '_newUserDefinedColumnButton
        '
        Me._newUserDefinedColumnButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._newUserDefinedColumnButton.Location = New System.Drawing.Point(8, 180)
        Me._newUserDefinedColumnButton.Name = "_newUserDefinedColumnButton"
        Me._newUserDefinedColumnButton.TabIndex = 2
        Me._newUserDefinedColumnButton.Text = "&Add.."
        '
        '_userDefinedColumnsListView
        '
        Me._userDefinedColumnsListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._userDefinedColumnsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader1})
        Me._userDefinedColumnsListView.FullRowSelect = True
        Me._userDefinedColumnsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        ListViewItem16.StateImageIndex = 0
        Me._userDefinedColumnsListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem16})
        Me._userDefinedColumnsListView.Location = New System.Drawing.Point(6, 24)
        Me._userDefinedColumnsListView.Name = "_userDefinedColumnsListView"
        Me._userDefinedColumnsListView.Size = New System.Drawing.Size(235, 152)
        Me._userDefinedColumnsListView.TabIndex = 1
        Me._userDefinedColumnsListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Name"
        Me.ColumnHeader3.Width = 110
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Value type"
        Me.ColumnHeader1.Width = 73
        '
        'UserDefinedColumnsControl
        '
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "UserDefinedColumnsControl"
        Me.Size = New System.Drawing.Size(247, 414)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
