Partial Class BMethodLink
    Inherits System.Windows.Forms.Form

#Region "Window Designer"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' clean up any resources being used
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BMethodLink))
        Me.BMe2Lnk = New AxBMETHLNKLib.AxBMethLnk()
        CType(Me.BMe2Lnk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BMe2Lnk
        '
        Me.BMe2Lnk.Enabled = True
        Me.BMe2Lnk.Location = New System.Drawing.Point(8, 8)
        Me.BMe2Lnk.Name = "BMe2Lnk"
        Me.BMe2Lnk.OcxState = CType(resources.GetObject("BMe2Lnk.OcxState"), System.Windows.Forms.AxHost.State)
        Me.BMe2Lnk.Size = New System.Drawing.Size(24, 23)
        Me.BMe2Lnk.TabIndex = 0
        '
        'BMethodLink
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(42, 42)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BMe2Lnk})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BMethodLink"
        Me.Text = "BMethodLink"
        CType(Me.BMe2Lnk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents BMe2Lnk As AxBMETHLNKLib.AxBMethLnk

#End Region

End Class
