Partial Class GeneralDetectionSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._detectionComboBox = New System.Windows.Forms.ComboBox
        Me._headerLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        '_detectionComboBox
        '
        Me._detectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._detectionComboBox.Location = New System.Drawing.Point(18, 32)
        Me._detectionComboBox.Name = "_detectionComboBox"
        Me._detectionComboBox.Size = New System.Drawing.Size(84, 21)
        Me._detectionComboBox.TabIndex = 1
        '
        '_headerLabel
        '
        Me._headerLabel.AutoSize = True
        Me._headerLabel.Location = New System.Drawing.Point(15, 16)
        Me._headerLabel.Name = "_headerLabel"
        Me._headerLabel.Size = New System.Drawing.Size(53, 13)
        Me._headerLabel.TabIndex = 2
        Me._headerLabel.Text = _DETECTION_TEXT
        '
        'GeneralDetectionSettings
        '
        Me.Controls.Add(Me._headerLabel)
        Me.Controls.Add(Me._detectionComboBox)
        Me.Name = "GeneralDetectionSettings"
        Me.Size = New System.Drawing.Size(115, 90)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents _detectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _headerLabel As System.Windows.Forms.Label

End Class
