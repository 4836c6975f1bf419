Partial Class ImmobilizeFlowcellUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImmobilizeFlowcellUserControl))
        Me._flowcellCheckBox = New System.Windows.Forms.CheckBox
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._flowcellGroupBox = New System.Windows.Forms.GroupBox
        Me._molecularWeightPanel = New System.Windows.Forms.Panel
        Me._addMolecularWeightCheckBox = New System.Windows.Forms.CheckBox
        Me._molecularWeightTextBox = New System.Windows.Forms.TextBox
        Me._molecularWeightUnitLabel = New System.Windows.Forms.Label
        Me._aimPanel = New System.Windows.Forms.Panel
        Me._regenerationTextBox = New System.Windows.Forms.TextBox
        Me._regenerationLabel = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me._tagetLevelTextBox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me._ligandPanel = New System.Windows.Forms.Panel
        Me._diluteCheckBox = New System.Windows.Forms.CheckBox
        Me._ligandTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me._methodComboBox = New System.Windows.Forms.ComboBox
        Me._methodLabel = New System.Windows.Forms.Label
        Me._blankRadioButton = New System.Windows.Forms.RadioButton
        Me._specifyRadioButton = New System.Windows.Forms.RadioButton
        Me._aimRadioButton = New System.Windows.Forms.RadioButton
        Me._dilutePanel = New System.Windows.Forms.Panel
        Me._dilutePercentTextBox = New System.Windows.Forms.TextBox
        Me._diluteWithTextBox = New System.Windows.Forms.TextBox
        Me._dilutePercentLabel = New System.Windows.Forms.Label
        Me._diluteLabel = New System.Windows.Forms.Label
        Me._specifyPanel = New System.Windows.Forms.Panel
        Me._flowRateTextBox = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me._contactTimeTextBox = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me._flowcellGroupBox.SuspendLayout()
        Me._molecularWeightPanel.SuspendLayout()
        Me._aimPanel.SuspendLayout()
        Me._ligandPanel.SuspendLayout()
        Me._dilutePanel.SuspendLayout()
        Me._specifyPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_flowcellCheckBox
        '
        Me._flowcellCheckBox.Checked = True
        Me._flowcellCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me._flowcellCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._flowcellCheckBox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._flowcellCheckBox.ImageIndex = 0
        Me._flowcellCheckBox.ImageList = Me._imageList
        Me._flowcellCheckBox.Location = New System.Drawing.Point(12, 16)
        Me._flowcellCheckBox.Name = "_flowcellCheckBox"
        Me._flowcellCheckBox.Size = New System.Drawing.Size(210, 36)
        Me._flowcellCheckBox.TabIndex = 0
        Me._flowcellCheckBox.Text = "Immobilize flow cell &#"
        Me._flowcellCheckBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Lime
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        Me._imageList.Images.SetKeyName(4, "FlowCell12.png")
        Me._imageList.Images.SetKeyName(5, "FlowCell34.png")
        Me._imageList.Images.SetKeyName(6, "FlowCell1234.png")
        '
        '_flowcellGroupBox
        '
        Me._flowcellGroupBox.Controls.Add(Me._molecularWeightPanel)
        Me._flowcellGroupBox.Controls.Add(Me._aimPanel)
        Me._flowcellGroupBox.Controls.Add(Me._ligandPanel)
        Me._flowcellGroupBox.Controls.Add(Me._methodComboBox)
        Me._flowcellGroupBox.Controls.Add(Me._methodLabel)
        Me._flowcellGroupBox.Controls.Add(Me._blankRadioButton)
        Me._flowcellGroupBox.Controls.Add(Me._specifyRadioButton)
        Me._flowcellGroupBox.Controls.Add(Me._aimRadioButton)
        Me._flowcellGroupBox.Controls.Add(Me._flowcellCheckBox)
        Me._flowcellGroupBox.Controls.Add(Me._dilutePanel)
        Me._flowcellGroupBox.Controls.Add(Me._specifyPanel)
        Me._flowcellGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._flowcellGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._flowcellGroupBox.Name = "_flowcellGroupBox"
        Me._flowcellGroupBox.Size = New System.Drawing.Size(584, 187)
        Me._flowcellGroupBox.TabIndex = 0
        Me._flowcellGroupBox.TabStop = False
        Me._flowcellGroupBox.Text = "Flow cell #"
        '
        '_molecularWeightPanel
        '
        Me._molecularWeightPanel.Controls.Add(Me._addMolecularWeightCheckBox)
        Me._molecularWeightPanel.Controls.Add(Me._molecularWeightTextBox)
        Me._molecularWeightPanel.Controls.Add(Me._molecularWeightUnitLabel)
        Me._molecularWeightPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._molecularWeightPanel.Location = New System.Drawing.Point(228, 104)
        Me._molecularWeightPanel.Name = "_molecularWeightPanel"
        Me._molecularWeightPanel.Size = New System.Drawing.Size(348, 25)
        Me._molecularWeightPanel.TabIndex = 7
        '
        '_addMolecularWeightCheckBox
        '
        Me._addMolecularWeightCheckBox.Checked = True
        Me._addMolecularWeightCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me._addMolecularWeightCheckBox.Location = New System.Drawing.Point(7, 5)
        Me._addMolecularWeightCheckBox.Name = "_addMolecularWeightCheckBox"
        Me._addMolecularWeightCheckBox.Size = New System.Drawing.Size(131, 18)
        Me._addMolecularWeightCheckBox.TabIndex = 0
        Me._addMolecularWeightCheckBox.Text = "Add molecular weight:"
        '
        '_molecularWeightTextBox
        '
        Me._molecularWeightTextBox.Location = New System.Drawing.Point(144, 4)
        Me._molecularWeightTextBox.Name = "_molecularWeightTextBox"
        Me._molecularWeightTextBox.Size = New System.Drawing.Size(55, 20)
        Me._molecularWeightTextBox.TabIndex = 1
        Me._molecularWeightTextBox.Text = "8888888"
        '
        '_molecularWeightUnitLabel
        '
        Me._molecularWeightUnitLabel.AutoSize = True
        Me._molecularWeightUnitLabel.Location = New System.Drawing.Point(205, 7)
        Me._molecularWeightUnitLabel.Name = "_molecularWeightUnitLabel"
        Me._molecularWeightUnitLabel.Size = New System.Drawing.Size(27, 13)
        Me._molecularWeightUnitLabel.TabIndex = 2
        Me._molecularWeightUnitLabel.Text = "(Da)"
        '
        '_aimPanel
        '
        Me._aimPanel.Controls.Add(Me._regenerationTextBox)
        Me._aimPanel.Controls.Add(Me._regenerationLabel)
        Me._aimPanel.Controls.Add(Me.Label5)
        Me._aimPanel.Controls.Add(Me._tagetLevelTextBox)
        Me._aimPanel.Controls.Add(Me.Label6)
        Me._aimPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._aimPanel.Location = New System.Drawing.Point(228, 159)
        Me._aimPanel.Name = "_aimPanel"
        Me._aimPanel.Size = New System.Drawing.Size(348, 25)
        Me._aimPanel.TabIndex = 9
        '
        '_regenerationTextBox
        '
        Me._regenerationTextBox.Location = New System.Drawing.Point(245, 2)
        Me._regenerationTextBox.Name = "_regenerationTextBox"
        Me._regenerationTextBox.Size = New System.Drawing.Size(109, 20)
        Me._regenerationTextBox.TabIndex = 4
        Me._regenerationTextBox.Text = "NaOH"
        '
        '_regenerationLabel
        '
        Me._regenerationLabel.Location = New System.Drawing.Point(165, 6)
        Me._regenerationLabel.Name = "_regenerationLabel"
        Me._regenerationLabel.Size = New System.Drawing.Size(82, 13)
        Me._regenerationLabel.TabIndex = 3
        Me._regenerationLabel.Text = "Wash solution:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(135, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "(RU)"
        '
        '_tagetLevelTextBox
        '
        Me._tagetLevelTextBox.Location = New System.Drawing.Point(78, 2)
        Me._tagetLevelTextBox.Name = "_tagetLevelTextBox"
        Me._tagetLevelTextBox.Size = New System.Drawing.Size(55, 20)
        Me._tagetLevelTextBox.TabIndex = 1
        Me._tagetLevelTextBox.Text = "10000"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Target level:"
        '
        '_ligandPanel
        '
        Me._ligandPanel.Controls.Add(Me._diluteCheckBox)
        Me._ligandPanel.Controls.Add(Me._ligandTextBox)
        Me._ligandPanel.Controls.Add(Me.Label3)
        Me._ligandPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._ligandPanel.Location = New System.Drawing.Point(228, 51)
        Me._ligandPanel.Name = "_ligandPanel"
        Me._ligandPanel.Size = New System.Drawing.Size(348, 25)
        Me._ligandPanel.TabIndex = 6
        '
        '_diluteCheckBox
        '
        Me._diluteCheckBox.Location = New System.Drawing.Point(224, 2)
        Me._diluteCheckBox.Name = "_diluteCheckBox"
        Me._diluteCheckBox.Size = New System.Drawing.Size(112, 18)
        Me._diluteCheckBox.TabIndex = 2
        Me._diluteCheckBox.Text = "Dilute ligand"
        '
        '_ligandTextBox
        '
        Me._ligandTextBox.Location = New System.Drawing.Point(48, 0)
        Me._ligandTextBox.Name = "_ligandTextBox"
        Me._ligandTextBox.Size = New System.Drawing.Size(172, 20)
        Me._ligandTextBox.TabIndex = 1
        Me._ligandTextBox.Text = "HSA"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Ligand:"
        '
        '_methodComboBox
        '
        Me._methodComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me._methodComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._methodComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._methodComboBox.ItemHeight = 18
        Me._methodComboBox.Items.AddRange(New Object() {"Amine coupling", "Ligand thiol"})
        Me._methodComboBox.Location = New System.Drawing.Point(276, 20)
        Me._methodComboBox.Name = "_methodComboBox"
        Me._methodComboBox.Size = New System.Drawing.Size(172, 24)
        Me._methodComboBox.TabIndex = 5
        '
        '_methodLabel
        '
        Me._methodLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._methodLabel.Location = New System.Drawing.Point(232, 27)
        Me._methodLabel.Name = "_methodLabel"
        Me._methodLabel.Size = New System.Drawing.Size(48, 16)
        Me._methodLabel.TabIndex = 4
        Me._methodLabel.Text = "Method:"
        '
        '_blankRadioButton
        '
        Me._blankRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._blankRadioButton.Location = New System.Drawing.Point(32, 99)
        Me._blankRadioButton.Name = "_blankRadioButton"
        Me._blankRadioButton.Size = New System.Drawing.Size(190, 21)
        Me._blankRadioButton.TabIndex = 3
        Me._blankRadioButton.Text = "Blank immobilization"
        '
        '_specifyRadioButton
        '
        Me._specifyRadioButton.Checked = True
        Me._specifyRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._specifyRadioButton.Location = New System.Drawing.Point(32, 75)
        Me._specifyRadioButton.Name = "_specifyRadioButton"
        Me._specifyRadioButton.Size = New System.Drawing.Size(190, 24)
        Me._specifyRadioButton.TabIndex = 2
        Me._specifyRadioButton.TabStop = True
        Me._specifyRadioButton.Text = "Specify contact time and flow rate"
        '
        '_aimRadioButton
        '
        Me._aimRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me._aimRadioButton.Location = New System.Drawing.Point(32, 51)
        Me._aimRadioButton.Name = "_aimRadioButton"
        Me._aimRadioButton.Size = New System.Drawing.Size(190, 24)
        Me._aimRadioButton.TabIndex = 1
        Me._aimRadioButton.Text = "Aim for immobilized level"
        '
        '_dilutePanel
        '
        Me._dilutePanel.Controls.Add(Me._dilutePercentTextBox)
        Me._dilutePanel.Controls.Add(Me._diluteWithTextBox)
        Me._dilutePanel.Controls.Add(Me._dilutePercentLabel)
        Me._dilutePanel.Controls.Add(Me._diluteLabel)
        Me._dilutePanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._dilutePanel.Location = New System.Drawing.Point(228, 78)
        Me._dilutePanel.Name = "_dilutePanel"
        Me._dilutePanel.Size = New System.Drawing.Size(348, 25)
        Me._dilutePanel.TabIndex = 8
        '
        '_dilutePercentTextBox
        '
        Me._dilutePercentTextBox.Location = New System.Drawing.Point(100, 0)
        Me._dilutePercentTextBox.Name = "_dilutePercentTextBox"
        Me._dilutePercentTextBox.Size = New System.Drawing.Size(28, 20)
        Me._dilutePercentTextBox.TabIndex = 1
        Me._dilutePercentTextBox.Text = "90"
        '
        '_diluteWithTextBox
        '
        Me._diluteWithTextBox.Location = New System.Drawing.Point(148, 0)
        Me._diluteWithTextBox.Name = "_diluteWithTextBox"
        Me._diluteWithTextBox.Size = New System.Drawing.Size(196, 20)
        Me._diluteWithTextBox.TabIndex = 3
        Me._diluteWithTextBox.Text = "buffer"
        '
        '_dilutePercentLabel
        '
        Me._dilutePercentLabel.Location = New System.Drawing.Point(128, 4)
        Me._dilutePercentLabel.Name = "_dilutePercentLabel"
        Me._dilutePercentLabel.Size = New System.Drawing.Size(20, 20)
        Me._dilutePercentLabel.TabIndex = 2
        Me._dilutePercentLabel.Text = "%"
        '
        '_diluteLabel
        '
        Me._diluteLabel.Location = New System.Drawing.Point(4, 4)
        Me._diluteLabel.Name = "_diluteLabel"
        Me._diluteLabel.Size = New System.Drawing.Size(96, 16)
        Me._diluteLabel.TabIndex = 0
        Me._diluteLabel.Text = "Dilute ligand with:"
        '
        '_specifyPanel
        '
        Me._specifyPanel.Controls.Add(Me._flowRateTextBox)
        Me._specifyPanel.Controls.Add(Me.Label7)
        Me._specifyPanel.Controls.Add(Me.Label8)
        Me._specifyPanel.Controls.Add(Me.Label9)
        Me._specifyPanel.Controls.Add(Me._contactTimeTextBox)
        Me._specifyPanel.Controls.Add(Me.Label10)
        Me._specifyPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._specifyPanel.Location = New System.Drawing.Point(228, 132)
        Me._specifyPanel.Name = "_specifyPanel"
        Me._specifyPanel.Size = New System.Drawing.Size(348, 25)
        Me._specifyPanel.TabIndex = 10
        '
        '_flowRateTextBox
        '
        Me._flowRateTextBox.Location = New System.Drawing.Point(245, 2)
        Me._flowRateTextBox.Name = "_flowRateTextBox"
        Me._flowRateTextBox.Size = New System.Drawing.Size(28, 20)
        Me._flowRateTextBox.TabIndex = 4
        Me._flowRateTextBox.Text = "5"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(279, 5)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "(µl/min)"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(165, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 16)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Flow rate:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(132, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(24, 16)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "(s)"
        '
        '_contactTimeTextBox
        '
        Me._contactTimeTextBox.Location = New System.Drawing.Point(78, 2)
        Me._contactTimeTextBox.Name = "_contactTimeTextBox"
        Me._contactTimeTextBox.Size = New System.Drawing.Size(54, 20)
        Me._contactTimeTextBox.TabIndex = 1
        Me._contactTimeTextBox.Text = "420"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(4, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Contact time:"
        '
        'ImmobilizeFlowcellUserControl
        '
        Me.Controls.Add(Me._flowcellGroupBox)
        Me.Name = "ImmobilizeFlowcellUserControl"
        Me.Size = New System.Drawing.Size(584, 190)
        Me._flowcellGroupBox.ResumeLayout(False)
        Me._molecularWeightPanel.ResumeLayout(False)
        Me._molecularWeightPanel.PerformLayout()
        Me._aimPanel.ResumeLayout(False)
        Me._aimPanel.PerformLayout()
        Me._ligandPanel.ResumeLayout(False)
        Me._ligandPanel.PerformLayout()
        Me._dilutePanel.ResumeLayout(False)
        Me._dilutePanel.PerformLayout()
        Me._specifyPanel.ResumeLayout(False)
        Me._specifyPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _flowcellCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _imageList As System.Windows.Forms.ImageList
    Private WithEvents _flowcellGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _blankRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _specifyRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _aimRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _methodComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _diluteWithTextBox As System.Windows.Forms.TextBox
    Private WithEvents _dilutePercentTextBox As System.Windows.Forms.TextBox
    Private WithEvents _diluteCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _ligandTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents _ligandPanel As System.Windows.Forms.Panel
    Private WithEvents _aimPanel As System.Windows.Forms.Panel
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents _tagetLevelTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents _specifyPanel As System.Windows.Forms.Panel
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents _dilutePercentLabel As System.Windows.Forms.Label
    Private WithEvents _methodLabel As System.Windows.Forms.Label
    Private WithEvents _regenerationTextBox As System.Windows.Forms.TextBox
    Private WithEvents _diluteLabel As System.Windows.Forms.Label
    Private WithEvents _dilutePanel As System.Windows.Forms.Panel
    Private WithEvents _regenerationLabel As System.Windows.Forms.Label
    Private WithEvents _molecularWeightPanel As System.Windows.Forms.Panel
    Private WithEvents _molecularWeightTextBox As System.Windows.Forms.TextBox
    Private WithEvents _molecularWeightUnitLabel As System.Windows.Forms.Label
    Private WithEvents _addMolecularWeightCheckBox As System.Windows.Forms.CheckBox

End Class
