Option Strict On
Partial Public Class CycleInformationInCycleDef
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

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

    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _commentTextBox As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me._nameTextBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me._commentTextBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        '_nameTextBox
        '
        Me._nameTextBox.Location = New System.Drawing.Point(96, 16)
        Me._nameTextBox.Name = "_nameTextBox"
        Me._nameTextBox.Size = New System.Drawing.Size(184, 20)
        Me._nameTextBox.TabIndex = 1
        Me._nameTextBox.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Comment:"
        '
        '_commentTextBox
        '
        Me._commentTextBox.Location = New System.Drawing.Point(96, 48)
        Me._commentTextBox.Multiline = True
        Me._commentTextBox.Name = "_commentTextBox"
        Me._commentTextBox.Size = New System.Drawing.Size(672, 72)
        Me._commentTextBox.TabIndex = 3
        Me._commentTextBox.Text = ""
        '
        'CycleInformationInCycleDef
        '
        Me.Controls.Add(Me._commentTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._nameTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CycleInformationInCycleDef"
        Me.Size = New System.Drawing.Size(784, 352)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
