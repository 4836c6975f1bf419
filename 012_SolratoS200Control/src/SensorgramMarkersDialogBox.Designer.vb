Imports Solrato.Windows.Forms

Partial Public Class SensorgramMarkersDialogBox
    Inherits CloseableBaseForm

    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _reportPointMarkers As System.Windows.Forms.CheckBox
    Friend WithEvents _reportPointLabels As System.Windows.Forms.CheckBox
    Friend WithEvents _eventMarkers As System.Windows.Forms.CheckBox
    Friend WithEvents _eventLabels As System.Windows.Forms.CheckBox
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me._eventLabels = New System.Windows.Forms.CheckBox
        Me._eventMarkers = New System.Windows.Forms.CheckBox
        Me._reportPointLabels = New System.Windows.Forms.CheckBox
        Me._reportPointMarkers = New System.Windows.Forms.CheckBox
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me._eventLabels)
        Me.GroupBox1.Controls.Add(Me._eventMarkers)
        Me.GroupBox1.Controls.Add(Me._reportPointLabels)
        Me.GroupBox1.Controls.Add(Me._reportPointMarkers)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(236, 136)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Show"
        '
        '_eventLabels
        '
        Me._eventLabels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._eventLabels.Location = New System.Drawing.Point(16, 104)
        Me._eventLabels.Name = "_eventLabels"
        Me._eventLabels.Size = New System.Drawing.Size(104, 24)
        Me._eventLabels.TabIndex = 3
        Me._eventLabels.Text = "Event La&bels"
        '
        '_eventMarkers
        '
        Me._eventMarkers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._eventMarkers.Location = New System.Drawing.Point(16, 80)
        Me._eventMarkers.Name = "_eventMarkers"
        Me._eventMarkers.Size = New System.Drawing.Size(104, 24)
        Me._eventMarkers.TabIndex = 2
        Me._eventMarkers.Text = "Event Ma&rkers"
        '
        '_reportPointLabels
        '
        Me._reportPointLabels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointLabels.Location = New System.Drawing.Point(16, 44)
        Me._reportPointLabels.Name = "_reportPointLabels"
        Me._reportPointLabels.Size = New System.Drawing.Size(152, 24)
        Me._reportPointLabels.TabIndex = 1
        Me._reportPointLabels.Text = "Report Point &Labels"
        '
        '_reportPointMarkers
        '
        Me._reportPointMarkers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._reportPointMarkers.Location = New System.Drawing.Point(16, 20)
        Me._reportPointMarkers.Name = "_reportPointMarkers"
        Me._reportPointMarkers.Size = New System.Drawing.Size(172, 24)
        Me._reportPointMarkers.TabIndex = 0
        Me._reportPointMarkers.Text = "Report Point &Markers"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(88, 152)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 2
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(168, 152)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 3
        Me._cancelButton.Text = "Cancel"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 152)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 1
        Me._helpButton.Text = "&Help"
        '
        'SensorgramMarkersDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(250, 183)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SensorgramMarkersDialogBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sensorgram Markers"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
