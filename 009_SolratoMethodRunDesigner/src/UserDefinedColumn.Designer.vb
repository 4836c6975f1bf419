Partial Class UserDefinedColumn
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents _columnNameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button

    Private WithEvents _valueTypeTextRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _valueTypeNumericRadioButton As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me._valueTypeTextRadioButton = New System.Windows.Forms.RadioButton
        Me._valueTypeNumericRadioButton = New System.Windows.Forms.RadioButton
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me._columnNameTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Name:"
        '
        '_valueTypeTextRadioButton
        '
        Me._valueTypeTextRadioButton.Checked = True
        Me._valueTypeTextRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._valueTypeTextRadioButton.Location = New System.Drawing.Point(11, 17)
        Me._valueTypeTextRadioButton.Name = "_valueTypeTextRadioButton"
        Me._valueTypeTextRadioButton.Size = New System.Drawing.Size(71, 21)
        Me._valueTypeTextRadioButton.TabIndex = 0
        Me._valueTypeTextRadioButton.TabStop = True
        Me._valueTypeTextRadioButton.Text = "&Text"
        '
        '_valueTypeNumericRadioButton
        '
        Me._valueTypeNumericRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._valueTypeNumericRadioButton.Location = New System.Drawing.Point(86, 17)
        Me._valueTypeNumericRadioButton.Name = "_valueTypeNumericRadioButton"
        Me._valueTypeNumericRadioButton.Size = New System.Drawing.Size(71, 21)
        Me._valueTypeNumericRadioButton.TabIndex = 1
        Me._valueTypeNumericRadioButton.Text = "N&umeric"
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(104, 90)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(63, 22)
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "&OK"
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(176, 90)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(63, 22)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "&Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me._valueTypeTextRadioButton)
        Me.GroupBox1.Controls.Add(Me._valueTypeNumericRadioButton)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(230, 44)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Value type"
        '
        '_columnNameTextBox
        '
        Me._columnNameTextBox.Location = New System.Drawing.Point(52, 10)
        Me._columnNameTextBox.MaxLength = 15
        Me._columnNameTextBox.Name = "_columnNameTextBox"
        Me._columnNameTextBox.Size = New System.Drawing.Size(186, 20)
        Me._columnNameTextBox.TabIndex = 1
        '
        'UserDefinedColumn
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(247, 118)
        Me.ControlBox = False
        Me.Controls.Add(Me._columnNameTextBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "UserDefinedColumn"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "User-defined Variable"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
