Partial Public Class RTFReportForm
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
    Friend WithEvents _rtfReportUserControl As RTFReportUserControl
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RTFReportForm))
        Me._rtfReportUserControl = New Solrato.Text.RTFReportGenerator.RTFReportUserControl
        Me.SuspendLayout()
        '
        '_rtfReportUserControl
        '
        Me._rtfReportUserControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._rtfReportUserControl.Location = New System.Drawing.Point(0, 0)
        Me._rtfReportUserControl.Name = "_rtfReportUserControl"
        Me._rtfReportUserControl.PrintButtonVisible = True
        Me._rtfReportUserControl.RTFReport = Nothing
        Me._rtfReportUserControl.SaveButtonVisible = True
        Me._rtfReportUserControl.Size = New System.Drawing.Size(592, 486)
        Me._rtfReportUserControl.TabIndex = 0
        '
        'RTFReportForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 486)
        Me.Controls.Add(Me._rtfReportUserControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "RTFReportForm"
        Me.Text = "RTFReportForm"
        Me.ResumeLayout(False)

    End Sub

End Class
