Imports Solrato.Windows.Forms

Partial Class MethodMessageDialogBox
    Inherits CloseableBaseForm

    Private components As System.ComponentModel.IContainer
    Friend WithEvents _countDownLabel As System.Windows.Forms.Label
    Dim WithEvents _countDownTimer As System.Windows.Forms.Timer

    '''<summary>
    ''' Clean up any resources being used.
    '''</summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

#Region "Designer"
    '''<summary>
    ''' Required for designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._countDownTimer = New System.Windows.Forms.Timer(Me.components)
        Me._countDownLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        '_countDownLabel
        '
        Me._countDownLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._countDownLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._countDownLabel.Location = New System.Drawing.Point(240, 8)
        Me._countDownLabel.Name = "_countDownLabel"
        Me._countDownLabel.Size = New System.Drawing.Size(48, 16)
        Me._countDownLabel.TabIndex = 0
        Me._countDownLabel.Text = "0:00:00"
        Me._countDownLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._countDownLabel.Visible = False
        '
        'MethodMessageDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me._countDownLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MethodMessageDialogBox"
        Me.ShowInTaskbar = False
        Me.Text = "MethodMessageDialogBox"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
