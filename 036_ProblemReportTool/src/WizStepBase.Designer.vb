Partial Class WizStepBase

	'UserControl overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents _errorProvider As System.Windows.Forms.ErrorProvider

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._errorProvider = New System.Windows.Forms.ErrorProvider()
		Me._errorProvider.ContainerControl = Me
		'
		'WizStepBase
		'
		Me.Name = "WizStepBase"
		Me.Size = New System.Drawing.Size(288, 200)

	End Sub

End Class
