Imports System.ComponentModel

Partial Class VialPicker
   Inherits System.Windows.Forms.UserControl

   Private components As IContainer

   '''<summary>
   '''Clean up any resources being used.
   '''</summary>
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   Private WithEvents _vialTextBox As System.Windows.Forms.TextBox
   Private WithEvents _popupRadioButton As System.Windows.Forms.RadioButton


   'The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <DebuggerStepThrough()> Private Sub InitializeComponent()
      Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(VialPicker))
      Me._vialTextBox = New System.Windows.Forms.TextBox
      Me._popupRadioButton = New System.Windows.Forms.RadioButton
      Me.SuspendLayout()
      '
      '_vialTextBox
      '
      Me._vialTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me._vialTextBox.Location = New System.Drawing.Point(0, 0)
      Me._vialTextBox.Name = "_vialTextBox"
      Me._vialTextBox.Size = New System.Drawing.Size(44, 20)
      Me._vialTextBox.TabIndex = 0
      Me._vialTextBox.Text = "R1 A1"
      '
      '_popupRadioButton
      '
      Me._popupRadioButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me._popupRadioButton.Appearance = System.Windows.Forms.Appearance.Button
      Me._popupRadioButton.AutoCheck = False
      Me._popupRadioButton.Image = CType(resources.GetObject("_popupRadioButton.Image"), System.Drawing.Image)
      Me._popupRadioButton.Location = New System.Drawing.Point(44, 0)
      Me._popupRadioButton.Name = "_popupRadioButton"
      Me._popupRadioButton.Size = New System.Drawing.Size(20, 20)
      Me._popupRadioButton.TabIndex = 1
      '
      'VialPicker
      '
      Me.Controls.Add(Me._popupRadioButton)
      Me.Controls.Add(Me._vialTextBox)
      Me.Name = "VialPicker"
      Me.Size = New System.Drawing.Size(64, 20)
      Me.ResumeLayout(False)

   End Sub


End Class
