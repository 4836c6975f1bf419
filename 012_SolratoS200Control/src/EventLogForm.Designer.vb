Partial Class EventLogForm

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
     If disposing AndAlso components IsNot Nothing Then
       components.Dispose()
     End If
     MyBase.Dispose(disposing)
   End Sub

#Region " Windows Form Designer generated code "

   Private components As System.ComponentModel.IContainer

   Friend WithEvents _eventLogListView As System.Windows.Forms.ListView
   Friend WithEvents _timeColumnHeader As System.Windows.Forms.ColumnHeader
   Friend WithEvents _informationColumnHeader As System.Windows.Forms.ColumnHeader
   Friend WithEvents _dummyHeader As System.Windows.Forms.ColumnHeader

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
     Me._eventLogListView = New System.Windows.Forms.ListView
     Me._dummyHeader = New System.Windows.Forms.ColumnHeader
     Me._timeColumnHeader = New System.Windows.Forms.ColumnHeader
     Me._informationColumnHeader = New System.Windows.Forms.ColumnHeader
     Me.SuspendLayout()
     '
     '_eventLogListView
     '
     Me._eventLogListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._dummyHeader, Me._timeColumnHeader, Me._informationColumnHeader})
     Me._eventLogListView.Dock = System.Windows.Forms.DockStyle.Fill
     Me._eventLogListView.FullRowSelect = True
     Me._eventLogListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
     Me._eventLogListView.HideSelection = False
     Me._eventLogListView.LabelWrap = False
     Me._eventLogListView.Location = New System.Drawing.Point(0, 0)
     Me._eventLogListView.MultiSelect = False
     Me._eventLogListView.Name = "_eventLogListView"
     Me._eventLogListView.Size = New System.Drawing.Size(192, 273)
     Me._eventLogListView.TabIndex = 0
     Me._eventLogListView.View = System.Windows.Forms.View.Details
     '
     '_dummyHeader
     '
     Me._dummyHeader.Text = ""
     Me._dummyHeader.Width = 3
     '
     '_timeColumnHeader
     '
     Me._timeColumnHeader.Text = "Time"
     Me._timeColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
     '
     '_informationColumnHeader
     '
     Me._informationColumnHeader.Text = "Information"
     Me._informationColumnHeader.Width = 120
     '
     'EventLogForm
     '
     Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
     Me.ClientSize = New System.Drawing.Size(192, 273)
     Me.Controls.Add(Me._eventLogListView)
     Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
     Me.MaximizeBox = False
     Me.MinimizeBox = False
     Me.Name = "EventLogForm"
     Me.ShowInTaskbar = False
     Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
     Me.Text = "Event Log"
     Me.ResumeLayout(False)

   End Sub
#End Region

End Class
