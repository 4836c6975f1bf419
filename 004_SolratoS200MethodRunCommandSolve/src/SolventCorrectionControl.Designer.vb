Partial Class SolventCorrectionControl
  Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

  'UserControl overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    _solventCorrectionReference = Nothing
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents _informationLabel As System.Windows.Forms.Label

  Private WithEvents _solventCorrectionGroupBox As System.Windows.Forms.GroupBox
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me._solventCorrectionGroupBox = New System.Windows.Forms.GroupBox
    Me._informationLabel = New System.Windows.Forms.Label
    Me._solventCorrectionGroupBox.SuspendLayout()
    Me.SuspendLayout()
    '
    '_solventCorrectionGroupBox
    '
    Me._solventCorrectionGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                                    Or System.Windows.Forms.AnchorStyles.Left) _
                                                   Or System.Windows.Forms.AnchorStyles.Right), _
                                                 System.Windows.Forms.AnchorStyles)
    Me._solventCorrectionGroupBox.Controls.Add(Me._informationLabel)
    Me._solventCorrectionGroupBox.Location = New System.Drawing.Point(0, 0)
    Me._solventCorrectionGroupBox.Name = "_solventCorrectionGroupBox"
    Me._solventCorrectionGroupBox.Size = New System.Drawing.Size(448, 280)
    Me._solventCorrectionGroupBox.TabIndex = 0
    Me._solventCorrectionGroupBox.TabStop = False
    '
    '_informationLabel
    '
    Me._informationLabel.Location = New System.Drawing.Point(8, 24)
    Me._informationLabel.Name = "_informationLabel"
    Me._informationLabel.Size = New System.Drawing.Size(434, 40)
    Me._informationLabel.TabIndex = 0
    Me._informationLabel.Text = "The Solvent correction pulses will be run for 30 seconds with a flow rate of 30 µ" & _
                                "l/min."
    '
    'SolventCorrectionControl
    '
    Me.Controls.Add(Me._solventCorrectionGroupBox)
    Me.Name = "SolventCorrectionControl"
    Me.Size = New System.Drawing.Size(464, 296)
    Me._solventCorrectionGroupBox.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
