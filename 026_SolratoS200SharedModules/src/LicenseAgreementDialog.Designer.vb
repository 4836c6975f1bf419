Imports Solrato.Windows.Forms

Partial Class LicenseAgreementDialog
    Inherits CloseableBaseForm

    Friend WithEvents Label_SepratorBottom As System.Windows.Forms.Label
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _tableLayoutPanelBottom As System.Windows.Forms.TableLayoutPanel
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _acceptButton As System.Windows.Forms.Button
    Friend WithEvents _licenseTextbox As System.Windows.Forms.RichTextBox
    Friend WithEvents _checkboxPanel As System.Windows.Forms.Panel
    Friend WithEvents _acceptLicenseTermsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _startUpShowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _licenseAgreementLabel As System.Windows.Forms.Label
    Friend WithEvents _headerLabel As System.Windows.Forms.Label
    Friend WithEvents _tableLayout As System.Windows.Forms.TableLayoutPanel

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label_SepratorBottom = New System.Windows.Forms.Label
        Me._bottomPanel = New System.Windows.Forms.Panel
        Me._tableLayoutPanelBottom = New System.Windows.Forms.TableLayoutPanel
        Me._closeButton = New System.Windows.Forms.Button
        Me._acceptButton = New System.Windows.Forms.Button
        Me._licenseTextbox = New System.Windows.Forms.RichTextBox
        Me._checkboxPanel = New System.Windows.Forms.Panel
        Me._acceptLicenseTermsCheckBox = New System.Windows.Forms.CheckBox
        Me._startUpShowCheckBox = New System.Windows.Forms.CheckBox
        Me._licenseAgreementLabel = New System.Windows.Forms.Label
        Me._headerLabel = New System.Windows.Forms.Label
        Me._tableLayout = New System.Windows.Forms.TableLayoutPanel
        Me._bottomPanel.SuspendLayout()
        Me._tableLayoutPanelBottom.SuspendLayout()
        Me._checkboxPanel.SuspendLayout()
        Me._tableLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label_SepratorBottom
        '
        Me.Label_SepratorBottom.AutoSize = True
        Me.Label_SepratorBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_SepratorBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_SepratorBottom.Location = New System.Drawing.Point(3, 546)
        Me.Label_SepratorBottom.Name = "Label_SepratorBottom"
        Me.Label_SepratorBottom.Size = New System.Drawing.Size(690, 2)
        Me.Label_SepratorBottom.TabIndex = 16
        '
        '_bottomPanel
        '
        Me._bottomPanel.Controls.Add(Me._tableLayoutPanelBottom)
        Me._bottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._bottomPanel.Location = New System.Drawing.Point(3, 551)
        Me._bottomPanel.Name = "_bottomPanel"
        Me._bottomPanel.Size = New System.Drawing.Size(690, 45)
        Me._bottomPanel.TabIndex = 11
        '
        '_tableLayoutPanelBottom
        '
        Me._tableLayoutPanelBottom.ColumnCount = 4
        Me._tableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me._tableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me._tableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me._tableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me._tableLayoutPanelBottom.Controls.Add(Me._closeButton, 2, 0)
        Me._tableLayoutPanelBottom.Controls.Add(Me._acceptButton, 1, 0)
        Me._tableLayoutPanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me._tableLayoutPanelBottom.Location = New System.Drawing.Point(0, 0)
        Me._tableLayoutPanelBottom.Name = "_tableLayoutPanelBottom"
        Me._tableLayoutPanelBottom.RowCount = 1
        Me._tableLayoutPanelBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me._tableLayoutPanelBottom.Size = New System.Drawing.Size(690, 45)
        Me._tableLayoutPanelBottom.TabIndex = 5
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me._closeButton.Location = New System.Drawing.Point(355, 3)
        Me._closeButton.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(83, 39)
        Me._closeButton.TabIndex = 3
        Me._closeButton.Text = "Close"
        '
        '_acceptButton
        '
        Me._acceptButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._acceptButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me._acceptButton.Location = New System.Drawing.Point(252, 3)
        Me._acceptButton.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me._acceptButton.Name = "_acceptButton"
        Me._acceptButton.Size = New System.Drawing.Size(83, 39)
        Me._acceptButton.TabIndex = 4
        Me._acceptButton.Text = "Accept"
        '
        '_licenseTextbox
        '
        Me._licenseTextbox.BackColor = System.Drawing.Color.White
        Me._licenseTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._licenseTextbox.Location = New System.Drawing.Point(3, 62)
        Me._licenseTextbox.Name = "_licenseTextbox"
        Me._licenseTextbox.ReadOnly = True
        Me._licenseTextbox.Size = New System.Drawing.Size(690, 432)
        Me._licenseTextbox.TabIndex = 14
        Me._licenseTextbox.Text = ""
        '
        '_checkboxPanel
        '
        Me._checkboxPanel.Controls.Add(Me._acceptLicenseTermsCheckBox)
        Me._checkboxPanel.Controls.Add(Me._startUpShowCheckBox)
        Me._checkboxPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._checkboxPanel.Location = New System.Drawing.Point(3, 500)
        Me._checkboxPanel.Name = "_checkboxPanel"
        Me._checkboxPanel.Size = New System.Drawing.Size(690, 43)
        Me._checkboxPanel.TabIndex = 9
        '
        '_acceptLicenseTermsCheckBox
        '
        Me._acceptLicenseTermsCheckBox.AutoSize = True
        Me._acceptLicenseTermsCheckBox.Dock = System.Windows.Forms.DockStyle.Top
        Me._acceptLicenseTermsCheckBox.Location = New System.Drawing.Point(0, 0)
        Me._acceptLicenseTermsCheckBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me._acceptLicenseTermsCheckBox.Name = "_acceptLicenseTermsCheckBox"
        Me._acceptLicenseTermsCheckBox.Size = New System.Drawing.Size(690, 17)
        Me._acceptLicenseTermsCheckBox.TabIndex = 8
        Me._acceptLicenseTermsCheckBox.Text = "I accept the terms in the license agreement"
        Me._acceptLicenseTermsCheckBox.UseVisualStyleBackColor = True
        '
        '_startUpShowCheckBox
        '
        Me._startUpShowCheckBox.AutoSize = True
        Me._startUpShowCheckBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._startUpShowCheckBox.Location = New System.Drawing.Point(0, 26)
        Me._startUpShowCheckBox.Name = "_startUpShowCheckBox"
        Me._startUpShowCheckBox.Size = New System.Drawing.Size(690, 17)
        Me._startUpShowCheckBox.TabIndex = 7
        Me._startUpShowCheckBox.Text = "Do not show this at start-up"
        Me._startUpShowCheckBox.UseVisualStyleBackColor = True
        '
        '_licenseAgreementLabel
        '
        Me._licenseAgreementLabel.AutoSize = True
        Me._licenseAgreementLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._licenseAgreementLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._licenseAgreementLabel.Location = New System.Drawing.Point(3, 44)
        Me._licenseAgreementLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 2)
        Me._licenseAgreementLabel.Name = "_licenseAgreementLabel"
        Me._licenseAgreementLabel.Size = New System.Drawing.Size(690, 13)
        Me._licenseAgreementLabel.TabIndex = 5
        Me._licenseAgreementLabel.Text = "License agreement for "
        '
        '_headerLabel
        '
        Me._headerLabel.AutoSize = True
        Me._headerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._headerLabel.Location = New System.Drawing.Point(3, 0)
        Me._headerLabel.Name = "_headerLabel"
        Me._headerLabel.Size = New System.Drawing.Size(300, 17)
        Me._headerLabel.TabIndex = 6
        Me._headerLabel.Text = "Please read license agreement carefully"
        '
        '_tableLayout
        '
        Me._tableLayout.ColumnCount = 1
        Me._tableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me._tableLayout.Controls.Add(Me._headerLabel, 0, 0)
        Me._tableLayout.Controls.Add(Me._licenseAgreementLabel, 0, 1)
        Me._tableLayout.Controls.Add(Me._checkboxPanel, 0, 3)
        Me._tableLayout.Controls.Add(Me._licenseTextbox, 0, 2)
        Me._tableLayout.Controls.Add(Me._bottomPanel, 0, 5)
        Me._tableLayout.Controls.Add(Me.Label_SepratorBottom, 0, 4)
        Me._tableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me._tableLayout.Location = New System.Drawing.Point(3, 3)
        Me._tableLayout.Name = "_tableLayout"
        Me._tableLayout.RowCount = 6
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.58!))
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 5.48!))
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 87.94!))
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me._tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me._tableLayout.Size = New System.Drawing.Size(696, 599)
        Me._tableLayout.TabIndex = 4
        '
        'LicenseAgreementDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(702, 605)
        Me.Controls.Add(Me._tableLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(320, 240)
        Me.Name = "LicenseAgreementDialog"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Software License Agreement"
        Me._bottomPanel.ResumeLayout(False)
        Me._tableLayoutPanelBottom.ResumeLayout(False)
        Me._checkboxPanel.ResumeLayout(False)
        Me._checkboxPanel.PerformLayout()
        Me._tableLayout.ResumeLayout(False)
        Me._tableLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
