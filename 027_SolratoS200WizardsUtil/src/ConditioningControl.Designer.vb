<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConditioningControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If

            If Not _conditioningHandler Is Nothing Then
                Me._conditioningHandler.Dispose()
                Me._conditioningHandler = Nothing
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
        Me.components = New System.ComponentModel.Container
        Me._conditioningGroupBox = New System.Windows.Forms.GroupBox
        Me._numberOfInjectsComboBox = New System.Windows.Forms.ComboBox
        Me._numberOfCyclesLabel = New System.Windows.Forms.Label
        Me._solutionTextBox = New Solrato.S200.WizardsUtil.CommandValidationTextBox(Me.components)
        Me._regenration2SolutionLabel = New System.Windows.Forms.Label
        Me._sample1ContactTimeUnitLabel = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New Solrato.S200.WizardsUtil.CommandValidationTextBox(Me.components)
        Me._sample1ContactTimeLabel = New System.Windows.Forms.Label
        Me._runConditioningCheckBox = New System.Windows.Forms.CheckBox
        Me._conditioningGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_conditioningGroupBox
        '
        Me._conditioningGroupBox.Controls.Add(Me._numberOfInjectsComboBox)
        Me._conditioningGroupBox.Controls.Add(Me._numberOfCyclesLabel)
        Me._conditioningGroupBox.Controls.Add(Me._solutionTextBox)
        Me._conditioningGroupBox.Controls.Add(Me._regenration2SolutionLabel)
        Me._conditioningGroupBox.Controls.Add(Me._sample1ContactTimeUnitLabel)
        Me._conditioningGroupBox.Controls.Add(Me._contactTimeTextBox)
        Me._conditioningGroupBox.Controls.Add(Me._sample1ContactTimeLabel)
        Me._conditioningGroupBox.Controls.Add(Me._runConditioningCheckBox)
        Me._conditioningGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._conditioningGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._conditioningGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._conditioningGroupBox.Name = "_conditioningGroupBox"
        Me._conditioningGroupBox.Size = New System.Drawing.Size(345, 108)
        Me._conditioningGroupBox.TabIndex = 0
        Me._conditioningGroupBox.TabStop = False
        Me._conditioningGroupBox.Text = "Conditioning"
        '
        '_numberOfInjectsComboBox
        '
        Me._numberOfInjectsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._numberOfInjectsComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._numberOfInjectsComboBox.Location = New System.Drawing.Point(287, 72)
        Me._numberOfInjectsComboBox.Name = "_numberOfInjectsComboBox"
        Me._numberOfInjectsComboBox.Size = New System.Drawing.Size(47, 21)
        Me._numberOfInjectsComboBox.TabIndex = 10
        '
        '_numberOfCyclesLabel
        '
        Me._numberOfCyclesLabel.AutoSize = True
        Me._numberOfCyclesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._numberOfCyclesLabel.Location = New System.Drawing.Point(179, 75)
        Me._numberOfCyclesLabel.Name = "_numberOfCyclesLabel"
        Me._numberOfCyclesLabel.Size = New System.Drawing.Size(106, 13)
        Me._numberOfCyclesLabel.TabIndex = 9
        Me._numberOfCyclesLabel.Text = "Number of injections:"
        '
        '_solutionTextBox
        '
        Me._solutionTextBox.Command = Nothing
        Me._solutionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._solutionTextBox.Location = New System.Drawing.Point(112, 45)
        Me._solutionTextBox.Name = "_solutionTextBox"
        Me._solutionTextBox.Size = New System.Drawing.Size(222, 20)
        Me._solutionTextBox.TabIndex = 2
        Me._solutionTextBox.ValidationField = Solrato.S200.WizardsUtil.CommandValidationTextBox.ValidationFieldType.SolutionName
        '
        '_regenration2SolutionLabel
        '
        Me._regenration2SolutionLabel.AutoSize = True
        Me._regenration2SolutionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._regenration2SolutionLabel.Location = New System.Drawing.Point(23, 49)
        Me._regenration2SolutionLabel.Name = "_regenration2SolutionLabel"
        Me._regenration2SolutionLabel.Size = New System.Drawing.Size(48, 13)
        Me._regenration2SolutionLabel.TabIndex = 1
        Me._regenration2SolutionLabel.Text = "&Solution:"
        '
        '_sample1ContactTimeUnitLabel
        '
        Me._sample1ContactTimeUnitLabel.AutoSize = True
        Me._sample1ContactTimeUnitLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._sample1ContactTimeUnitLabel.Location = New System.Drawing.Point(154, 75)
        Me._sample1ContactTimeUnitLabel.Name = "_sample1ContactTimeUnitLabel"
        Me._sample1ContactTimeUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me._sample1ContactTimeUnitLabel.TabIndex = 5
        Me._sample1ContactTimeUnitLabel.Text = "(s)"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Command = Nothing
        Me._contactTimeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._contactTimeTextBox.Location = New System.Drawing.Point(112, 71)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(40, 20)
        Me._contactTimeTextBox.TabIndex = 4
        Me._contactTimeTextBox.ValidationField = Solrato.S200.WizardsUtil.CommandValidationTextBox.ValidationFieldType.SolutionName
        '
        '_sample1ContactTimeLabel
        '
        Me._sample1ContactTimeLabel.AutoSize = True
        Me._sample1ContactTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._sample1ContactTimeLabel.Location = New System.Drawing.Point(23, 75)
        Me._sample1ContactTimeLabel.Name = "_sample1ContactTimeLabel"
        Me._sample1ContactTimeLabel.Size = New System.Drawing.Size(69, 13)
        Me._sample1ContactTimeLabel.TabIndex = 3
        Me._sample1ContactTimeLabel.Text = "C&ontact time:"
        '
        '_runConditioningCheckBox
        '
        Me._runConditioningCheckBox.AutoSize = True
        Me._runConditioningCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._runConditioningCheckBox.Location = New System.Drawing.Point(11, 20)
        Me._runConditioningCheckBox.Name = "_runConditioningCheckBox"
        Me._runConditioningCheckBox.Size = New System.Drawing.Size(134, 17)
        Me._runConditioningCheckBox.TabIndex = 0
        Me._runConditioningCheckBox.Text = "&Run conditioning cycle"
        '
        'ConditioningControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._conditioningGroupBox)
        Me.Name = "ConditioningControl"
        Me.Size = New System.Drawing.Size(345, 108)
        Me._conditioningGroupBox.ResumeLayout(False)
        Me._conditioningGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _conditioningGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _runConditioningCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _sample1ContactTimeUnitLabel As System.Windows.Forms.Label
    Friend WithEvents _contactTimeTextBox As Solrato.S200.WizardsUtil.CommandValidationTextBox
    Friend WithEvents _sample1ContactTimeLabel As System.Windows.Forms.Label
    Friend WithEvents _solutionTextBox As Solrato.S200.WizardsUtil.CommandValidationTextBox
    Friend WithEvents _regenration2SolutionLabel As System.Windows.Forms.Label
    Private WithEvents _numberOfInjectsComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _numberOfCyclesLabel As System.Windows.Forms.Label

End Class
