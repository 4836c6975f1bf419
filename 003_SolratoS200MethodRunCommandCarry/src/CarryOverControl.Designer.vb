Partial Class CarryOverControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        _carryOverReference = Nothing
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _carryOverGroupBox As System.Windows.Forms.GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._carryOverGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._carryOverGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_carryOverGroupBox
        '
        Me._carryOverGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._carryOverGroupBox.Controls.Add(Me.Label1)
        Me._carryOverGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._carryOverGroupBox.Name = "_carryOverGroupBox"
        Me._carryOverGroupBox.Size = New System.Drawing.Size(453, 280)
        Me._carryOverGroupBox.TabIndex = 0
        Me._carryOverGroupBox.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(439, 40)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "The Carry-over control injection will be run for 30 seconds with a flow rate of 4" & _
            "0 µl/min."
        '
        'CarryOverControl
        '
        Me.Controls.Add(Me._carryOverGroupBox)
        Me.Name = "CarryOverControl"
        Me.Size = New System.Drawing.Size(456, 296)
        Me._carryOverGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
