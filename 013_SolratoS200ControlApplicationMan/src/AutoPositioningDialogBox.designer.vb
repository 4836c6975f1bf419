Partial Class AutoPositioningDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._regionSettingsLabel = New System.Windows.Forms.Label
        Me._moveDownButton = New System.Windows.Forms.Button
        Me._moveUpButton = New System.Windows.Forms.Button
        Me._grid = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._applyButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._printButton = New System.Windows.Forms.Button
        CType(Me._grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_regionSettingsLabel
        '
        Me._regionSettingsLabel.Location = New System.Drawing.Point(8, 8)
        Me._regionSettingsLabel.Name = "_regionSettingsLabel"
        Me._regionSettingsLabel.Size = New System.Drawing.Size(672, 23)
        Me._regionSettingsLabel.TabIndex = 0
        Me._regionSettingsLabel.Text = "Change the order in which the samples are positioned by ordering the regions. The" & _
            " first region in the list is positioned first"
        '
        '_moveDownButton
        '
        Me._moveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveDownButton.Enabled = False
        Me._moveDownButton.ForeColor = System.Drawing.SystemColors.MenuText
        Me._moveDownButton.Location = New System.Drawing.Point(904, 64)
        Me._moveDownButton.Name = "_moveDownButton"
        Me._moveDownButton.TabIndex = 3
        Me._moveDownButton.Text = "Move Down"
        '
        '_moveUpButton
        '
        Me._moveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._moveUpButton.Enabled = False
        Me._moveUpButton.ForeColor = System.Drawing.SystemColors.MenuText
        Me._moveUpButton.Location = New System.Drawing.Point(904, 32)
        Me._moveUpButton.Name = "_moveUpButton"
        Me._moveUpButton.TabIndex = 2
        Me._moveUpButton.Text = "Move Up"
        '
        '_grid
        '
        Me._grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._grid.HScrollBehavior = CType(10, Syncfusion.Windows.Forms.Grid.GridScrollbarMode)
        Me._grid.Location = New System.Drawing.Point(8, 32)
        Me._grid.Name = "_grid"
        Me._grid.Size = New System.Drawing.Size(888, 201)
        Me._grid.SmartSizeBox = False
        Me._grid.TabIndex = 1
        Me._grid.VScrollBehavior = CType(10, Syncfusion.Windows.Forms.Grid.GridScrollbarMode)
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(824, 241)
        Me._okButton.Name = "_okButton"
        Me._okButton.TabIndex = 7
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(904, 241)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.TabIndex = 8
        Me._cancelButton.Text = "Cancel"
        '
        '_applyButton
        '
        Me._applyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._applyButton.Location = New System.Drawing.Point(744, 241)
        Me._applyButton.Name = "_applyButton"
        Me._applyButton.TabIndex = 6
        Me._applyButton.Text = "Apply"
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 240)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.TabIndex = 4
        Me._helpButton.Text = "&Help"
        '
        '_printButton
        '
        Me._printButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._printButton.Location = New System.Drawing.Point(88, 240)
        Me._printButton.Name = "_printButton"
        Me._printButton.TabIndex = 5
        Me._printButton.Text = "&Print..."
        '
        'AutoPositioningDialogBox
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(986, 272)
        Me.Controls.Add(Me._printButton)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._applyButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._grid)
        Me.Controls.Add(Me._moveUpButton)
        Me.Controls.Add(Me._regionSettingsLabel)
        Me.Controls.Add(Me._moveDownButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoPositioningDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Automatic Positioning"
        CType(Me._grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _moveDownButton As System.Windows.Forms.Button
    Private WithEvents _moveUpButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _grid As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _regionSettingsLabel As System.Windows.Forms.Label
    Private WithEvents _applyButton As System.Windows.Forms.Button
    Friend WithEvents _helpButton As System.Windows.Forms.Button
    Friend WithEvents _printButton As System.Windows.Forms.Button

End Class
