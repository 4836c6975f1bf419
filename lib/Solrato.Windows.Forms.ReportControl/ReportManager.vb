Imports System.IO

''' <summary>
''' Prints reports. For each section of a ReportConfiguration it raises PrepareReportSection,
''' whose handler fills the section's variables and table rows; then it lays the sections out on
''' pages and prints them, or writes them to a preview file.
''' </summary>
Public Class ReportManager

    Public Delegate Sub PrepareReportSectionEventHandler(ByVal sender As Object, ByVal e As PrepareReportSectionEventArgs)

    ''' <summary>
    ''' Raised once for each section of the report, in order, before anything is printed.
    ''' </summary>
    Public Event PrepareReportSection As PrepareReportSectionEventHandler

    Private ReadOnly _reportDefinitionsPath As String

    ''' <param name="reportDefinitionsPath">The folder of the layout files, "name.layout".</param>
    ''' <param name="designMode">A flag of the original layout engine; the plain layout here does not use it.</param>
    Public Sub New(ByVal reportDefinitionsPath As String, ByVal designMode As Boolean)
        _reportDefinitionsPath = reportDefinitionsPath
    End Sub

    ''' <summary>
    ''' Reads the layouts from the program's system folder.
    ''' </summary>
    Public Sub New(ByVal designMode As Boolean)
        Me.New(Path.Combine(Application.StartupPath, "System"), designMode)
    End Sub

    Public Sub PrintReport(ByVal parent As Form, ByVal printerName As String, ByVal report As ReportConfiguration)
        Using document As New ReportDocument(PrepareSections(report))
            document.PrinterSettings.PrinterName = printerName
            document.Print()
        End Using
    End Sub

    ''' <summary>
    ''' Writes the prepared sections to a preview file; the preview lays them out on A4 pages.
    ''' </summary>
    Public Function PrintReportToPreviewFile(ByVal parent As Form, ByVal printerName As String, ByVal report As ReportConfiguration) As PreviewFile
        Return PreviewFile.Write(PrepareSections(report))
    End Function

    Public Sub PrintReportWithPrinterDialog(ByVal parent As Form, ByVal report As ReportConfiguration)
        Dim printerName As String = SelectPrinter(parent)
        If printerName IsNot Nothing Then PrintReport(parent, printerName, report)
    End Sub

    ''' <returns>Nothing when the printer dialog was cancelled.</returns>
    Public Function PrintReportToPreviewFileWithPrinterDialog(ByVal parent As Form, ByVal report As ReportConfiguration) As PreviewFile
        Dim printerName As String = SelectPrinter(parent)
        If printerName Is Nothing Then Return Nothing
        Return PrintReportToPreviewFile(parent, printerName, report)
    End Function

    ''' <returns>The printer chosen, or Nothing when the dialog was cancelled.</returns>
    Private Shared Function SelectPrinter(ByVal parent As Form) As String
        Using dialog As New PrintDialog()
            If dialog.ShowDialog(parent) <> DialogResult.OK Then Return Nothing
            Return dialog.PrinterSettings.PrinterName
        End Using
    End Function

    Private Function PrepareSections(ByVal report As ReportConfiguration) As List(Of PrepareReportSectionEventArgs)
        Dim variableSizes As Dictionary(Of String, Size) = ReadLayout(report.ReportLayoutName)
        Dim sections As New List(Of PrepareReportSectionEventArgs)
        For Each section As ReportSection In report.Sections
            Dim e As New PrepareReportSectionEventArgs(section, variableSizes)
            RaiseEvent PrepareReportSection(Me, e)
            sections.Add(e)
        Next
        Return sections
    End Function

    ''' <summary>
    ''' The variables a layout file declares, one a line as "name" or "name=width,height" (the
    ''' size of the field in hundredths of a centimetre); lines starting with # are comments. A
    ''' layout without a file declares nothing.
    ''' </summary>
    Private Function ReadLayout(ByVal layoutName As String) As Dictionary(Of String, Size)
        Dim variableSizes As New Dictionary(Of String, Size)
        Dim fileName As String = Path.Combine(_reportDefinitionsPath, layoutName & ".layout")
        If Not File.Exists(fileName) Then Return variableSizes
        For Each line As String In File.ReadAllLines(fileName)
            If line.Trim().Length = 0 OrElse line.StartsWith("#") Then Continue For
            Dim parts() As String = line.Split("="c)
            Dim size As Size = Size.Empty
            If parts.Length > 1 Then size = New Size(CInt(parts(1).Split(","c)(0)), CInt(parts(1).Split(","c)(1)))
            variableSizes(parts(0).Trim()) = size
        Next
        Return variableSizes
    End Function

End Class
