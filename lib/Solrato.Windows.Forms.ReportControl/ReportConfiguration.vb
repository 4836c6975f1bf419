''' <summary>
''' The sections of one report, in print order, and the name of the layout they are printed with.
''' </summary>
Public Class ReportConfiguration

    Public Property ReportLayoutName() As String = String.Empty

    Friend ReadOnly Property Sections() As New List(Of ReportSection)

    ''' <param name="key">Any object; the PrepareReportSection handler gets it back as ReportSection.Key.</param>
    ''' <param name="startOnNewPage">True starts the section on a new page.</param>
    Public Sub AddReportSection(ByVal reportSectionName As String, ByVal displayName As String, ByVal key As Object, ByVal startOnNewPage As Boolean)
        Sections.Add(New ReportSection(reportSectionName, displayName, key, startOnNewPage))
    End Sub

End Class

Public Class ReportSection

    Friend Sub New(ByVal reportSectionName As String, ByVal displayName As String, ByVal key As Object, ByVal startOnNewPage As Boolean)
        Me.ReportSectionName = reportSectionName
        Me.DisplayName = displayName
        Me.Key = key
        Me.StartOnNewPage = startOnNewPage
    End Sub

    Public ReadOnly Property ReportSectionName() As String
    Public ReadOnly Property DisplayName() As String
    Public ReadOnly Property Key() As Object
    Friend ReadOnly Property StartOnNewPage() As Boolean

End Class
