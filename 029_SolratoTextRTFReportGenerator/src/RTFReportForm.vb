' Shows an RTFReport through the embedded report user control, with Show and ShowDialog overloads
' that attach the report before displaying the form. Each overload records in _modal whether the
' form is modal, then calls AttachToRTFReport, which hands the report to the control and sets the
' caption.
Imports Solrato.Windows.Forms

Partial Public Class RTFReportForm

#Region "Member variables"
    Private _rtfReport As RTFReport
    Private _printPageNumber As Integer = 0
    Private _modal As Boolean
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Public Methods"
    Public Overloads Sub Show(ByVal rtfReport As RTFReport)
        _modal = False
        AttachToRTFReport(rtfReport)
        Show()
    End Sub

    Public Overloads Sub Show(ByVal owner As Form, ByVal rtfReport As RTFReport)
        _modal = False
        AttachToRTFReport(rtfReport)
        Show(owner)
    End Sub

    Public Overloads Function ShowDialog(ByVal rtfReport As RTFReport) As DialogResult
        _modal = True
        AttachToRTFReport(rtfReport)
        Return MyBase.ShowDialog()
    End Function

    Public Overloads Function ShowDialog(ByVal owner As Form, ByVal rtfReport As RTFReport) As DialogResult
        _modal = True
        AttachToRTFReport(rtfReport)
        Return MyBase.ShowDialog(owner)
    End Function

    Public Sub AttachToRTFReport(ByVal rtfReport As RTFReport)
        _rtfReportUserControl.RTFReport = rtfReport
        ' The caption is the report title plus " - Report", so a title of Sales gives "Sales -
        ' Report".
        Me.Text = rtfReport.Title & " - Report"
    End Sub
#End Region

End Class
