Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.GridControl

Partial Class RunSettingsView
    Inherits System.Windows.Forms.UserControl


    'UserControl overrides dispose to clean up the component list.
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

    Private WithEvents _normalizeCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _noneRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _changeAllSolutionsRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _refreshFlowSystemRadioButton As System.Windows.Forms.RadioButton


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._normalizeCheckBox = New System.Windows.Forms.CheckBox
        Me._noneRadioButton = New System.Windows.Forms.RadioButton
        Me._changeAllSolutionsRadioButton = New System.Windows.Forms.RadioButton
        Me._refreshFlowSystemRadioButton = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        '_normalizeCheckBox
        '
        Me._normalizeCheckBox.Location = New System.Drawing.Point(16, 120)
        Me._normalizeCheckBox.Name = "_normalizeCheckBox"
        Me._normalizeCheckBox.Size = New System.Drawing.Size(200, 24)
        Me._normalizeCheckBox.TabIndex = 3
        Me._normalizeCheckBox.Text = "Normalize"
        '
        '_noneRadioButton
        '
        Me._noneRadioButton.Location = New System.Drawing.Point(16, 16)
        Me._noneRadioButton.Name = "_noneRadioButton"
        Me._noneRadioButton.Size = New System.Drawing.Size(104, 24)
        Me._noneRadioButton.TabIndex = 0
        Me._noneRadioButton.Text = "None"
        '
        '_changeAllSolutionsRadioButton
        '
        Me._changeAllSolutionsRadioButton.Location = New System.Drawing.Point(16, 48)
        Me._changeAllSolutionsRadioButton.Name = "_changeAllSolutionsRadioButton"
        Me._changeAllSolutionsRadioButton.Size = New System.Drawing.Size(160, 24)
        Me._changeAllSolutionsRadioButton.TabIndex = 1
        Me._changeAllSolutionsRadioButton.Text = "Change all solutions"
        '
        '_refreshFlowSystemRadioButton
        '
        Me._refreshFlowSystemRadioButton.Location = New System.Drawing.Point(16, 80)
        Me._refreshFlowSystemRadioButton.Name = "_refreshFlowSystemRadioButton"
        Me._refreshFlowSystemRadioButton.Size = New System.Drawing.Size(152, 24)
        Me._refreshFlowSystemRadioButton.TabIndex = 2
        Me._refreshFlowSystemRadioButton.Text = "Refresh flow system"
        '
        'RunSettingsView
        '
        Me.Controls.Add(Me._refreshFlowSystemRadioButton)
        Me.Controls.Add(Me._changeAllSolutionsRadioButton)
        Me.Controls.Add(Me._noneRadioButton)
        Me.Controls.Add(Me._normalizeCheckBox)
        Me.Name = "RunSettingsView"
        Me.Size = New System.Drawing.Size(632, 192)
        Me.ResumeLayout(False)

    End Sub

End Class
