Partial Class ValidatingView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _imageList As System.Windows.Forms.ImageList
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Private WithEvents _ruleVioliationTextBox As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValidatingView))
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me._imageList = New System.Windows.Forms.ImageList(Me.components)
        Me._ruleVioliationTextBox = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Verification results"
        '
        '_imageList
        '
        Me._imageList.ImageStream = CType(resources.GetObject("_imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me._imageList.TransparentColor = System.Drawing.Color.Transparent
        Me._imageList.Images.SetKeyName(0, "")
        Me._imageList.Images.SetKeyName(1, "")
        Me._imageList.Images.SetKeyName(2, "")
        '
        '_ruleVioliationTextBox
        '
        Me._ruleVioliationTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._ruleVioliationTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._ruleVioliationTextBox.Location = New System.Drawing.Point(11, 24)
        Me._ruleVioliationTextBox.Multiline = True
        Me._ruleVioliationTextBox.Name = "_ruleVioliationTextBox"
        Me._ruleVioliationTextBox.ReadOnly = True
        Me._ruleVioliationTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._ruleVioliationTextBox.Size = New System.Drawing.Size(872, 583)
        Me._ruleVioliationTextBox.TabIndex = 1
        Me._ruleVioliationTextBox.WordWrap = False
        '
        'ValidatingView
        '
        Me.Controls.Add(Me._ruleVioliationTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ValidatingView"
        Me.Size = New System.Drawing.Size(896, 624)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
