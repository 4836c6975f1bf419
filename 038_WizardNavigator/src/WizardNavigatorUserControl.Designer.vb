Partial Class WizardNavigatorUserControl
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
    Friend WithEvents _mnuSetMarkerColor As System.Windows.Forms.MenuItem
    Friend WithEvents _mnuMarkerGrips As System.Windows.Forms.MenuItem
    Friend WithEvents _mnuMarker3D As System.Windows.Forms.MenuItem
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _mnuCantProceedBehaviour As System.Windows.Forms.MenuItem
    Friend WithEvents _mnuDisableNext As System.Windows.Forms.MenuItem
    Friend WithEvents _mnuShowExpectedInput As System.Windows.Forms.MenuItem
    Friend WithEvents _mnuNoValidation As System.Windows.Forms.MenuItem
    Friend WithEvents _wizardProgressPanel As System.Windows.Forms.Panel
    Friend WithEvents _contextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _colorDialog As System.Windows.Forms.ColorDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._wizardProgressPanel = New System.Windows.Forms.Panel
        Me._contextMenu = New System.Windows.Forms.ContextMenu
        Me._mnuSetMarkerColor = New System.Windows.Forms.MenuItem
        Me._mnuMarkerGrips = New System.Windows.Forms.MenuItem
        Me._mnuMarker3D = New System.Windows.Forms.MenuItem
        Me._mnuCantProceedBehaviour = New System.Windows.Forms.MenuItem
        Me._mnuShowExpectedInput = New System.Windows.Forms.MenuItem
        Me._mnuDisableNext = New System.Windows.Forms.MenuItem
        Me._mnuNoValidation = New System.Windows.Forms.MenuItem
        Me._colorDialog = New System.Windows.Forms.ColorDialog
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        '_wizardProgressPanel
        '
        Me._wizardProgressPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._wizardProgressPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._wizardProgressPanel.ContextMenu = Me._contextMenu
        Me._wizardProgressPanel.Location = New System.Drawing.Point(0, 0)
        Me._wizardProgressPanel.Name = "_wizardProgressPanel"
        Me._wizardProgressPanel.Size = New System.Drawing.Size(512, 24)
        Me._wizardProgressPanel.TabIndex = 8
        Me._toolTip.SetToolTip(Me._wizardProgressPanel, "Use this slide control to navigate the wizard")
        '
        '_contextMenu
        '
        Me._contextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._mnuSetMarkerColor, Me._mnuMarkerGrips, Me._mnuMarker3D, Me._mnuCantProceedBehaviour})
        '
        '_mnuSetMarkerColor
        '
        Me._mnuSetMarkerColor.Index = 0
        Me._mnuSetMarkerColor.Text = "Set Marker Color..."
        '
        '_mnuMarkerGrips
        '
        Me._mnuMarkerGrips.Checked = True
        Me._mnuMarkerGrips.Index = 1
        Me._mnuMarkerGrips.Text = "Show Marker Grip"
        '
        '_mnuMarker3D
        '
        Me._mnuMarker3D.Checked = True
        Me._mnuMarker3D.Index = 2
        Me._mnuMarker3D.Text = "Show 3D Marker"
        '
        '_mnuCantProceedBehaviour
        '
        Me._mnuCantProceedBehaviour.Index = 3
        Me._mnuCantProceedBehaviour.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._mnuShowExpectedInput, Me._mnuDisableNext, Me._mnuNoValidation})
        Me._mnuCantProceedBehaviour.Text = "Can't proceed behaviour"
        '
        '_mnuShowExpectedInput
        '
        Me._mnuShowExpectedInput.Checked = True
        Me._mnuShowExpectedInput.Index = 0
        Me._mnuShowExpectedInput.Text = "Show expected input"
        '
        '_mnuDisableNext
        '
        Me._mnuDisableNext.Index = 1
        Me._mnuDisableNext.Text = "Disable Next"
        '
        '_mnuNoValidation
        '
        Me._mnuNoValidation.Index = 2
        Me._mnuNoValidation.Text = "No validation"
        '
        'WizNavUserCtrl
        '
        Me.Controls.Add(Me._wizardProgressPanel)
        Me.Name = "WizNavUserCtrl"
        Me.Size = New System.Drawing.Size(512, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
