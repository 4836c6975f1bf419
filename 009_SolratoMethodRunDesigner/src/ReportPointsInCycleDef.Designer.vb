Partial Class ReportPointsInCycleDef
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


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _reportPointsGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _DeleteButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._reportPointsGridControl = New Syncfusion.Windows.Forms.Grid.GridControl()
        Me._DeleteButton = New System.Windows.Forms.Button()
        CType(Me._reportPointsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_reportPointsGridControl
        '
        Me._reportPointsGridControl.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right
        Me._reportPointsGridControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._reportPointsGridControl.Location = New System.Drawing.Point(8, 8)
        Me._reportPointsGridControl.Name = "_reportPointsGridControl"
        Me._reportPointsGridControl.Size = New System.Drawing.Size(768, 296)
        Me._reportPointsGridControl.SmartSizeBox = False
        Me._reportPointsGridControl.TabIndex = 0
        Me._reportPointsGridControl.Text = "_reportPointsGridControl"
        '
        '_DeleteButton
        '
        Me._DeleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._DeleteButton.Location = New System.Drawing.Point(8, 320)
        Me._DeleteButton.Name = "_DeleteButton"
        Me._DeleteButton.TabIndex = 1
        Me._DeleteButton.Text = "&Delete"
        '
        'ReportPointsInCycleDef
        '
        Me.Controls.Add(Me._reportPointsGridControl)
        Me.Controls.Add(Me._DeleteButton)
        Me.Name = "ReportPointsInCycleDef"
        Me.Size = New System.Drawing.Size(784, 352)
        CType(Me._reportPointsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
