Partial Class ScheduleRemindersDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._remindersListView = New System.Windows.Forms.ListView
        Me._nameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me._intervalColumnHeader = New System.Windows.Forms.ColumnHeader
        Me._lastDateColumnHeader = New System.Windows.Forms.ColumnHeader
        Me._nextReminderColumnHeader = New System.Windows.Forms.ColumnHeader
        Me._addReminderButton = New System.Windows.Forms.Button
        Me._editButton = New System.Windows.Forms.Button
        Me._resetReminderButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._deleteReminderButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_remindersListView
        '
        Me._remindersListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._remindersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._nameColumnHeader, Me._intervalColumnHeader, Me._lastDateColumnHeader, Me._nextReminderColumnHeader})
        Me._remindersListView.FullRowSelect = True
        Me._remindersListView.HideSelection = False
        Me._remindersListView.Location = New System.Drawing.Point(4, 4)
        Me._remindersListView.MultiSelect = False
        Me._remindersListView.Name = "_remindersListView"
        Me._remindersListView.Size = New System.Drawing.Size(418, 172)
        Me._remindersListView.TabIndex = 0
        Me._remindersListView.UseCompatibleStateImageBehavior = False
        Me._remindersListView.View = System.Windows.Forms.View.Details
        '
        '_nameColumnHeader
        '
        Me._nameColumnHeader.Text = "Name"
        Me._nameColumnHeader.Width = 63
        '
        '_intervalColumnHeader
        '
        Me._intervalColumnHeader.Text = "Interval"
        Me._intervalColumnHeader.Width = 63
        '
        '_lastDateColumnHeader
        '
        Me._lastDateColumnHeader.Text = "Last Date"
        Me._lastDateColumnHeader.Width = 70
        '
        '_nextReminderColumnHeader
        '
        Me._nextReminderColumnHeader.Text = "Next Reminder Date"
        Me._nextReminderColumnHeader.Width = 197
        '
        '_addReminderButton
        '
        Me._addReminderButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._addReminderButton.Location = New System.Drawing.Point(12, 20)
        Me._addReminderButton.Name = "_addReminderButton"
        Me._addReminderButton.Size = New System.Drawing.Size(76, 23)
        Me._addReminderButton.TabIndex = 1
        Me._addReminderButton.Text = "&Add..."
        '
        '_editButton
        '
        Me._editButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._editButton.Location = New System.Drawing.Point(12, 48)
        Me._editButton.Name = "_editButton"
        Me._editButton.Size = New System.Drawing.Size(76, 23)
        Me._editButton.TabIndex = 2
        Me._editButton.Text = "&Edit..."
        '
        '_resetReminderButton
        '
        Me._resetReminderButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._resetReminderButton.Location = New System.Drawing.Point(12, 104)
        Me._resetReminderButton.Name = "_resetReminderButton"
        Me._resetReminderButton.Size = New System.Drawing.Size(76, 23)
        Me._resetReminderButton.TabIndex = 3
        Me._resetReminderButton.Text = "&Reset..."
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._closeButton.Location = New System.Drawing.Point(442, 152)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(76, 23)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Text = "&Close"
        '
        '_deleteReminderButton
        '
        Me._deleteReminderButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._deleteReminderButton.Location = New System.Drawing.Point(12, 76)
        Me._deleteReminderButton.Name = "_deleteReminderButton"
        Me._deleteReminderButton.Size = New System.Drawing.Size(76, 23)
        Me._deleteReminderButton.TabIndex = 5
        Me._deleteReminderButton.Text = "&Delete..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me._addReminderButton)
        Me.GroupBox1.Controls.Add(Me._editButton)
        Me.GroupBox1.Controls.Add(Me._deleteReminderButton)
        Me.GroupBox1.Controls.Add(Me._resetReminderButton)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(430, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(96, 136)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Reminder"
        '
        'ScheduleRemindersDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(532, 187)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._remindersListView)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(540, 214)
        Me.Name = "ScheduleRemindersDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Service Reminders"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _remindersListView As System.Windows.Forms.ListView
    Friend WithEvents _nameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents _intervalColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents _lastDateColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents _nextReminderColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents _addReminderButton As System.Windows.Forms.Button
    Private WithEvents _editButton As System.Windows.Forms.Button
    Private WithEvents _resetReminderButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _deleteReminderButton As System.Windows.Forms.Button
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
