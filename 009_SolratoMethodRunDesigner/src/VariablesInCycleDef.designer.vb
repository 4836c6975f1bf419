<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VariablesInCycleDef
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _hideLockedFieldsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _variablesGridControl As Syncfusion.Windows.Forms.Grid.GridControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._hideLockedFieldsCheckBox = New System.Windows.Forms.CheckBox
        Me._variablesGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(270, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "1. Select variables that may vary by cycle or assay step."
        '
        '_hideLockedFieldsCheckBox
        '
        Me._hideLockedFieldsCheckBox.AutoSize = True
        Me._hideLockedFieldsCheckBox.Location = New System.Drawing.Point(560, 8)
        Me._hideLockedFieldsCheckBox.Name = "_hideLockedFieldsCheckBox"
        Me._hideLockedFieldsCheckBox.Size = New System.Drawing.Size(169, 17)
        Me._hideLockedFieldsCheckBox.TabIndex = 1
        Me._hideLockedFieldsCheckBox.Text = "Hide fields locked as variables"
        '
        '_variablesGridControl
        '
        Me._variablesGridControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._variablesGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._variablesGridControl.HScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        Me._variablesGridControl.Location = New System.Drawing.Point(6, 31)
        Me._variablesGridControl.Name = "_variablesGridControl"
        Me._variablesGridControl.Size = New System.Drawing.Size(774, 307)
        Me._variablesGridControl.SmartSizeBox = False
        Me._variablesGridControl.TabIndex = 2
        Me._variablesGridControl.Text = "GridControl1"
        Me._variablesGridControl.VScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        '
        'VariablesInCycleDef
        '
        Me.Controls.Add(Me._variablesGridControl)
        Me.Controls.Add(Me._hideLockedFieldsCheckBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "VariablesInCycleDef"
        Me.Size = New System.Drawing.Size(784, 352)
        CType(Me._variablesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
