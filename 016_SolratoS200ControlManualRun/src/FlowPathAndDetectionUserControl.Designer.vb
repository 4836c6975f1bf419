<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlowpathAndDetectionUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _imageList As System.Windows.Forms.ImageList
    Friend WithEvents _flowPathGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _detectionModeLabel As System.Windows.Forms.Label
    Friend WithEvents _separatorLine As System.Windows.Forms.Label
    Friend WithEvents _fc12RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc1234RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc34RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc3RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc4RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc2RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _fc1RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _referenceSubtractionPanel As System.Windows.Forms.Panel
    Friend WithEvents _fc12ReferenceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _fc1234ReferenceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _fc34ReferenceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FlowpathAndDetectionUserControl))
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._flowPathGroupBox = New System.Windows.Forms.GroupBox()
        Me._detectionModeLabel = New System.Windows.Forms.Label()
        Me._separatorLine = New System.Windows.Forms.Label()
        Me._fc12RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc1234RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc34RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc3RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc4RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc2RadioButton = New System.Windows.Forms.RadioButton()
        Me._fc1RadioButton = New System.Windows.Forms.RadioButton()
        Me._referenceSubtractionPanel = New System.Windows.Forms.Panel()
        Me._fc12ReferenceComboBox = New System.Windows.Forms.ComboBox()
        Me._fc1234ReferenceComboBox = New System.Windows.Forms.ComboBox()
        Me._fc34ReferenceComboBox = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._flowPathGroupBox.SuspendLayout()
        Me._referenceSubtractionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Lime
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        Me._imageList.Images.SetKeyName(3, "")
        Me._imageList.Images.SetKeyName(4, "")
        Me._imageList.Images.SetKeyName(5, "")
        Me._imageList.Images.SetKeyName(6, "")
        '
        '_flowPathGroupBox
        '
        Me._flowPathGroupBox.Controls.Add(Me._detectionModeLabel)
        Me._flowPathGroupBox.Controls.Add(Me._separatorLine)
        Me._flowPathGroupBox.Controls.Add(Me._fc12RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc1234RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc34RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc3RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc4RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc2RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._fc1RadioButton)
        Me._flowPathGroupBox.Controls.Add(Me._referenceSubtractionPanel)
        Me._flowPathGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._flowPathGroupBox.Location = New System.Drawing.Point(0, 0)
        Me._flowPathGroupBox.Name = "_flowPathGroupBox"
        Me._flowPathGroupBox.Size = New System.Drawing.Size(416, 200)
        Me._flowPathGroupBox.TabIndex = 1
        Me._flowPathGroupBox.TabStop = False
        Me._flowPathGroupBox.Text = "Flow path"
        '
        '_detectionModeLabel
        '
        Me._detectionModeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._detectionModeLabel.Location = New System.Drawing.Point(20, 28)
        Me._detectionModeLabel.Name = "_detectionModeLabel"
        Me._detectionModeLabel.Size = New System.Drawing.Size(212, 20)
        Me._detectionModeLabel.TabIndex = 0
        Me._detectionModeLabel.Text = "&Detection in flow cell(s): #"
        '
        '_separatorLine
        '
        Me._separatorLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._separatorLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._separatorLine.Location = New System.Drawing.Point(148, 44)
        Me._separatorLine.Name = "_separatorLine"
        Me._separatorLine.Size = New System.Drawing.Size(4, 148)
        Me._separatorLine.TabIndex = 16
        '
        '_fc12RadioButton
        '
        Me._fc12RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc12RadioButton.Image = CType(resources.GetObject("_fc12RadioButton.Image"), System.Drawing.Image)
        Me._fc12RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc12RadioButton.Location = New System.Drawing.Point(168, 48)
        Me._fc12RadioButton.Name = "_fc12RadioButton"
        Me._fc12RadioButton.Size = New System.Drawing.Size(128, 36)
        Me._fc12RadioButton.TabIndex = 5
        Me._fc12RadioButton.Text = "Flow path 1-2"
        Me._fc12RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc1234RadioButton
        '
        Me._fc1234RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc1234RadioButton.Image = CType(resources.GetObject("_fc1234RadioButton.Image"), System.Drawing.Image)
        Me._fc1234RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc1234RadioButton.Location = New System.Drawing.Point(168, 120)
        Me._fc1234RadioButton.Name = "_fc1234RadioButton"
        Me._fc1234RadioButton.Size = New System.Drawing.Size(148, 36)
        Me._fc1234RadioButton.TabIndex = 7
        Me._fc1234RadioButton.Text = "Flow path 1-2-3-4"
        Me._fc1234RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc34RadioButton
        '
        Me._fc34RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc34RadioButton.Image = CType(resources.GetObject("_fc34RadioButton.Image"), System.Drawing.Image)
        Me._fc34RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc34RadioButton.Location = New System.Drawing.Point(168, 84)
        Me._fc34RadioButton.Name = "_fc34RadioButton"
        Me._fc34RadioButton.Size = New System.Drawing.Size(128, 36)
        Me._fc34RadioButton.TabIndex = 6
        Me._fc34RadioButton.Text = "Flow path 3-4"
        Me._fc34RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc3RadioButton
        '
        Me._fc3RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc3RadioButton.Image = CType(resources.GetObject("_fc3RadioButton.Image"), System.Drawing.Image)
        Me._fc3RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc3RadioButton.Location = New System.Drawing.Point(20, 120)
        Me._fc3RadioButton.Name = "_fc3RadioButton"
        Me._fc3RadioButton.Size = New System.Drawing.Size(116, 36)
        Me._fc3RadioButton.TabIndex = 3
        Me._fc3RadioButton.Text = "Flow path 3"
        Me._fc3RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc4RadioButton
        '
        Me._fc4RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc4RadioButton.Image = CType(resources.GetObject("_fc4RadioButton.Image"), System.Drawing.Image)
        Me._fc4RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc4RadioButton.Location = New System.Drawing.Point(20, 156)
        Me._fc4RadioButton.Name = "_fc4RadioButton"
        Me._fc4RadioButton.Size = New System.Drawing.Size(116, 36)
        Me._fc4RadioButton.TabIndex = 4
        Me._fc4RadioButton.Text = "Flow path 4"
        Me._fc4RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc2RadioButton
        '
        Me._fc2RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc2RadioButton.Image = CType(resources.GetObject("_fc2RadioButton.Image"), System.Drawing.Image)
        Me._fc2RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc2RadioButton.Location = New System.Drawing.Point(20, 84)
        Me._fc2RadioButton.Name = "_fc2RadioButton"
        Me._fc2RadioButton.Size = New System.Drawing.Size(116, 36)
        Me._fc2RadioButton.TabIndex = 2
        Me._fc2RadioButton.Text = "Flow path 2"
        Me._fc2RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_fc1RadioButton
        '
        Me._fc1RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._fc1RadioButton.Image = CType(resources.GetObject("_fc1RadioButton.Image"), System.Drawing.Image)
        Me._fc1RadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._fc1RadioButton.Location = New System.Drawing.Point(20, 48)
        Me._fc1RadioButton.Name = "_fc1RadioButton"
        Me._fc1RadioButton.Size = New System.Drawing.Size(116, 36)
        Me._fc1RadioButton.TabIndex = 1
        Me._fc1RadioButton.Text = "Flow path 1"
        Me._fc1RadioButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_referenceSubtractionPanel
        '
        Me._referenceSubtractionPanel.Controls.Add(Me._fc12ReferenceComboBox)
        Me._referenceSubtractionPanel.Controls.Add(Me._fc1234ReferenceComboBox)
        Me._referenceSubtractionPanel.Controls.Add(Me._fc34ReferenceComboBox)
        Me._referenceSubtractionPanel.Controls.Add(Me.Label1)
        Me._referenceSubtractionPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._referenceSubtractionPanel.Location = New System.Drawing.Point(320, 12)
        Me._referenceSubtractionPanel.Name = "_referenceSubtractionPanel"
        Me._referenceSubtractionPanel.Size = New System.Drawing.Size(92, 160)
        Me._referenceSubtractionPanel.TabIndex = 19
        '
        '_fc12ReferenceComboBox
        '
        Me._fc12ReferenceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._fc12ReferenceComboBox.Location = New System.Drawing.Point(8, 42)
        Me._fc12ReferenceComboBox.Name = "_fc12ReferenceComboBox"
        Me._fc12ReferenceComboBox.Size = New System.Drawing.Size(80, 21)
        Me._fc12ReferenceComboBox.TabIndex = 1
        '
        '_fc1234ReferenceComboBox
        '
        Me._fc1234ReferenceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._fc1234ReferenceComboBox.Location = New System.Drawing.Point(8, 114)
        Me._fc1234ReferenceComboBox.Name = "_fc1234ReferenceComboBox"
        Me._fc1234ReferenceComboBox.Size = New System.Drawing.Size(80, 21)
        Me._fc1234ReferenceComboBox.TabIndex = 3
        '
        '_fc34ReferenceComboBox
        '
        Me._fc34ReferenceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._fc34ReferenceComboBox.Location = New System.Drawing.Point(8, 78)
        Me._fc34ReferenceComboBox.Name = "_fc34ReferenceComboBox"
        Me._fc34ReferenceComboBox.Size = New System.Drawing.Size(80, 21)
        Me._fc34ReferenceComboBox.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label1.Location = New System.Drawing.Point(8, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Reference subtraction:"
        '
        'FlowpathAndDetectionUserControl
        '
        Me.Controls.Add(Me._flowPathGroupBox)
        Me.Name = "FlowpathAndDetectionUserControl"
        Me.Size = New System.Drawing.Size(416, 200)
        Me._flowPathGroupBox.ResumeLayout(False)
        Me._referenceSubtractionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
