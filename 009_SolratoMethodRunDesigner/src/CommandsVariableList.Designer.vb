Partial Class CommandsVariableList

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents _variablesListView As System.Windows.Forms.ListView
    Private WithEvents _variableListViewVariable As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._variablesListView = New System.Windows.Forms.ListView
        Me._variableListViewVariable = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        '_variablesListView
        '
        Me._variablesListView.CheckBoxes = True
        Me._variablesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._variableListViewVariable})
        Me._variablesListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me._variablesListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me._variablesListView.Location = New System.Drawing.Point(0, 0)
        Me._variablesListView.MultiSelect = False
        Me._variablesListView.Name = "_variablesListView"
        Me._variablesListView.Size = New System.Drawing.Size(191, 362)
        Me._variablesListView.TabIndex = 0
        Me._variablesListView.View = System.Windows.Forms.View.Details
        '
        '_variableListViewVariable
        '
        Me._variableListViewVariable.Text = "Set property as variable"
        Me._variableListViewVariable.Width = 183
        '
        'CommandsVariableList
        '
        Me.Controls.Add(Me._variablesListView)
        Me.Name = "CommandsVariableList"
        Me.Size = New System.Drawing.Size(191, 362)
        Me.ResumeLayout(False)

    End Sub

#End Region '/Windows Form Designer generated code

End Class
