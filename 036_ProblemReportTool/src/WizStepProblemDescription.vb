''' <summary>
''' Wizard step that collects a free-text problem description. It counts as valid only when the text
''' is non-empty after trimming. Each text change re-runs that check and marks the step's
''' information as changed. SendLocalInfo builds a fresh ProblemReportDs with a "Problem
''' Description" type row ordered by OrderNoBaseOne. Under it goes one "Description" item holding
''' the untrimmed text, and the type row is then passed to SendInfo. The constructor runs
''' InitializeComponent before InitiateStep, which registers the frame group box.
''' </summary>
Friend Class WizStepProblemDescription
    Inherits ProblemReportTool.WizStepBase

    Private Sub InitiateStep()
        SetMainGroupBox(_gbxFrame)
    End Sub

    Friend Overrides Sub TestAllControlsValid()
        Dim validationPacks(0) As WizStepCtrlValidationPack
        ' Description
        validationPacks(0) = New WizStepCtrlValidationPack(_problemDescriptionTextbox, (_problemDescriptionTextbox.Text.Trim.Length > 0), "Please describe the problem")
        ' Send all these validationrules into base class for treatment
        ValidateInput(validationPacks)
    End Sub

    Friend Overrides Sub SendLocalInfo()
        Dim oInfo As ProblemReportShared.ProblemReportDs = New ProblemReportShared.ProblemReportDs
        Dim ownerInfoType As ProblemReportShared.ProblemReportDs.InformationTypeRow = oInfo.InformationType.AddInformationTypeRow("Problem Description", OrderNoBaseOne)
        oInfo.InformationItem.AddInformationItemRow("Description", _problemDescriptionTextbox.Text, ownerInfoType)
        SendInfo(ownerInfoType)
    End Sub

#Region " Events "

    Private Sub InfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _problemDescriptionTextbox.TextChanged
        Try
            TestAllControlsValid()
            SetLocalInfoChanged()
        Catch ex As ApplicationException
            ErrorOccured(ex)
        End Try
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitiateStep()
    End Sub

End Class
