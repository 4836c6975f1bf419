' A wizard step that gathers reporter name, company and e-mail, and packs them into a "User Info"
' section of a ProblemReportDs. Each edit of any of the three boxes runs TestAllControlsValid and
' then SetLocalInfoChanged. An ApplicationException from either call is handed to ErrorOccured.
' SendLocalInfo builds the rows and passes their parent type row to SendInfo.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports ProblemReportShared
Imports ProblemReportShared.ProblemReportDs

Friend Class WizStepUserInfo
    Inherits WizStepBase

    Private Sub IntiateStep()
        SetMainGroupBox(_gbxFrame)
        _tbxCompany.Tag = "Company"
        _tbxEmail.Tag = "E-mail"
        _tbxReported.Tag = "Reported by"
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.IntiateStep()
    End Sub

    ''' <summary>
    ''' Editing any one field re-checks all three fields, not just the edited one.
    ''' </summary>
    Private Sub InputTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbxEmail.TextChanged, _tbxReported.TextChanged, _tbxCompany.TextChanged
        Try
            Me.TestAllControlsValid()
            SetLocalInfoChanged()
        Catch Ex As ApplicationException
            Me.ErrorOccured(Ex)
        End Try
    End Sub

    Friend Overrides Sub TestAllControlsValid()
        Dim regexEMailPattern As String = "^[^@\s]+@([\w-]+\.)+[\w-]+$"
        ' Lowercasing and trimming apply only to this check; SendLocalInfo stores the raw box
        ' text.
        Dim EmailString As String = _tbxEmail.Text.ToLower.Trim
        Dim emailIsValid As Boolean = Regex.IsMatch(EmailString, regexEMailPattern)

        Dim validPack() As WizStepCtrlValidationPack = _
         {New WizStepCtrlValidationPack(_tbxReported, _tbxReported.Text.Trim.Length >= 1, "Please enter Reporter information"), _
          New WizStepCtrlValidationPack(_tbxCompany, _tbxCompany.Text.Trim.Length >= 1, "Please enter Company information"), _
          New WizStepCtrlValidationPack(_tbxEmail, (EmailString.Length >= 1) AndAlso emailIsValid, "Please enter E-mail")}

        ValidateInput(validPack)
    End Sub

    Friend Overrides Sub SendLocalInfo()
        ' Each call builds its rows in a new dataset rather than reusing earlier ones.
        Dim strSet As New ProblemReportDs
        With strSet
            Dim currentInfoType As InformationTypeRow = _
                .InformationType.AddInformationTypeRow("User Info", OrderNoBaseOne)
            .InformationItem.AddInformationItemRow("Reporter", _tbxReported.Text, currentInfoType)
            .InformationItem.AddInformationItemRow("Company", _tbxCompany.Text, currentInfoType)
            .InformationItem.AddInformationItemRow("E-mail", _tbxEmail.Text, currentInfoType)
            SendInfo(currentInfoType)
        End With
    End Sub

End Class
