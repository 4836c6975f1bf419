Imports Solrato.Windows.Forms.RackTray

Partial Class RackPopupForm

    Private components As System.ComponentModel.IContainer

    Friend WithEvents _rackTray As RackTray

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '''<summary> 
    '''Required method for Designer support - do not modify 
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._rackTray = New RackTray()
        Me.SuspendLayout()
        '
        '_rackTray
        '
        Me._rackTray.Location = New System.Drawing.Point(0, 0)
        Me._rackTray.Name = "_rackTray"
        Me._rackTray.RackTrayType = RackTrayTypes.NoReagentStation
        Me._rackTray.SelectedVial = Nothing
        Me._rackTray.Size = New System.Drawing.Size(176, 352)
        Me._rackTray.TabIndex = 0
        Me._rackTray.Text = "_rackTray"
        '
        'RackPopupForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(186, 350)
        Me.ControlBox = False
        Me.Controls.Add(Me._rackTray)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RackPopupForm"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

	End Sub

End Class
