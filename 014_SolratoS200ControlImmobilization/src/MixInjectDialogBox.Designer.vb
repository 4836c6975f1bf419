<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MixInjectDialogBox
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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _solutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents _addButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents _mixPercentTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents _mixWithTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _buttonsPanel As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me._solutionTextBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me._addButton = New System.Windows.Forms.Button
        Me._buttonsPanel = New System.Windows.Forms.Panel
        Me._cancelButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me._mixPercentTextBox = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me._mixWithTextBox = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me._buttonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Solution:"
        '
        '_solutionTextBox
        '
        Me._solutionTextBox.Location = New System.Drawing.Point(80, 8)
        Me._solutionTextBox.Name = "_solutionTextBox"
        Me._solutionTextBox.Size = New System.Drawing.Size(176, 20)
        Me._solutionTextBox.TabIndex = 1
        Me._solutionTextBox.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Contact &time:"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Location = New System.Drawing.Point(80, 92)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(32, 20)
        Me._contactTimeTextBox.TabIndex = 8
        Me._contactTimeTextBox.Text = "180"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(112, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 20)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "(s)"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "&Flow rate:"
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Location = New System.Drawing.Point(80, 120)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(32, 20)
        Me._flowRateTextBox.TabIndex = 11
        Me._flowRateTextBox.Text = "30"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(112, 124)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 20)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "(µl/min)"
        '
        '_addButton
        '
        Me._addButton.Location = New System.Drawing.Point(0, 8)
        Me._addButton.Name = "_addButton"
        Me._addButton.TabIndex = 1
        Me._addButton.Text = "&Add"
        '
        '_buttonsPanel
        '
        Me._buttonsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._buttonsPanel.Controls.Add(Me._cancelButton)
        Me._buttonsPanel.Controls.Add(Me._helpButton)
        Me._buttonsPanel.Controls.Add(Me._addButton)
        Me._buttonsPanel.Controls.Add(Me._okButton)
        Me._buttonsPanel.Location = New System.Drawing.Point(264, 0)
        Me._buttonsPanel.Name = "_buttonsPanel"
        Me._buttonsPanel.Size = New System.Drawing.Size(84, 120)
        Me._buttonsPanel.TabIndex = 13
        '
        '_cancelButton
        '
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(0, 36)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "Cancel"
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(0, 68)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 3
        Me._helpButton.Text = "&Help"
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(0, 8)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 0
        Me._okButton.Text = "OK"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(52, 20)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "&Mix with:"
        '
        '_mixPercentTextBox
        '
        Me._mixPercentTextBox.Location = New System.Drawing.Point(80, 64)
        Me._mixPercentTextBox.Name = "_mixPercentTextBox"
        Me._mixPercentTextBox.Size = New System.Drawing.Size(32, 20)
        Me._mixPercentTextBox.TabIndex = 5
        Me._mixPercentTextBox.Text = "50"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(112, 68)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(144, 20)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "(%) of mix with solution"
        '
        '_mixWithTextBox
        '
        Me._mixWithTextBox.Location = New System.Drawing.Point(80, 36)
        Me._mixWithTextBox.Name = "_mixWithTextBox"
        Me._mixWithTextBox.Size = New System.Drawing.Size(176, 20)
        Me._mixWithTextBox.TabIndex = 3
        Me._mixWithTextBox.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 68)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 20)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Fra&ction:"
        '
        'MixInjectDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(346, 148)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me._mixWithTextBox)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me._mixPercentTextBox)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me._buttonsPanel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me._flowRateTextBox)
        Me.Controls.Add(Me._contactTimeTextBox)
        Me.Controls.Add(Me._solutionTextBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MixInjectDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mix & Inject"
        Me._buttonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
