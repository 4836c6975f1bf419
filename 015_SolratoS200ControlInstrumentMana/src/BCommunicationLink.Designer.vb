Partial Class BCommunicationLink
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.

    Private WithEvents BComLnk As AxBCOMLNKLib.AxBComLnk

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BCommunicationLink))
        Me.BComLnk = New AxBCOMLNKLib.AxBComLnk()
        CType(Me.BComLnk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BComLnk
        '
        Me.BComLnk.Enabled = True
        Me.BComLnk.Location = New System.Drawing.Point(8, 8)
        Me.BComLnk.Name = "BComLnk"
        Me.BComLnk.OcxState = CType(resources.GetObject("BComLnk.OcxState"), System.Windows.Forms.AxHost.State)
        Me.BComLnk.Size = New System.Drawing.Size(24, 23)
        Me.BComLnk.TabIndex = 0
        '
        'BCommunicationLink
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(66, 66)
        Me.ControlBox = False
        Me.Controls.Add(Me.BComLnk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BCommunicationLink"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Text = "BCommunicationLink"
        CType(Me.BComLnk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
