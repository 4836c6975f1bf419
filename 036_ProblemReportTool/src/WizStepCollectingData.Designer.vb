Partial Class WizStepCollectingData
    Inherits WizStepBase

    Friend WithEvents _progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents _workTimer As System.Windows.Forms.Timer
    
    Friend WithEvents _mainGroupBox As System.Windows.Forms.GroupBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me._statusMessage = New System.Windows.Forms.Label
		Me._progressBar = New System.Windows.Forms.ProgressBar
		Me._workTimer = New System.Windows.Forms.Timer(Me.components)
		Me._mainGroupBox = New System.Windows.Forms.GroupBox
		Me._mainGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'_statusMessage
		'
		Me._statusMessage.AutoSize = True
		Me._statusMessage.Location = New System.Drawing.Point(9, 67)
		Me._statusMessage.Name = "_statusMessage"
		Me._statusMessage.Size = New System.Drawing.Size(86, 13)
		Me._statusMessage.TabIndex = 0
		Me._statusMessage.Text = "Collecting data..."
		'
		'_progressBar
		'
		Me._progressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._progressBar.Location = New System.Drawing.Point(12, 83)
		Me._progressBar.Name = "_progressBar"
		Me._progressBar.Size = New System.Drawing.Size(261, 28)
		Me._progressBar.TabIndex = 1
		'
		'_workTimer
		'
		Me._workTimer.Interval = 500
		'
		'_mainGroupBox
		'
		Me._mainGroupBox.Controls.Add(Me._progressBar)
		Me._mainGroupBox.Controls.Add(Me._statusMessage)
		Me._mainGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
		Me._mainGroupBox.Location = New System.Drawing.Point(0, 0)
		Me._mainGroupBox.Name = "_mainGroupBox"
		Me._mainGroupBox.Size = New System.Drawing.Size(288, 200)
		Me._mainGroupBox.TabIndex = 2
		Me._mainGroupBox.TabStop = False
		'
		'WizStepCollectingData
		'
		Me.Controls.Add(Me._mainGroupBox)
		Me.Name = "WizStepCollectingData"
		Me._mainGroupBox.ResumeLayout(False)
		Me._mainGroupBox.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents _statusMessage As System.Windows.Forms.Label
End Class
