Option Strict On
Option Explicit On

Partial Class PublishedProcedureVersionsDialogBox
    Inherits Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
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
    Private WithEvents _cancelPublicationButton As System.Windows.Forms.Button
    Private WithEvents _publishNewVersionButton As System.Windows.Forms.Button
    Private WithEvents _printButton As System.Windows.Forms.Button
    Private WithEvents _viewVersionButton As System.Windows.Forms.Button
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _closeButton As System.Windows.Forms.Button
    Private WithEvents _versionsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _versionsGridControl As Syncfusion.Windows.Forms.Grid.GridControl
    Private WithEvents _nameLabel As System.Windows.Forms.Label
    Private WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _fileNameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _fileNameLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridCellInfo1 As Syncfusion.Windows.Forms.Grid.GridCellInfo = New Syncfusion.Windows.Forms.Grid.GridCellInfo
        Dim GridCellInfo2 As Syncfusion.Windows.Forms.Grid.GridCellInfo = New Syncfusion.Windows.Forms.Grid.GridCellInfo
        Me._cancelPublicationButton = New System.Windows.Forms.Button
        Me._publishNewVersionButton = New System.Windows.Forms.Button
        Me._closeButton = New System.Windows.Forms.Button
        Me._printButton = New System.Windows.Forms.Button
        Me._viewVersionButton = New System.Windows.Forms.Button
        Me._helpButton = New System.Windows.Forms.Button
        Me._versionsGroupBox = New System.Windows.Forms.GroupBox
        Me._versionsGridControl = New Syncfusion.Windows.Forms.Grid.GridControl
        Me._nameLabel = New System.Windows.Forms.Label
        Me._nameTextBox = New System.Windows.Forms.TextBox
        Me._fileNameTextBox = New System.Windows.Forms.TextBox
        Me._fileNameLabel = New System.Windows.Forms.Label
        Me._versionsGroupBox.SuspendLayout()
        CType(Me._versionsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_cancelPublicationButton
        '
        Me._cancelPublicationButton.Location = New System.Drawing.Point(320, 408)
        Me._cancelPublicationButton.Name = "_cancelPublicationButton"
        Me._cancelPublicationButton.Size = New System.Drawing.Size(144, 23)
        Me._cancelPublicationButton.TabIndex = 4
        Me._cancelPublicationButton.Text = "Ca&ncel Publication..."
        '
        '_publishNewVersionButton
        '
        Me._publishNewVersionButton.Location = New System.Drawing.Point(168, 408)
        Me._publishNewVersionButton.Name = "_publishNewVersionButton"
        Me._publishNewVersionButton.Size = New System.Drawing.Size(144, 23)
        Me._publishNewVersionButton.TabIndex = 3
        Me._publishNewVersionButton.Text = "P&ublish New Version..."
        '
        '_closeButton
        '
        Me._closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._closeButton.Location = New System.Drawing.Point(656, 408)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 6
        Me._closeButton.Text = "&Close"
        '
        '_printButton
        '
        Me._printButton.Location = New System.Drawing.Point(88, 408)
        Me._printButton.Name = "_printButton"
        Me._printButton.Size = New System.Drawing.Size(75, 23)
        Me._printButton.TabIndex = 2
        Me._printButton.Text = "&Print..."
        '
        '_viewVersionButton
        '
        Me._viewVersionButton.Location = New System.Drawing.Point(472, 408)
        Me._viewVersionButton.Name = "_viewVersionButton"
        Me._viewVersionButton.Size = New System.Drawing.Size(120, 23)
        Me._viewVersionButton.TabIndex = 5
        Me._viewVersionButton.Text = "&View Version..."
        '
        '_helpButton
        '
        Me._helpButton.Location = New System.Drawing.Point(8, 408)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 1
        Me._helpButton.Text = "&Help"
        '
        '_versionsGroupBox
        '
        Me._versionsGroupBox.Controls.Add(Me._versionsGridControl)
        Me._versionsGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._versionsGroupBox.Location = New System.Drawing.Point(8, 80)
        Me._versionsGroupBox.Name = "_versionsGroupBox"
        Me._versionsGroupBox.Size = New System.Drawing.Size(720, 320)
        Me._versionsGroupBox.TabIndex = 0
        Me._versionsGroupBox.TabStop = False
        Me._versionsGroupBox.Text = "&Audit Trail"
        '
        '_versionsGridControl
        '
        Me._versionsGridControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._versionsGridControl.Font = New System.Drawing.Font("Tahoma", 8.0!)
        GridCellInfo1.Col = -1
        GridCellInfo1.Row = -1
        GridCellInfo1.StyleInfo.Font.Bold = False
        GridCellInfo1.StyleInfo.Font.Facename = "Tahoma"
        GridCellInfo1.StyleInfo.Font.Italic = False
        GridCellInfo1.StyleInfo.Font.Size = 8.0!
        GridCellInfo1.StyleInfo.Font.Strikeout = False
        GridCellInfo1.StyleInfo.Font.Underline = False
        GridCellInfo1.StyleInfo.Font.Unit = System.Drawing.GraphicsUnit.Point
        GridCellInfo2.Col = -1
        GridCellInfo2.Row = -1
        GridCellInfo2.StyleInfo.Font.Bold = False
        GridCellInfo2.StyleInfo.Font.Facename = "Tahoma"
        GridCellInfo2.StyleInfo.Font.Italic = False
        GridCellInfo2.StyleInfo.Font.Size = 8.0!
        GridCellInfo2.StyleInfo.Font.Strikeout = False
        GridCellInfo2.StyleInfo.Font.Underline = False
        GridCellInfo2.StyleInfo.Font.Unit = System.Drawing.GraphicsUnit.Point
        Me._versionsGridControl.GridCells.AddRange(New Syncfusion.Windows.Forms.Grid.GridCellInfo() {GridCellInfo1, GridCellInfo2})
        Me._versionsGridControl.Location = New System.Drawing.Point(16, 24)
        Me._versionsGridControl.Name = "_versionsGridControl"
        Me._versionsGridControl.Size = New System.Drawing.Size(688, 280)
        Me._versionsGridControl.SmartSizeBox = False
        Me._versionsGridControl.TabIndex = 0
        '
        '_nameLabel
        '
        Me._nameLabel.Location = New System.Drawing.Point(8, 10)
        Me._nameLabel.Name = "_nameLabel"
        Me._nameLabel.Size = New System.Drawing.Size(96, 13)
        Me._nameLabel.TabIndex = 7
        Me._nameLabel.Text = "Procedure Name:"
        '
        '_nameTextBox
        '
        Me._nameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._nameTextBox.Location = New System.Drawing.Point(112, 10)
        Me._nameTextBox.Name = "_nameTextBox"
        Me._nameTextBox.ReadOnly = True
        Me._nameTextBox.Size = New System.Drawing.Size(616, 13)
        Me._nameTextBox.TabIndex = 8
        '
        '_fileNameTextBox
        '
        Me._fileNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._fileNameTextBox.Location = New System.Drawing.Point(112, 40)
        Me._fileNameTextBox.Name = "_fileNameTextBox"
        Me._fileNameTextBox.ReadOnly = True
        Me._fileNameTextBox.Size = New System.Drawing.Size(616, 13)
        Me._fileNameTextBox.TabIndex = 10
        '
        '_fileNameLabel
        '
        Me._fileNameLabel.Location = New System.Drawing.Point(8, 40)
        Me._fileNameLabel.Name = "_fileNameLabel"
        Me._fileNameLabel.Size = New System.Drawing.Size(80, 13)
        Me._fileNameLabel.TabIndex = 11
        Me._fileNameLabel.Text = "File Name:"
        '
        'PublishedProcedureVersionsDialogBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._closeButton
        Me.ClientSize = New System.Drawing.Size(736, 440)
        Me.Controls.Add(Me._fileNameLabel)
        Me.Controls.Add(Me._fileNameTextBox)
        Me.Controls.Add(Me._nameTextBox)
        Me.Controls.Add(Me._nameLabel)
        Me.Controls.Add(Me._versionsGroupBox)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._viewVersionButton)
        Me.Controls.Add(Me._printButton)
        Me.Controls.Add(Me._closeButton)
        Me.Controls.Add(Me._publishNewVersionButton)
        Me.Controls.Add(Me._cancelPublicationButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PublishedProcedureVersionsDialogBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Published Procedure Versions"
        Me._versionsGroupBox.ResumeLayout(False)
        CType(Me._versionsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
