<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RowChartUserControl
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
        Me._multipleRowsGroupBox = New System.Windows.Forms.GroupBox
        Me._rowSelectionInfoLabel = New System.Windows.Forms.Label
        Me._row6Label = New System.Windows.Forms.Label
        Me._row5Label = New System.Windows.Forms.Label
        Me._row4Label = New System.Windows.Forms.Label
        Me._row3Label = New System.Windows.Forms.Label
        Me._row2Label = New System.Windows.Forms.Label
        Me._row1Label = New System.Windows.Forms.Label
        Me._selectionModeGroupBox = New System.Windows.Forms.GroupBox
        Me._multipleRowsRadioButton = New System.Windows.Forms.RadioButton
        Me._singleRowRadioButton = New System.Windows.Forms.RadioButton
        Me.NumericalIntervalControl6 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl5 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl4 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl3 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl2 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl1 = New DipCheck.NumericalIntervalControl
        Me._multipleRowsGroupBox.SuspendLayout()
        Me._selectionModeGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_multipleRowsGroupBox
        '
        Me._multipleRowsGroupBox.Controls.Add(Me._rowSelectionInfoLabel)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl6)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl5)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl4)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl3)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl2)
        Me._multipleRowsGroupBox.Controls.Add(Me.NumericalIntervalControl1)
        Me._multipleRowsGroupBox.Controls.Add(Me._row6Label)
        Me._multipleRowsGroupBox.Controls.Add(Me._row5Label)
        Me._multipleRowsGroupBox.Controls.Add(Me._row4Label)
        Me._multipleRowsGroupBox.Controls.Add(Me._row3Label)
        Me._multipleRowsGroupBox.Controls.Add(Me._row2Label)
        Me._multipleRowsGroupBox.Controls.Add(Me._row1Label)
        Me._multipleRowsGroupBox.Location = New System.Drawing.Point(230, 0)
        Me._multipleRowsGroupBox.Name = "_multipleRowsGroupBox"
        Me._multipleRowsGroupBox.Size = New System.Drawing.Size(279, 182)
        Me._multipleRowsGroupBox.TabIndex = 4
        Me._multipleRowsGroupBox.TabStop = False
        Me._multipleRowsGroupBox.Text = "Selection of Rows"
        '
        '_rowSelectionInfoLabel
        '
        Me._rowSelectionInfoLabel.Location = New System.Drawing.Point(113, 20)
        Me._rowSelectionInfoLabel.Name = "_rowSelectionInfoLabel"
        Me._rowSelectionInfoLabel.Size = New System.Drawing.Size(160, 94)
        Me._rowSelectionInfoLabel.TabIndex = 17
        Me._rowSelectionInfoLabel.Text = "Type the row numbers to include in the chart. Note that an average of consecutive" & _
            " rows is calculated when using the X-Y format, for example ""8-12""."
        '
        '_row6Label
        '
        Me._row6Label.AutoSize = True
        Me._row6Label.Location = New System.Drawing.Point(7, 153)
        Me._row6Label.Name = "_row6Label"
        Me._row6Label.Size = New System.Drawing.Size(13, 13)
        Me._row6Label.TabIndex = 10
        Me._row6Label.Text = "6"
        '
        '_row5Label
        '
        Me._row5Label.AutoSize = True
        Me._row5Label.Location = New System.Drawing.Point(7, 127)
        Me._row5Label.Name = "_row5Label"
        Me._row5Label.Size = New System.Drawing.Size(13, 13)
        Me._row5Label.TabIndex = 8
        Me._row5Label.Text = "5"
        '
        '_row4Label
        '
        Me._row4Label.AutoSize = True
        Me._row4Label.Location = New System.Drawing.Point(7, 101)
        Me._row4Label.Name = "_row4Label"
        Me._row4Label.Size = New System.Drawing.Size(13, 13)
        Me._row4Label.TabIndex = 6
        Me._row4Label.Text = "4"
        '
        '_row3Label
        '
        Me._row3Label.AutoSize = True
        Me._row3Label.Location = New System.Drawing.Point(7, 75)
        Me._row3Label.Name = "_row3Label"
        Me._row3Label.Size = New System.Drawing.Size(13, 13)
        Me._row3Label.TabIndex = 4
        Me._row3Label.Text = "3"
        '
        '_row2Label
        '
        Me._row2Label.AutoSize = True
        Me._row2Label.Location = New System.Drawing.Point(7, 49)
        Me._row2Label.Name = "_row2Label"
        Me._row2Label.Size = New System.Drawing.Size(13, 13)
        Me._row2Label.TabIndex = 2
        Me._row2Label.Text = "2"
        '
        '_row1Label
        '
        Me._row1Label.AutoSize = True
        Me._row1Label.Location = New System.Drawing.Point(7, 24)
        Me._row1Label.Name = "_row1Label"
        Me._row1Label.Size = New System.Drawing.Size(13, 13)
        Me._row1Label.TabIndex = 0
        Me._row1Label.Text = "1"
        '
        '_selectionModeGroupBox
        '
        Me._selectionModeGroupBox.Controls.Add(Me._multipleRowsRadioButton)
        Me._selectionModeGroupBox.Controls.Add(Me._singleRowRadioButton)
        Me._selectionModeGroupBox.Location = New System.Drawing.Point(3, 0)
        Me._selectionModeGroupBox.Name = "_selectionModeGroupBox"
        Me._selectionModeGroupBox.Size = New System.Drawing.Size(221, 69)
        Me._selectionModeGroupBox.TabIndex = 3
        Me._selectionModeGroupBox.TabStop = False
        Me._selectionModeGroupBox.Text = "Selection Mode"
        '
        '_multipleRowsRadioButton
        '
        Me._multipleRowsRadioButton.AutoSize = True
        Me._multipleRowsRadioButton.Location = New System.Drawing.Point(6, 42)
        Me._multipleRowsRadioButton.Name = "_multipleRowsRadioButton"
        Me._multipleRowsRadioButton.Size = New System.Drawing.Size(86, 17)
        Me._multipleRowsRadioButton.TabIndex = 2
        Me._multipleRowsRadioButton.Text = "Multiple rows"
        Me._multipleRowsRadioButton.UseVisualStyleBackColor = True
        '
        '_singleRowRadioButton
        '
        Me._singleRowRadioButton.AutoSize = True
        Me._singleRowRadioButton.Checked = True
        Me._singleRowRadioButton.Location = New System.Drawing.Point(6, 19)
        Me._singleRowRadioButton.Name = "_singleRowRadioButton"
        Me._singleRowRadioButton.Size = New System.Drawing.Size(201, 17)
        Me._singleRowRadioButton.TabIndex = 1
        Me._singleRowRadioButton.TabStop = True
        Me._singleRowRadioButton.Text = "Single row (click in the detector view)"
        Me._singleRowRadioButton.UseVisualStyleBackColor = True
        '
        'NumericalIntervalControl6
        '
        Me.NumericalIntervalControl6.Location = New System.Drawing.Point(26, 152)
        Me.NumericalIntervalControl6.Name = "NumericalIntervalControl6"
        Me.NumericalIntervalControl6.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl6.TabIndex = 16
        '
        'NumericalIntervalControl5
        '
        Me.NumericalIntervalControl5.Location = New System.Drawing.Point(26, 125)
        Me.NumericalIntervalControl5.Name = "NumericalIntervalControl5"
        Me.NumericalIntervalControl5.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl5.TabIndex = 15
        '
        'NumericalIntervalControl4
        '
        Me.NumericalIntervalControl4.Location = New System.Drawing.Point(26, 99)
        Me.NumericalIntervalControl4.Name = "NumericalIntervalControl4"
        Me.NumericalIntervalControl4.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl4.TabIndex = 14
        '
        'NumericalIntervalControl3
        '
        Me.NumericalIntervalControl3.Location = New System.Drawing.Point(26, 73)
        Me.NumericalIntervalControl3.Name = "NumericalIntervalControl3"
        Me.NumericalIntervalControl3.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl3.TabIndex = 13
        '
        'NumericalIntervalControl2
        '
        Me.NumericalIntervalControl2.Location = New System.Drawing.Point(26, 47)
        Me.NumericalIntervalControl2.Name = "NumericalIntervalControl2"
        Me.NumericalIntervalControl2.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl2.TabIndex = 12
        '
        'NumericalIntervalControl1
        '
        Me.NumericalIntervalControl1.Location = New System.Drawing.Point(26, 21)
        Me.NumericalIntervalControl1.Name = "NumericalIntervalControl1"
        Me.NumericalIntervalControl1.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl1.TabIndex = 11
        '
        'RowChartUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._multipleRowsGroupBox)
        Me.Controls.Add(Me._selectionModeGroupBox)
        Me.Name = "RowChartUserControl"
        Me.Size = New System.Drawing.Size(514, 187)
        Me._multipleRowsGroupBox.ResumeLayout(False)
        Me._multipleRowsGroupBox.PerformLayout()
        Me._selectionModeGroupBox.ResumeLayout(False)
        Me._selectionModeGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _multipleRowsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents NumericalIntervalControl6 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl5 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl4 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl3 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl2 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl1 As DipCheck.NumericalIntervalControl
    Friend WithEvents _row6Label As System.Windows.Forms.Label
    Friend WithEvents _row5Label As System.Windows.Forms.Label
    Friend WithEvents _row4Label As System.Windows.Forms.Label
    Friend WithEvents _row3Label As System.Windows.Forms.Label
    Friend WithEvents _row2Label As System.Windows.Forms.Label
    Friend WithEvents _row1Label As System.Windows.Forms.Label
    Friend WithEvents _selectionModeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _multipleRowsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _singleRowRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _rowSelectionInfoLabel As System.Windows.Forms.Label

End Class
