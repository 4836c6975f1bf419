Partial Class ResultsDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents _resultsRichTextBox As System.Windows.Forms.RichTextBox
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _viewLogButton As System.Windows.Forms.Button
    Friend WithEvents _printButton As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._resultsRichTextBox = New System.Windows.Forms.RichTextBox
        Me._helpButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._viewLogButton = New System.Windows.Forms.Button
        Me._printButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_resultsRichTextBox
        '
        Me._resultsRichTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._resultsRichTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._resultsRichTextBox.Location = New System.Drawing.Point(8, 8)
        Me._resultsRichTextBox.Name = "_resultsRichTextBox"
        Me._resultsRichTextBox.Size = New System.Drawing.Size(968, 197)
        Me._resultsRichTextBox.TabIndex = 1
        Me._resultsRichTextBox.TabStop = False
        Me._resultsRichTextBox.Text = ""
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 213)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 2
        Me._helpButton.Text = "&Help"
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._closeButton.Location = New System.Drawing.Point(900, 213)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 0
        Me._closeButton.Text = "&Close"
        '
        '_viewLogButton
        '
        Me._viewLogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._viewLogButton.Location = New System.Drawing.Point(168, 213)
        Me._viewLogButton.Name = "_viewLogButton"
        Me._viewLogButton.Size = New System.Drawing.Size(228, 23)
        Me._viewLogButton.TabIndex = 4
        Me._viewLogButton.Text = "(Service) &View Aim for Target Level Log"
        Me._viewLogButton.Visible = False
        '
        '_printButton
        '
        Me._printButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._printButton.Location = New System.Drawing.Point(88, 213)
        Me._printButton.Name = "_printButton"
        Me._printButton.Size = New System.Drawing.Size(75, 23)
        Me._printButton.TabIndex = 3
        Me._printButton.Text = "&Print..."
        '
        'ResultsDialogBox
        '
        Me.AcceptButton = Me._closeButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(984, 242)
        Me.Controls.Add(Me._printButton)
        Me.Controls.Add(Me._viewLogButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._resultsRichTextBox)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(700, 200)
        Me.Name = "ResultsDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Immobilization Results"
        Me.ResumeLayout(False)

    End Sub

End Class
