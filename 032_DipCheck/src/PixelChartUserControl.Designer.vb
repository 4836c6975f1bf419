<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PixelChartUserControl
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
        Me._multiplePixelsGroupBox = New System.Windows.Forms.GroupBox
        Me._pixel6Label = New System.Windows.Forms.Label
        Me._pixel5Label = New System.Windows.Forms.Label
        Me._pixel4Label = New System.Windows.Forms.Label
        Me._pixel3Label = New System.Windows.Forms.Label
        Me._pixel2Label = New System.Windows.Forms.Label
        Me._pixel1Label = New System.Windows.Forms.Label
        Me._pixelModeGroupBox = New System.Windows.Forms.GroupBox
        Me._multiplePixelsRadioButton = New System.Windows.Forms.RadioButton
        Me._singlePixelRadioButton = New System.Windows.Forms.RadioButton
        Me._pixelSelectionInfoLabel = New System.Windows.Forms.Label
        Me.NumericalIntervalControl6 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl5 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl4 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl3 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl2 = New DipCheck.NumericalIntervalControl
        Me.NumericalIntervalControl1 = New DipCheck.NumericalIntervalControl
        Me._multiplePixelsGroupBox.SuspendLayout()
        Me._pixelModeGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_multiplePixelsGroupBox
        '
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixelSelectionInfoLabel)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl6)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl5)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl4)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl3)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl2)
        Me._multiplePixelsGroupBox.Controls.Add(Me.NumericalIntervalControl1)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel6Label)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel5Label)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel4Label)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel3Label)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel2Label)
        Me._multiplePixelsGroupBox.Controls.Add(Me._pixel1Label)
        Me._multiplePixelsGroupBox.Location = New System.Drawing.Point(230, 0)
        Me._multiplePixelsGroupBox.Name = "_multiplePixelsGroupBox"
        Me._multiplePixelsGroupBox.Size = New System.Drawing.Size(279, 182)
        Me._multiplePixelsGroupBox.TabIndex = 5
        Me._multiplePixelsGroupBox.TabStop = False
        Me._multiplePixelsGroupBox.Text = "Selection of Pixels"
        '
        '_pixel6Label
        '
        Me._pixel6Label.AutoSize = True
        Me._pixel6Label.Location = New System.Drawing.Point(7, 153)
        Me._pixel6Label.Name = "_pixel6Label"
        Me._pixel6Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel6Label.TabIndex = 10
        Me._pixel6Label.Text = "6"
        '
        '_pixel5Label
        '
        Me._pixel5Label.AutoSize = True
        Me._pixel5Label.Location = New System.Drawing.Point(7, 127)
        Me._pixel5Label.Name = "_pixel5Label"
        Me._pixel5Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel5Label.TabIndex = 8
        Me._pixel5Label.Text = "5"
        '
        '_pixel4Label
        '
        Me._pixel4Label.AutoSize = True
        Me._pixel4Label.Location = New System.Drawing.Point(7, 101)
        Me._pixel4Label.Name = "_pixel4Label"
        Me._pixel4Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel4Label.TabIndex = 6
        Me._pixel4Label.Text = "4"
        '
        '_pixel3Label
        '
        Me._pixel3Label.AutoSize = True
        Me._pixel3Label.Location = New System.Drawing.Point(7, 75)
        Me._pixel3Label.Name = "_pixel3Label"
        Me._pixel3Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel3Label.TabIndex = 4
        Me._pixel3Label.Text = "3"
        '
        '_pixel2Label
        '
        Me._pixel2Label.AutoSize = True
        Me._pixel2Label.Location = New System.Drawing.Point(7, 49)
        Me._pixel2Label.Name = "_pixel2Label"
        Me._pixel2Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel2Label.TabIndex = 2
        Me._pixel2Label.Text = "2"
        '
        '_pixel1Label
        '
        Me._pixel1Label.AutoSize = True
        Me._pixel1Label.Location = New System.Drawing.Point(7, 23)
        Me._pixel1Label.Name = "_pixel1Label"
        Me._pixel1Label.Size = New System.Drawing.Size(13, 13)
        Me._pixel1Label.TabIndex = 0
        Me._pixel1Label.Text = "1"
        '
        '_pixelModeGroupBox
        '
        Me._pixelModeGroupBox.Controls.Add(Me._multiplePixelsRadioButton)
        Me._pixelModeGroupBox.Controls.Add(Me._singlePixelRadioButton)
        Me._pixelModeGroupBox.Location = New System.Drawing.Point(3, 0)
        Me._pixelModeGroupBox.Name = "_pixelModeGroupBox"
        Me._pixelModeGroupBox.Size = New System.Drawing.Size(221, 69)
        Me._pixelModeGroupBox.TabIndex = 4
        Me._pixelModeGroupBox.TabStop = False
        Me._pixelModeGroupBox.Text = "Selection Mode"
        '
        '_multiplePixelsRadioButton
        '
        Me._multiplePixelsRadioButton.AutoSize = True
        Me._multiplePixelsRadioButton.Location = New System.Drawing.Point(6, 42)
        Me._multiplePixelsRadioButton.Name = "_multiplePixelsRadioButton"
        Me._multiplePixelsRadioButton.Size = New System.Drawing.Size(90, 17)
        Me._multiplePixelsRadioButton.TabIndex = 2
        Me._multiplePixelsRadioButton.Text = "Multiple pixels"
        Me._multiplePixelsRadioButton.UseVisualStyleBackColor = True
        '
        '_singlePixelRadioButton
        '
        Me._singlePixelRadioButton.AutoSize = True
        Me._singlePixelRadioButton.Checked = True
        Me._singlePixelRadioButton.Location = New System.Drawing.Point(6, 19)
        Me._singlePixelRadioButton.Name = "_singlePixelRadioButton"
        Me._singlePixelRadioButton.Size = New System.Drawing.Size(205, 17)
        Me._singlePixelRadioButton.TabIndex = 1
        Me._singlePixelRadioButton.TabStop = True
        Me._singlePixelRadioButton.Text = "Single pixel (click in the detector view)"
        Me._singlePixelRadioButton.UseVisualStyleBackColor = True
        '
        '_pixelSelectionInfoLabel
        '
        Me._pixelSelectionInfoLabel.Location = New System.Drawing.Point(113, 20)
        Me._pixelSelectionInfoLabel.Name = "_pixelSelectionInfoLabel"
        Me._pixelSelectionInfoLabel.Size = New System.Drawing.Size(160, 94)
        Me._pixelSelectionInfoLabel.TabIndex = 23
        Me._pixelSelectionInfoLabel.Text = "Type the pixel numbers to include in the chart."
        '
        'NumericalIntervalControl6
        '
        Me.NumericalIntervalControl6.Location = New System.Drawing.Point(26, 152)
        Me.NumericalIntervalControl6.Name = "NumericalIntervalControl6"
        Me.NumericalIntervalControl6.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl6.TabIndex = 22
        '
        'NumericalIntervalControl5
        '
        Me.NumericalIntervalControl5.Location = New System.Drawing.Point(26, 125)
        Me.NumericalIntervalControl5.Name = "NumericalIntervalControl5"
        Me.NumericalIntervalControl5.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl5.TabIndex = 21
        '
        'NumericalIntervalControl4
        '
        Me.NumericalIntervalControl4.Location = New System.Drawing.Point(26, 99)
        Me.NumericalIntervalControl4.Name = "NumericalIntervalControl4"
        Me.NumericalIntervalControl4.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl4.TabIndex = 20
        '
        'NumericalIntervalControl3
        '
        Me.NumericalIntervalControl3.Location = New System.Drawing.Point(26, 73)
        Me.NumericalIntervalControl3.Name = "NumericalIntervalControl3"
        Me.NumericalIntervalControl3.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl3.TabIndex = 19
        '
        'NumericalIntervalControl2
        '
        Me.NumericalIntervalControl2.Location = New System.Drawing.Point(26, 47)
        Me.NumericalIntervalControl2.Name = "NumericalIntervalControl2"
        Me.NumericalIntervalControl2.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl2.TabIndex = 18
        '
        'NumericalIntervalControl1
        '
        Me.NumericalIntervalControl1.Location = New System.Drawing.Point(26, 21)
        Me.NumericalIntervalControl1.Name = "NumericalIntervalControl1"
        Me.NumericalIntervalControl1.Size = New System.Drawing.Size(68, 21)
        Me.NumericalIntervalControl1.TabIndex = 17
        '
        'PixelChartUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._multiplePixelsGroupBox)
        Me.Controls.Add(Me._pixelModeGroupBox)
        Me.Name = "PixelChartUserControl"
        Me.Size = New System.Drawing.Size(513, 188)
        Me._multiplePixelsGroupBox.ResumeLayout(False)
        Me._multiplePixelsGroupBox.PerformLayout()
        Me._pixelModeGroupBox.ResumeLayout(False)
        Me._pixelModeGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _multiplePixelsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _pixel6Label As System.Windows.Forms.Label
    Friend WithEvents _pixel5Label As System.Windows.Forms.Label
    Friend WithEvents _pixel4Label As System.Windows.Forms.Label
    Friend WithEvents _pixel3Label As System.Windows.Forms.Label
    Friend WithEvents _pixel2Label As System.Windows.Forms.Label
    Friend WithEvents _pixel1Label As System.Windows.Forms.Label
    Friend WithEvents _pixelModeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _multiplePixelsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _singlePixelRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents NumericalIntervalControl6 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl5 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl4 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl3 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl2 As DipCheck.NumericalIntervalControl
    Friend WithEvents NumericalIntervalControl1 As DipCheck.NumericalIntervalControl
    Friend WithEvents _pixelSelectionInfoLabel As System.Windows.Forms.Label

End Class
