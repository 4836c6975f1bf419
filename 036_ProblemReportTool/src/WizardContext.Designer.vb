Partial Public Class WizardContext

    'UserControl1 overrides dispose to clean up the component list.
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

    Friend WithEvents _backgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents _lblReportedBy As System.Windows.Forms.Label
    Friend WithEvents _lblCompany As System.Windows.Forms.Label
    Friend WithEvents _lblEmail As System.Windows.Forms.Label
    Friend WithEvents _lblInstructions As System.Windows.Forms.Label
    Friend WithEvents _printPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents _printDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents _printDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _wizStepWelcome As ProblemReportTool.WizStepWelcome
    Friend WithEvents _wizStepCollectingData As ProblemReportTool.WizStepCollectingData
    Friend WithEvents _wizStepFinish As ProblemReportTool.WizStepFinish
    Friend WithEvents _wizStepProblemDescr As ProblemReportTool.WizStepProblemDescription
    Friend WithEvents _wizardNavigator As WizardNavigator.WizardNavigatorUserControl
    Friend WithEvents _backButton As System.Windows.Forms.Button
    Friend WithEvents _nextFinishButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardContext))
        Me._backButton = New System.Windows.Forms.Button
        Me._nextFinishButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me._lblCompany = New System.Windows.Forms.Label
        Me._lblEmail = New System.Windows.Forms.Label
        Me._lblReportedBy = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me._lblInstructions = New System.Windows.Forms.Label
        Me._printPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
        Me._printDialog = New System.Windows.Forms.PrintDialog
        Me._printDocument = New System.Drawing.Printing.PrintDocument
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._wizardNavigator = New WizardNavigator.WizardNavigatorUserControl
        Me._wizStepWelcome = New ProblemReportTool.WizStepWelcome
        Me._wizStepProblemDescr = New ProblemReportTool.WizStepProblemDescription
        Me._wizStepCollectingData = New ProblemReportTool.WizStepCollectingData
        Me._wizStepFinish = New ProblemReportTool.WizStepFinish
        Me._backgroundWorker = New System.ComponentModel.BackgroundWorker
        Me.SuspendLayout()
        '
        '_backButton
        '
        Me._backButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._backButton.Location = New System.Drawing.Point(272, 243)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(72, 24)
        Me._backButton.TabIndex = 0
        Me._backButton.Text = "< &Back"
        Me._toolTip.SetToolTip(Me._backButton, "Go to previous wizard step")
        '
        '_nextFinishButton
        '
        Me._nextFinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._nextFinishButton.Location = New System.Drawing.Point(344, 243)
        Me._nextFinishButton.Name = "_nextFinishButton"
        Me._nextFinishButton.Size = New System.Drawing.Size(72, 24)
        Me._nextFinishButton.TabIndex = 0
        Me._nextFinishButton.Text = "&Next >"
        Me._toolTip.SetToolTip(Me._nextFinishButton, "Go to next wizard step")
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Location = New System.Drawing.Point(424, 243)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(72, 24)
        Me._cancelButton.TabIndex = 0
        Me._cancelButton.Text = "Cancel"
        Me._toolTip.SetToolTip(Me._cancelButton, "Quit the wizard before completion")
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(88, 72)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(280, 20)
        Me.TextBox3.TabIndex = 0
        Me.TextBox3.Text = "TextBox1"
        '
        '_lblCompany
        '
        Me._lblCompany.Location = New System.Drawing.Point(16, 48)
        Me._lblCompany.Name = "_lblCompany"
        Me._lblCompany.Size = New System.Drawing.Size(56, 16)
        Me._lblCompany.TabIndex = 1
        Me._lblCompany.Text = "Company"
        '
        '_lblEmail
        '
        Me._lblEmail.Location = New System.Drawing.Point(16, 72)
        Me._lblEmail.Name = "_lblEmail"
        Me._lblEmail.Size = New System.Drawing.Size(40, 16)
        Me._lblEmail.TabIndex = 1
        Me._lblEmail.Text = "E-mail"
        '
        '_lblReportedBy
        '
        Me._lblReportedBy.Location = New System.Drawing.Point(16, 24)
        Me._lblReportedBy.Name = "_lblReportedBy"
        Me._lblReportedBy.Size = New System.Drawing.Size(72, 16)
        Me._lblReportedBy.TabIndex = 1
        Me._lblReportedBy.Text = "Reported by"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(88, 24)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(280, 20)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "TextBox1"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(88, 48)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(280, 20)
        Me.TextBox2.TabIndex = 0
        Me.TextBox2.Text = "TextBox1"
        '
        '_lblInstructions
        '
        Me._lblInstructions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._lblInstructions.Location = New System.Drawing.Point(8, 24)
        Me._lblInstructions.Name = "_lblInstructions"
        Me._lblInstructions.Size = New System.Drawing.Size(360, 104)
        Me._lblInstructions.TabIndex = 0
        Me._lblInstructions.Text = "Instructions goes here"
        Me._lblInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_printPreviewDialog
        '
        Me._printPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me._printPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me._printPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me._printPreviewDialog.Enabled = True
        Me._printPreviewDialog.Icon = CType(resources.GetObject("_printPreviewDialog.Icon"), System.Drawing.Icon)
        Me._printPreviewDialog.Name = "_printPreviewDialog"
        Me._printPreviewDialog.Visible = False
        '
        '_wizardNavigator
        '
        Me._wizardNavigator.AllowNoValidation = True
        Me._wizardNavigator.Anchor = CType((((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me._wizardNavigator.CanNotProceedBehaviour = WizardNavigator.BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE
        Me._wizardNavigator.CanProceed = False
        Me._wizardNavigator.CantProceedExplanation = Nothing
        Me._wizardNavigator.ControlToSetFocusTo = Nothing
        Me._wizardNavigator.Location = New System.Drawing.Point(0, 243)
        Me._wizardNavigator.MarkerColor = System.Drawing.Color.SteelBlue
        Me._wizardNavigator.MarkerGripLines = True
        Me._wizardNavigator.Name = "_wizardNavigator"
        Me._wizardNavigator.NoOfWizardSteps = 0
        Me._wizardNavigator.Size = New System.Drawing.Size(85, 24)
        Me._wizardNavigator.TabIndex = 5
        '
        '_wizStepWelcome
        '
        Me._wizStepWelcome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._wizStepWelcome.Location = New System.Drawing.Point(0, 0)
        Me._wizStepWelcome.Name = "_wizStepWelcome"
        Me._wizStepWelcome.Size = New System.Drawing.Size(496, 235)
        Me._wizStepWelcome.TabIndex = 1
        Me._wizStepWelcome.Tag = "Welcome"
        '
        '_wizStepProblemDescr
        '
        Me._wizStepProblemDescr.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._wizStepProblemDescr.Location = New System.Drawing.Point(0, 0)
        Me._wizStepProblemDescr.Name = "_wizStepProblemDescr"
        Me._wizStepProblemDescr.Size = New System.Drawing.Size(496, 235)
        Me._wizStepProblemDescr.TabIndex = 6
        Me._wizStepProblemDescr.Tag = "Problem description"
        '
        '_wizStepCollectingData
        '
        Me._wizStepCollectingData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._wizStepCollectingData.Location = New System.Drawing.Point(0, 0)
        Me._wizStepCollectingData.Name = "_wizStepCollectingData"
        Me._wizStepCollectingData.Size = New System.Drawing.Size(496, 235)
        Me._wizStepCollectingData.TabIndex = 22
        Me._wizStepCollectingData.Tag = "Collecting data"
        '
        '_wizStepFinish
        '
        Me._wizStepFinish.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._wizStepFinish.Location = New System.Drawing.Point(0, 0)
        Me._wizStepFinish.Name = "_wizStepFinish"
        Me._wizStepFinish.Size = New System.Drawing.Size(496, 235)
        Me._wizStepFinish.TabIndex = 4
        Me._wizStepFinish.Tag = "Completion"
        '
        'WizardContext
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me._wizardNavigator)
        Me.Controls.Add(Me._backButton)
        Me.Controls.Add(Me._nextFinishButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._wizStepWelcome)
        Me.Controls.Add(Me._wizStepProblemDescr)
        Me.Controls.Add(Me._wizStepCollectingData)
        Me.Controls.Add(Me._wizStepFinish)
        Me.Name = "WizardContext"
        Me.Size = New System.Drawing.Size(496, 275)
        Me.ResumeLayout(False)

    End Sub

End Class
