<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnabledTextCheckBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._topCheckBox = New System.Windows.Forms.CheckBox
        Me._baseCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        '_topCheckBox
        '
        Me._topCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._topCheckBox.Location = New System.Drawing.Point(0, 0)
        Me._topCheckBox.Name = "_topCheckBox"
        Me._topCheckBox.Size = New System.Drawing.Size(13, 39)
        Me._topCheckBox.TabIndex = 1
        Me._topCheckBox.TabStop = False
        Me._topCheckBox.UseVisualStyleBackColor = True
        '
        '_baseCheckBox
        '
        Me._baseCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._baseCheckBox.Location = New System.Drawing.Point(0, 0)
        Me._baseCheckBox.Name = "_baseCheckBox"
        Me._baseCheckBox.Size = New System.Drawing.Size(152, 39)
        Me._baseCheckBox.TabIndex = 2
        Me._baseCheckBox.Text = "CheckBox"
        Me._baseCheckBox.UseVisualStyleBackColor = True
        '
        'EnabledTextCheckBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._topCheckBox)
        Me.Controls.Add(Me._baseCheckBox)
        Me.Name = "EnabledTextCheckBox"
        Me.Size = New System.Drawing.Size(155, 39)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _topCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _baseCheckBox As System.Windows.Forms.CheckBox

End Class
