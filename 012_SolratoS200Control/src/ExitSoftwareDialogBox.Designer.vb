Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing

Partial Class ExitSoftwareDialogBox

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

    Friend WithEvents _systemImage As PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _helpTextLabel As System.Windows.Forms.Label
    Friend WithEvents _nextButton As System.Windows.Forms.Button
    Friend WithEvents _exitButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _terminateRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _shutdownRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _standbyRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _theTerminatorTimer As System.Windows.Forms.Timer
    Friend WithEvents _helpButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        _systemImage = New PictureBox
        Panel1 = New System.Windows.Forms.Panel
        _terminateRadioButton = New System.Windows.Forms.RadioButton
        _shutdownRadioButton = New System.Windows.Forms.RadioButton
        _standbyRadioButton = New System.Windows.Forms.RadioButton
        Label1 = New System.Windows.Forms.Label
        Panel2 = New System.Windows.Forms.Panel
        _helpTextLabel = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        _nextButton = New System.Windows.Forms.Button
        _exitButton = New System.Windows.Forms.Button
        _cancelButton = New System.Windows.Forms.Button
        _theTerminatorTimer = New System.Windows.Forms.Timer(Me.components)
        _helpButton = New System.Windows.Forms.Button
        CType(Me._systemImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        '_systemImage
        '
        Me._systemImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._systemImage.Location = New System.Drawing.Point(8, 12)
        Me._systemImage.Name = "_systemImage"
        Me._systemImage.Size = New System.Drawing.Size(131, 151)
        Me._systemImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._systemImage.TabIndex = 0
        Me._systemImage.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._terminateRadioButton)
        Me.Panel1.Controls.Add(Me._shutdownRadioButton)
        Me.Panel1.Controls.Add(Me._standbyRadioButton)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(148, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(320, 108)
        Me.Panel1.TabIndex = 0
        '
        '_terminateRadioButton
        '
        Me._terminateRadioButton.Location = New System.Drawing.Point(20, 80)
        Me._terminateRadioButton.Name = "_terminateRadioButton"
        Me._terminateRadioButton.Size = New System.Drawing.Size(284, 24)
        Me._terminateRadioButton.TabIndex = 4
        Me._terminateRadioButton.Text = "&Exit the software"
        '
        '_shutdownRadioButton
        '
        Me._shutdownRadioButton.Location = New System.Drawing.Point(20, 52)
        Me._shutdownRadioButton.Name = "_shutdownRadioButton"
        Me._shutdownRadioButton.Size = New System.Drawing.Size(284, 24)
        Me._shutdownRadioButton.TabIndex = 3
        Me._shutdownRadioButton.Text = "&Shut down instrument for a long term period"
        '
        '_standbyRadioButton
        '
        Me._standbyRadioButton.Location = New System.Drawing.Point(20, 24)
        Me._standbyRadioButton.Name = "_standbyRadioButton"
        Me._standbyRadioButton.Size = New System.Drawing.Size(284, 24)
        Me._standbyRadioButton.TabIndex = 1
        Me._standbyRadioButton.Text = "&Leave instrument in standby mode"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(268, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "What do you want to do with the instrument?"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me._helpTextLabel)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(148, 128)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(404, 88)
        Me.Panel2.TabIndex = 1
        '
        '_helpTextLabel
        '
        Me._helpTextLabel.Location = New System.Drawing.Point(8, 4)
        Me._helpTextLabel.Name = "_helpTextLabel"
        Me._helpTextLabel.Size = New System.Drawing.Size(396, 80)
        Me._helpTextLabel.TabIndex = 0
        Me._helpTextLabel.Text = "_helpTextLabel"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(400, 2)
        Me.Label2.TabIndex = 1
        '
        '_nextButton
        '
        Me._nextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._nextButton.Location = New System.Drawing.Point(396, 220)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 3
        Me._nextButton.Text = "&Next >"
        '
        '_exitButton
        '
        Me._exitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._exitButton.Location = New System.Drawing.Point(372, 236)
        Me._exitButton.Name = "_exitButton"
        Me._exitButton.Size = New System.Drawing.Size(75, 23)
        Me._exitButton.TabIndex = 4
        Me._exitButton.Text = "E&xit"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(476, 220)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 5
        Me._cancelButton.Text = "Cancel"
        '
        '_theTerminatorTimer
        '
        Me._theTerminatorTimer.Interval = 50
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 220)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        'ExitSoftwareDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(558, 251)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._exitButton)
        Me.Controls.Add(Me._nextButton)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me._systemImage)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExitSoftwareDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = _EXITSOFTWARE_SECTION
        CType(Me._systemImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
