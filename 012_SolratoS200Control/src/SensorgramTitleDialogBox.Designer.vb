Partial Friend Class SensorgramTitleDialogBox

#Region "Destructor"
    ' ------------------------------------------------------------------------
    ' Method    : Dispose
    ' Class	    : SensorgramTitleDialogBox
    ' ------------------------------------------------------------------------
    ''' <summary>
    ''' Disposes of the SensorgramTitleDialogBox instance.
    ''' </summary>
    ''' <remarks> 
    ''' </remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub
#End Region

#Region "Designer Fields"

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _titleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
#End Region

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._titleTextBox = New System.Windows.Forms.TextBox()
        Me._helpButton = New System.Windows.Forms.Button()
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Title:"
        '
        '_titleTextBox
        '
        Me._titleTextBox.Location = New System.Drawing.Point(44, 8)
        Me._titleTextBox.Name = "_titleTextBox"
        Me._titleTextBox.Size = New System.Drawing.Size(240, 21)
        Me._titleTextBox.TabIndex = 1
        Me._titleTextBox.Text = ""
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 60)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(128, 60)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(208, 60)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "Cancel"
        '
        'SensorgramTitleDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(292, 91)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._titleTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SensorgramTitleDialogBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sensorgram Title"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
