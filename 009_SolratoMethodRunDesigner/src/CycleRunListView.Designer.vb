Partial Public Class CycleRunListView
  Inherits System.Windows.Forms.UserControl

#Region "  Dispose "

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region '  Dispose 

#Region " Windows Form Designer generated code "

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents _runListGridControl As Syncfusion.Windows.Forms.Grid.GridControl
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me._runListGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
    CType(Me._runListGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    '_runListGridControl
    '
    Me._runListGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me._runListGridControl.Dock = System.Windows.Forms.DockStyle.Fill
    Me._runListGridControl.Location = New System.Drawing.Point(0, 0)
    Me._runListGridControl.Name = "_runListGridControl"
    Me._runListGridControl.Size = New System.Drawing.Size(752, 568)
    Me._runListGridControl.SmartSizeBox = False
    Me._runListGridControl.TabIndex = 0
    Me._runListGridControl.Text = "GridControl1"
    '
    'CycleRunListView
    '
    Me.Controls.Add(Me._runListGridControl)
    Me.Name = "CycleRunListView"
    Me.Size = New System.Drawing.Size(752, 568)
    CType(Me._runListGridControl, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
