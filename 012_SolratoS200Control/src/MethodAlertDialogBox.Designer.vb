Partial Class MethodAlertDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Private WithEvents _goButton As System.Windows.Forms.Button
    Private WithEvents _stopButton As System.Windows.Forms.Button
    Private WithEvents _timer As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me._goButton = New System.Windows.Forms.Button()
		Me._stopButton = New System.Windows.Forms.Button()
		Me._timer = New System.Windows.Forms.Timer(Me.components)
		Me.SuspendLayout()
		'
		'_goButton
		'
		Me._goButton.Location = New System.Drawing.Point(8, 232)
		Me._goButton.Name = "_goButton"
		Me._goButton.TabIndex = 0
		Me._goButton.Text = "go"
		'
		'_stopButton
		'
		Me._stopButton.Location = New System.Drawing.Point(88, 232)
		Me._stopButton.Name = "_stopButton"
		Me._stopButton.TabIndex = 1
		Me._stopButton.Text = "stop"
		'
		'MethodAlertDialogBox
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.Controls.Add(Me._stopButton)
		Me.Controls.Add(Me._goButton)
		Me.Name = "AlertDialogBox"
		Me.Text = "AlertDialogBox"
		Me.ResumeLayout(False)

	End Sub

End Class
