Partial Class ReportPointDialogBox

    'Dispose code
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents _baselineCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _idTextBox As System.Windows.Forms.TextBox
    Private WithEvents _idLabel As System.Windows.Forms.Label
    Private WithEvents _windowUnitLabel As System.Windows.Forms.Label
    Private WithEvents _windowLabel As System.Windows.Forms.Label
    Private WithEvents _timeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _timeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _timeLabel As System.Windows.Forms.Label
    Private WithEvents _reportPointGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _applyToAllCurvesCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _windowTextBox As System.Windows.Forms.TextBox
    Private WithEvents _helpButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._cancelButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._baselineCheckBox = New System.Windows.Forms.CheckBox
        Me._idTextBox = New System.Windows.Forms.TextBox
        Me._idLabel = New System.Windows.Forms.Label
        Me._windowUnitLabel = New System.Windows.Forms.Label
        Me._windowTextBox = New System.Windows.Forms.TextBox
        Me._windowLabel = New System.Windows.Forms.Label
        Me._timeUnitLabel = New System.Windows.Forms.Label
        Me._timeTextBox = New System.Windows.Forms.TextBox
        Me._timeLabel = New System.Windows.Forms.Label
        Me._reportPointGroupBox = New System.Windows.Forms.GroupBox
        Me._applyToAllCurvesCheckBox = New System.Windows.Forms.CheckBox
        Me._helpButton = New System.Windows.Forms.Button
        Me._reportPointGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(242, 202)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "&Cancel"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(162, 202)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "&OK"
        '
        '_baselineCheckBox
        '
        Me._baselineCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._baselineCheckBox.Location = New System.Drawing.Point(16, 120)
        Me._baselineCheckBox.Name = "_baselineCheckBox"
        Me._baselineCheckBox.Size = New System.Drawing.Size(128, 16)
        Me._baselineCheckBox.TabIndex = 8
        Me._baselineCheckBox.Text = "&Baseline"
        '
        '_idTextBox
        '
        Me._idTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._idTextBox.Location = New System.Drawing.Point(64, 24)
        Me._idTextBox.Name = "_idTextBox"
        Me._idTextBox.Size = New System.Drawing.Size(232, 20)
        Me._idTextBox.TabIndex = 1
        '
        '_idLabel
        '
        Me._idLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._idLabel.Location = New System.Drawing.Point(16, 28)
        Me._idLabel.Name = "_idLabel"
        Me._idLabel.Size = New System.Drawing.Size(48, 16)
        Me._idLabel.TabIndex = 0
        Me._idLabel.Text = "&Id:"
        '
        '_windowUnitLabel
        '
        Me._windowUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._windowUnitLabel.Location = New System.Drawing.Point(184, 92)
        Me._windowUnitLabel.Name = "_windowUnitLabel"
        Me._windowUnitLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._windowUnitLabel.Size = New System.Drawing.Size(48, 16)
        Me._windowUnitLabel.TabIndex = 7
        Me._windowUnitLabel.Text = "(s)"
        '
        '_windowTextBox
        '
        Me._windowTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._windowTextBox.Location = New System.Drawing.Point(64, 88)
        Me._windowTextBox.Name = "_windowTextBox"
        Me._windowTextBox.Size = New System.Drawing.Size(112, 20)
        Me._windowTextBox.TabIndex = 6
        '
        '_windowLabel
        '
        Me._windowLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._windowLabel.Location = New System.Drawing.Point(16, 92)
        Me._windowLabel.Name = "_windowLabel"
        Me._windowLabel.Size = New System.Drawing.Size(48, 16)
        Me._windowLabel.TabIndex = 5
        Me._windowLabel.Text = "&Window:"
        '
        '_timeUnitLabel
        '
        Me._timeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._timeUnitLabel.Location = New System.Drawing.Point(184, 60)
        Me._timeUnitLabel.Name = "_timeUnitLabel"
        Me._timeUnitLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._timeUnitLabel.Size = New System.Drawing.Size(48, 16)
        Me._timeUnitLabel.TabIndex = 4
        Me._timeUnitLabel.Text = "(s)"
        '
        '_timeTextBox
        '
        Me._timeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._timeTextBox.Location = New System.Drawing.Point(64, 56)
        Me._timeTextBox.Name = "_timeTextBox"
        Me._timeTextBox.Size = New System.Drawing.Size(112, 20)
        Me._timeTextBox.TabIndex = 3
        '
        '_timeLabel
        '
        Me._timeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._timeLabel.Location = New System.Drawing.Point(16, 60)
        Me._timeLabel.Name = "_timeLabel"
        Me._timeLabel.Size = New System.Drawing.Size(48, 16)
        Me._timeLabel.TabIndex = 2
        Me._timeLabel.Text = "&Time:"
        '
        '_reportPointGroupBox
        '
        Me._reportPointGroupBox.Controls.Add(Me._idLabel)
        Me._reportPointGroupBox.Controls.Add(Me._timeLabel)
        Me._reportPointGroupBox.Controls.Add(Me._windowTextBox)
        Me._reportPointGroupBox.Controls.Add(Me._windowUnitLabel)
        Me._reportPointGroupBox.Controls.Add(Me._idTextBox)
        Me._reportPointGroupBox.Controls.Add(Me._timeUnitLabel)
        Me._reportPointGroupBox.Controls.Add(Me._windowLabel)
        Me._reportPointGroupBox.Controls.Add(Me._timeTextBox)
        Me._reportPointGroupBox.Controls.Add(Me._baselineCheckBox)
        Me._reportPointGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._reportPointGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._reportPointGroupBox.Name = "_reportPointGroupBox"
        Me._reportPointGroupBox.Size = New System.Drawing.Size(312, 152)
        Me._reportPointGroupBox.TabIndex = 0
        Me._reportPointGroupBox.TabStop = False
        Me._reportPointGroupBox.Text = "Report Point"
        '
        '_applyToAllCurvesCheckBox
        '
        Me._applyToAllCurvesCheckBox.AutoSize = True
        Me._applyToAllCurvesCheckBox.Location = New System.Drawing.Point(8, 172)
        Me._applyToAllCurvesCheckBox.Name = "_applyToAllCurvesCheckBox"
        Me._applyToAllCurvesCheckBox.Size = New System.Drawing.Size(170, 17)
        Me._applyToAllCurvesCheckBox.TabIndex = 1
        Me._applyToAllCurvesCheckBox.Text = "&Apply to all curves in this cycle"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 200)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'ReportPointDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(322, 232)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._applyToAllCurvesCheckBox)
        Me.Controls.Add(Me._reportPointGroupBox)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._cancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportPointDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "Report Point"
        Me._reportPointGroupBox.ResumeLayout(False)
        Me._reportPointGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
