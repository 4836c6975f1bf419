Partial Class PrintPreviewDialogBox
    Inherits Windows.Forms.CloseableBaseForm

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

    Friend WithEvents _previewControl As Windows.Forms.ReportControl.PreviewControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._previewControl = New Windows.Forms.ReportControl.PreviewControl
        Me.SuspendLayout()
        '
        '_previewControl
        '
        Me._previewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._previewControl.Location = New System.Drawing.Point(0, 0)
        Me._previewControl.Name = "_previewControl"
        Me._previewControl.Size = New System.Drawing.Size(552, 398)
        Me._previewControl.TabIndex = 0
        '
        'PrintPreviewDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 398)
        Me.Controls.Add(Me._previewControl)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintPreviewDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "PrintPreviewDialogBox"
        Me.ResumeLayout(False)

    End Sub 'InitializeComponent

End Class 'PrintPreviewDialogBox
