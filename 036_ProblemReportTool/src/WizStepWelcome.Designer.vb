Partial Class WizStepWelcome

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If _bBlack IsNot Nothing Then
                _bBlack.Dispose()
                _bBlack = Nothing
            End If
            If _bGreenBright IsNot Nothing Then
                _bGreenBright.Dispose()
                _bGreenBright = Nothing
            End If
            If _bGreenShadow IsNot Nothing Then
                _bGreenShadow.Dispose()
                _bGreenShadow = Nothing
            End If
            If _bBlue IsNot Nothing Then
                _bBlue.Dispose()
                _bBlue = Nothing
            End If
            If _fontHeader IsNot Nothing Then
                _fontHeader.Dispose()
                _fontHeader = Nothing
            End If
            If _fontInstruction IsNot Nothing Then
                _fontInstruction.Dispose()
                _fontInstruction = Nothing
            End If
            If _fontBulletHeader IsNot Nothing Then
                _fontBulletHeader.Dispose()
                _fontBulletHeader = Nothing
            End If
            If _fontBullet IsNot Nothing Then
                _fontBullet.Dispose()
                _fontBullet = Nothing
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub


#Region " Windows Form Designer generated code "

    'Component overrides dispose to clean up the component list.
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents _gbxFrame As System.Windows.Forms.GroupBox
    Friend WithEvents _welcomeMessagePanel As System.Windows.Forms.Panel
    Friend WithEvents _moreInfoButton As System.Windows.Forms.Button
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._gbxFrame = New System.Windows.Forms.GroupBox
        Me._welcomeMessagePanel = New System.Windows.Forms.Panel
        Me._moreInfoButton = New System.Windows.Forms.Button
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._gbxFrame.SuspendLayout()
        Me._welcomeMessagePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_gbxFrame
        '
        Me._gbxFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._gbxFrame.Controls.Add(Me._welcomeMessagePanel)
        Me._gbxFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._gbxFrame.Location = New System.Drawing.Point(0, 0)
        Me._gbxFrame.Name = "_gbxFrame"
        Me._gbxFrame.Size = New System.Drawing.Size(656, 256)
        Me._gbxFrame.TabIndex = 0
        Me._gbxFrame.TabStop = False
        '
        '_welcomeMessagePanel
        '
        Me._welcomeMessagePanel.Controls.Add(Me._moreInfoButton)
        Me._welcomeMessagePanel.Location = New System.Drawing.Point(8, 16)
        Me._welcomeMessagePanel.Name = "_welcomeMessagePanel"
        Me._welcomeMessagePanel.Size = New System.Drawing.Size(480, 200)
        Me._welcomeMessagePanel.TabIndex = 0
        '
        '_moreInfoButton
        '
        Me._moreInfoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._moreInfoButton.Location = New System.Drawing.Point(392, 160)
        Me._moreInfoButton.Name = "_moreInfoButton"
        Me._moreInfoButton.Size = New System.Drawing.Size(80, 32)
        Me._moreInfoButton.TabIndex = 0
        Me._moreInfoButton.Text = "More information..."
        Me._toolTip.SetToolTip(Me._moreInfoButton, "View more information about the Problem Report Wizard")
        '
        'WizStepWelcome
        '
        Me.Controls.Add(Me._gbxFrame)
        Me.Name = "WizStepWelcome"
        Me.Size = New System.Drawing.Size(656, 256)
        Me.Tag = "Welcome"
        Me._gbxFrame.ResumeLayout(False)
        Me._welcomeMessagePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
