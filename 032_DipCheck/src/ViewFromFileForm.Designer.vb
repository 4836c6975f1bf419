Partial Class ViewFromFileForm
  Inherits System.Windows.Forms.Form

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

  Friend WithEvents _dipComboBox As System.Windows.Forms.ComboBox
  Friend WithEvents _dipChart As AxBchartLib.AxBchart
  Friend WithEvents _curveLabel As System.Windows.Forms.Label
  Friend WithEvents _filterGroupBox As System.Windows.Forms.GroupBox
  Friend WithEvents _normDipsCheckBox As System.Windows.Forms.CheckBox
  Friend WithEvents _rawDipsCheckBox As System.Windows.Forms.CheckBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents _spotNumberTextBox As System.Windows.Forms.TextBox
  Friend WithEvents _flowCellTextBox As System.Windows.Forms.TextBox
  Friend WithEvents _filterApplayButton As System.Windows.Forms.Button

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ViewFromFileForm))
    Me._dipComboBox = New System.Windows.Forms.ComboBox
    Me._dipChart = New AxBchartLib.AxBchart
    Me._curveLabel = New System.Windows.Forms.Label
    Me._filterGroupBox = New System.Windows.Forms.GroupBox
    Me._filterApplayButton = New System.Windows.Forms.Button
    Me._flowCellTextBox = New System.Windows.Forms.TextBox
    Me._spotNumberTextBox = New System.Windows.Forms.TextBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me._rawDipsCheckBox = New System.Windows.Forms.CheckBox
    Me._normDipsCheckBox = New System.Windows.Forms.CheckBox
    CType(Me._dipChart, System.ComponentModel.ISupportInitialize).BeginInit()
    Me._filterGroupBox.SuspendLayout()
    Me.SuspendLayout()
    '
    '_dipComboBox
    '
    Me._dipComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._dipComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me._dipComboBox.Location = New System.Drawing.Point(64, 8)
    Me._dipComboBox.Name = "_dipComboBox"
    Me._dipComboBox.Size = New System.Drawing.Size(504, 21)
    Me._dipComboBox.TabIndex = 1
    '
    '_dipChart
    '
    Me._dipChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._dipChart.Location = New System.Drawing.Point(0, 40)
    Me._dipChart.Name = "_dipChart"
    Me._dipChart.OcxState = CType(resources.GetObject("_dipChart.OcxState"), System.Windows.Forms.AxHost.State)
    Me._dipChart.Size = New System.Drawing.Size(568, 416)
    Me._dipChart.TabIndex = 2
    '
    '_curveLabel
    '
    Me._curveLabel.Location = New System.Drawing.Point(16, 8)
    Me._curveLabel.Name = "_curveLabel"
    Me._curveLabel.Size = New System.Drawing.Size(48, 23)
    Me._curveLabel.TabIndex = 0
    Me._curveLabel.Text = "Curve"
    '
    '_filterGroupBox
    '
    Me._filterGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me._filterGroupBox.Controls.Add(Me._filterApplayButton)
    Me._filterGroupBox.Controls.Add(Me._flowCellTextBox)
    Me._filterGroupBox.Controls.Add(Me._spotNumberTextBox)
    Me._filterGroupBox.Controls.Add(Me.Label2)
    Me._filterGroupBox.Controls.Add(Me.Label1)
    Me._filterGroupBox.Controls.Add(Me._rawDipsCheckBox)
    Me._filterGroupBox.Controls.Add(Me._normDipsCheckBox)
    Me._filterGroupBox.Location = New System.Drawing.Point(584, 40)
    Me._filterGroupBox.Name = "_filterGroupBox"
    Me._filterGroupBox.Size = New System.Drawing.Size(152, 200)
    Me._filterGroupBox.TabIndex = 3
    Me._filterGroupBox.TabStop = False
    Me._filterGroupBox.Text = "Filter options"
    '
    '_filterApplayButton
    '
    Me._filterApplayButton.Location = New System.Drawing.Point(56, 160)
    Me._filterApplayButton.Name = "_filterApplayButton"
    Me._filterApplayButton.TabIndex = 6
    Me._filterApplayButton.Text = "Apply"
    '
    '_flowCellTextBox
    '
    Me._flowCellTextBox.Location = New System.Drawing.Point(96, 80)
    Me._flowCellTextBox.Name = "_flowCellTextBox"
    Me._flowCellTextBox.Size = New System.Drawing.Size(32, 20)
    Me._flowCellTextBox.TabIndex = 5
    Me._flowCellTextBox.Text = ""
    '
    '_spotNumberTextBox
    '
    Me._spotNumberTextBox.Location = New System.Drawing.Point(96, 112)
    Me._spotNumberTextBox.Name = "_spotNumberTextBox"
    Me._spotNumberTextBox.Size = New System.Drawing.Size(32, 20)
    Me._spotNumberTextBox.TabIndex = 4
    Me._spotNumberTextBox.Text = ""
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(16, 80)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(64, 24)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Flow cell:"
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(16, 112)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(72, 23)
    Me.Label1.TabIndex = 2
    Me.Label1.Text = "Spot number:"
    '
    '_rawDipsCheckBox
    '
    Me._rawDipsCheckBox.Checked = True
    Me._rawDipsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
    Me._rawDipsCheckBox.Location = New System.Drawing.Point(16, 48)
    Me._rawDipsCheckBox.Name = "_rawDipsCheckBox"
    Me._rawDipsCheckBox.TabIndex = 1
    Me._rawDipsCheckBox.Text = "Raw dips"
    '
    '_normDipsCheckBox
    '
    Me._normDipsCheckBox.Checked = True
    Me._normDipsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
    Me._normDipsCheckBox.Location = New System.Drawing.Point(16, 24)
    Me._normDipsCheckBox.Name = "_normDipsCheckBox"
    Me._normDipsCheckBox.TabIndex = 0
    Me._normDipsCheckBox.Text = "Norm dips"
    '
    'ViewFromFileForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(736, 453)
    Me.Controls.Add(Me._filterGroupBox)
    Me.Controls.Add(Me._curveLabel)
    Me.Controls.Add(Me._dipChart)
    Me.Controls.Add(Me._dipComboBox)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "ViewFromFileForm"
    Me.Text = "Dips From File"
    CType(Me._dipChart, System.ComponentModel.ISupportInitialize).EndInit()
    Me._filterGroupBox.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
