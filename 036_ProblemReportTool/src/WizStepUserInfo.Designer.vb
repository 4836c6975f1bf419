Partial Class WizStepUserInfo
    Inherits ProblemReportTool.WizStepBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _gbxFrame As System.Windows.Forms.GroupBox
    Friend WithEvents _lblReported As System.Windows.Forms.Label
    Friend WithEvents _lblCompany As System.Windows.Forms.Label
    Friend WithEvents _lblEmail As System.Windows.Forms.Label
    Friend WithEvents _tbxReported As System.Windows.Forms.TextBox
    Friend WithEvents _tbxCompany As System.Windows.Forms.TextBox
    Friend WithEvents _tbxEmail As System.Windows.Forms.TextBox
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._gbxFrame = New System.Windows.Forms.GroupBox()
        Me._tbxReported = New System.Windows.Forms.TextBox()
        Me._lblReported = New System.Windows.Forms.Label()
        Me._lblCompany = New System.Windows.Forms.Label()
        Me._lblEmail = New System.Windows.Forms.Label()
        Me._tbxCompany = New System.Windows.Forms.TextBox()
        Me._tbxEmail = New System.Windows.Forms.TextBox()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._gbxFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        '_gbxFrame
        '
        Me._gbxFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._gbxFrame.Controls.Add(Me._tbxReported)
        Me._gbxFrame.Controls.Add(Me._lblReported)
        Me._gbxFrame.Controls.Add(Me._lblCompany)
        Me._gbxFrame.Controls.Add(Me._lblEmail)
        Me._gbxFrame.Controls.Add(Me._tbxCompany)
        Me._gbxFrame.Controls.Add(Me._tbxEmail)
        Me._gbxFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._gbxFrame.Location = New System.Drawing.Point(0, 0)
        Me._gbxFrame.Name = "_gbxFrame"
        Me._gbxFrame.Size = New System.Drawing.Size(544, 184)
        Me._gbxFrame.TabIndex = 0
        Me._gbxFrame.TabStop = False
        Me._gbxFrame.Tag = "User Information"
        '
        '_tbxReported
        '
        Me._tbxReported.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._tbxReported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._tbxReported.Location = New System.Drawing.Point(88, 32)
        Me._tbxReported.MaxLength = 30
        Me._tbxReported.Name = "_tbxReported"
        Me._tbxReported.Size = New System.Drawing.Size(416, 20)
        Me._tbxReported.TabIndex = 1
        Me._tbxReported.Text = ""
        Me._toolTip.SetToolTip(Me._tbxReported, "Enter name of person responsible for creating this problem report")
        '
        '_lblReported
        '
        Me._lblReported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblReported.Location = New System.Drawing.Point(16, 36)
        Me._lblReported.Name = "_lblReported"
        Me._lblReported.Size = New System.Drawing.Size(72, 16)
        Me._lblReported.TabIndex = 0
        Me._lblReported.Text = "Reported by:"
        '
        '_lblCompany
        '
        Me._lblCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblCompany.Location = New System.Drawing.Point(16, 60)
        Me._lblCompany.Name = "_lblCompany"
        Me._lblCompany.Size = New System.Drawing.Size(64, 16)
        Me._lblCompany.TabIndex = 0
        Me._lblCompany.Text = "Company:"
        '
        '_lblEmail
        '
        Me._lblEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblEmail.Location = New System.Drawing.Point(16, 84)
        Me._lblEmail.Name = "_lblEmail"
        Me._lblEmail.Size = New System.Drawing.Size(48, 16)
        Me._lblEmail.TabIndex = 0
        Me._lblEmail.Text = "E-mail:"
        '
        '_tbxCompany
        '
        Me._tbxCompany.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._tbxCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._tbxCompany.Location = New System.Drawing.Point(88, 56)
        Me._tbxCompany.MaxLength = 30
        Me._tbxCompany.Name = "_tbxCompany"
        Me._tbxCompany.Size = New System.Drawing.Size(416, 20)
        Me._tbxCompany.TabIndex = 1
        Me._tbxCompany.Text = ""
        Me._toolTip.SetToolTip(Me._tbxCompany, "Enter name of company or institution")
        '
        '_tbxEmail
        '
        Me._tbxEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._tbxEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._tbxEmail.Location = New System.Drawing.Point(88, 80)
        Me._tbxEmail.MaxLength = 60
        Me._tbxEmail.Name = "_tbxEmail"
        Me._tbxEmail.Size = New System.Drawing.Size(416, 20)
        Me._tbxEmail.TabIndex = 1
        Me._tbxEmail.Text = ""
        Me._toolTip.SetToolTip(Me._tbxEmail, "Enter e-mail address to contact person")
        '
        'WizStepUserInfo
        '
        Me.Controls.Add(Me._gbxFrame)
        Me.Name = "WizStepUserInfo"
        Me.Size = New System.Drawing.Size(544, 184)
        Me.Tag = "User Information"
        Me._gbxFrame.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
