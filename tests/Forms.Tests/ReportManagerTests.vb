' Tests ReportManager. It raises PrepareReportSection for each section of a ReportConfiguration;
' the handler fills in variables and table rows; PrintReportToPreviewFile writes the result to a
' preview file. The first test reads that file back through ReportDocument and paginates it on a
' bitmap's Graphics to check page contents. The second test hands the file to PreviewControl and
' counts the page images. Each test deletes its own preview file.
Imports System.IO
Imports Solrato.Windows.Forms.ReportControl

Public Class ReportManagerTests

    <Fact>
    Public Sub PrintToPreviewFile_RaisesEachSectionOnce_AndPagesHoldWhatTheHandlerSet()
        Dim report As New ReportConfiguration With {.ReportLayoutName = "Default"}
        Dim key As New Object
        report.AddReportSection("Versions", "Published procedures", key, True)
        report.AddReportSection("AuditTrail", "Audit trail", Nothing, True)
        Dim raised As New List(Of String)
        ' Layouts are read from the System folder under the test output; the second test passes a
        ' folder that does not exist.
        Dim manager As New ReportManager(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System"), False)
        AddHandler manager.PrepareReportSection,
            Sub(sender, e)
                raised.Add(e.ReportSection.ReportSectionName)
                ' The Default layout declares the page header and the sizes of picture fields.
                Assert.True(e.Variables.Contains("PageHeader.Title"))
                ' Declared variables start out present with an empty value.
                Assert.Equal(0, e.Variables("PageHeader.Title").Value.Length)
                ' A variable the layout does not declare is absent until the handler sets it.
                Assert.False(e.Variables.Contains("Settings.ProcedureName"))
                Assert.Equal(1590, e.GetVariableProperty("Chart", VariableProperties.VariableWidth))
                Assert.Equal(1000, e.GetVariableProperty("Chart", VariableProperties.VariableHeight))
                Assert.True(e.GetVariableProperty("Undeclared", VariableProperties.VariableHeight) > 2000)
                If e.ReportSection.ReportSectionName = "Versions" Then
                    ' The key given to AddReportSection comes back on the section; the audit-trail
                    ' section was given Nothing.
                    Assert.Same(key, e.ReportSection.Key)
                    e.Variables.SetVariable("PageHeader.Title", e.ReportSection.DisplayName)
                    e.Variables.SetVariable("Settings.ProcedureName", "Kinetics A")
                    ' The RTF value is expected on the page as plain text: "Run 12".
                    e.Variables.SetVariable("FileInfo", "{\rtf1\ansi Run \b 12\b0}")
                    For Each version As String In {"1", "2"}
                        Dim row As TableRowItem = e.TableRows.AddTableRow()
                        row.SetColumnVariable("Table.Version", version)
                        row.SetColumnVariable("Table.User", "user" & version)
                    Next
                Else
                    e.TableRows.AddTableRow().SetColumnVariable("Table.Change", "Flow changed")
                End If
            End Sub

        Dim preview As PreviewFile = manager.PrintReportToPreviewFile(Nothing, Nothing, report)

        ' Sections are raised once each, in the order they were added.
        Assert.Equal({"Versions", "AuditTrail"}, raised.ToArray())
        Dim pages As List(Of List(Of ReportBlock))
        Using image As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(image)
            ' The small bitmap only supplies a Graphics for measuring text.
            pages = New ReportDocument(preview.ReadSections()).Paginate(g, ReportDocument.PreviewMarginBounds)
        End Using
        ' Each section starts a page; empty declared variables are left out.
        Assert.Equal(2, pages.Count)
        Dim firstPage As String() = pages(0).Select(Function(b) String.Join("|", b.Cells)).ToArray()
        ' A page opens with the section's display name, then variable|value blocks, then a header
        ' row of column names followed by one block per table row. PageHeader.Title now has a
        ' value, so it is included.
        Assert.Equal({"Published procedures", "PageHeader.Title|Published procedures", "Settings.ProcedureName|Kinetics A",
                      "FileInfo|Run 12", "Table.Version|Table.User", "1|user1", "2|user2"}, firstPage)
        ' The second section gets its own page with its title, column header and single row.
        Assert.Equal({"Audit trail", "Table.Change", "Flow changed"}, pages(1).Select(Function(b) String.Join("|", b.Cells)).ToArray())
        File.Delete(preview.FileName)
    End Sub

    <Fact>
    Public Sub PreviewControl_ShowsAPageImageForEachPage()
        Dim report As New ReportConfiguration
        report.AddReportSection("A", "First", Nothing, True)
        report.AddReportSection("B", "Second", Nothing, False)
        Dim manager As New ReportManager("no layouts here", False)
        AddHandler manager.PrepareReportSection,
            Sub(sender, e)
                ' Without a layout folder, no variables are declared, not even the page header.
                Assert.False(e.Variables.Contains("PageHeader.Title"))
                For i As Integer = 1 To 60
                    e.TableRows.AddTableRow().SetColumnVariable("Row", "Line " & i)
                Next
            End Sub
        Dim preview As PreviewFile = manager.PrintReportToPreviewFile(Nothing, Nothing, report)
        Using control As New PreviewControl()
            control.SetPreviewFile(preview)
            ' 122 lines do not fit one page; the second section goes on without a new page.
            Dim pages As PictureBox() = control.Controls(0).Controls.Cast(Of PictureBox)().ToArray()
            Assert.Equal(3, pages.Length)
            Assert.Equal(New Size(827, 1169), pages(0).Image.Size)
        End Using
        File.Delete(preview.FileName)
    End Sub

End Class
