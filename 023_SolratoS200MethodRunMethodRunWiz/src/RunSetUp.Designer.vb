Partial Class RunSetUp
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
    Private WithEvents _detectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _detectionPanel As System.Windows.Forms.Panel
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _nextButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _backButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._detectionGroupBox = New System.Windows.Forms.GroupBox
        Me._detectionPanel = New System.Windows.Forms.Panel
        Me._flowPathComboBox = New System.Windows.Forms.ComboBox
        Me._flowPathLabel = New System.Windows.Forms.Label
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._helpButton = New System.Windows.Forms.Button
        Me._nextButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._backButton = New System.Windows.Forms.Button
        Me._detectionGroupBox.SuspendLayout()
        Me._detectionPanel.SuspendLayout()
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_detectionGroupBox
        '
        Me._detectionGroupBox.Controls.Add(Me._detectionPanel)
        Me._detectionGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._detectionGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._detectionGroupBox.Name = "_detectionGroupBox"
        Me._detectionGroupBox.Size = New System.Drawing.Size(353, 72)
        Me._detectionGroupBox.TabIndex = 0
        Me._detectionGroupBox.TabStop = False
        Me._detectionGroupBox.Text = _DETECTION_TEXT
        '
        '_detectionPanel
        '
        Me._detectionPanel.Controls.Add(Me._flowPathComboBox)
        Me._detectionPanel.Controls.Add(Me._flowPathLabel)
        Me._detectionPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._detectionPanel.Location = New System.Drawing.Point(7, 14)
        Me._detectionPanel.Name = "_detectionPanel"
        Me._detectionPanel.Size = New System.Drawing.Size(225, 50)
        Me._detectionPanel.TabIndex = 0
        '
        '_flowPathComboBox
        '
        Me._flowPathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._flowPathComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathComboBox.Location = New System.Drawing.Point(73, 16)
        Me._flowPathComboBox.Name = "_flowPathComboBox"
        Me._flowPathComboBox.Size = New System.Drawing.Size(84, 21)
        Me._flowPathComboBox.TabIndex = 1
        '
        '_flowPathLabel
        '
        Me._flowPathLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._flowPathLabel.Location = New System.Drawing.Point(12, 20)
        Me._flowPathLabel.Name = "_flowPathLabel"
        Me._flowPathLabel.Size = New System.Drawing.Size(66, 20)
        Me._flowPathLabel.TabIndex = 0
        Me._flowPathLabel.Text = "&Flow path:"
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Controls.Add(Me._backButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(8, 88)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(352, 44)
        Me._buttonsPanel.TabIndex = 1
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 8)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_nextButton
        '
        Me._nextButton.Location = New System.Drawing.Point(176, 10)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 2
        Me._nextButton.Text = "&Next >"
        '
        '_closeButton
        '
        Me._closeButton.Location = New System.Drawing.Point(264, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 3
        Me._closeButton.Text = "&Close"
        '
        '_backButton
        '
        Me._backButton.Location = New System.Drawing.Point(96, 10)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 1
        Me._backButton.Text = "< &Back"
        '
        'RunSetUp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(370, 138)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me._detectionGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RunSetUp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = _DETECTION_TEXT
        Me._detectionGroupBox.ResumeLayout(False)
        Me._detectionPanel.ResumeLayout(False)
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
