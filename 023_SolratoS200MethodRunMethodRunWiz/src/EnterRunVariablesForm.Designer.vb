Partial Class EnterRunVariablesForm

    Friend WithEvents _importButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    Private WithEvents _nextButton As System.Windows.Forms.Button
    Private WithEvents _backButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        If Not _methodVariablesControl Is Nothing Then
            _methodVariablesControl.Dispose()
            _methodVariablesControl = Nothing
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._importButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._nextButton = New System.Windows.Forms.Button
        Me._backButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 534)
        Me.Panel1.TabIndex = 0
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Controls.Add(Me._importButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._nextButton)
        Me._buttonsPanel.Controls.Add(Me._backButton)
        Me._buttonsPanel.Controls.Add(Me._closeButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(8, 552)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(760, 44)
        Me._buttonsPanel.TabIndex = 1
        '
        '_importButton
        '
        Me._importButton.Location = New System.Drawing.Point(88, 6)
        Me._importButton.Name = "_importButton"
        Me._importButton.Size = New System.Drawing.Size(75, 23)
        Me._importButton.TabIndex = 1
        Me._importButton.Text = "Import"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(7, 6)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 0
        Me._helpButton.Text = "&Help"
        '
        '_nextButton
        '
        Me._nextButton.Location = New System.Drawing.Point(587, 6)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 3
        Me._nextButton.Text = "&Next >"
        '
        '_backButton
        '
        Me._backButton.Location = New System.Drawing.Point(504, 6)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 2
        Me._backButton.Text = "< &Back"
        '
        '_closeButton
        '
        Me._closeButton.Location = New System.Drawing.Point(668, 6)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Text = "&Close"
        '
        'EnterRunVariablesForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(778, 594)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EnterRunVariablesForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Variables"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
