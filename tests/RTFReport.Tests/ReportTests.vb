' Tests the report generator in five areas. It builds reports from RunSummary.brd and a result
' file, evaluates scripts with FORMAT lines, saves a copy of a result file, refuses missing or
' foreign files, splits a long page for printing, and shows a report window. Each instance works
' in its own temp folder, which also receives the evaluator's log because the constructor
' redirects it; Dispose deletes the folder. NewResultFile writes a one-cycle result file with the
' given file tags, and those tags decide which protocol of the definition runs.
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.Text.RTFReportGenerator
Imports Report = Solrato.Text.RTFReportGenerator.RTFReport

Public Class ReportTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "RTFReportTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The report definition is shipped beside the test assembly.
    ''' </summary>
    Private ReadOnly _definition As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RunSummary.brd")

    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' The log file name is set on the type, so this points the evaluator's log into the folder
        ' and it is deleted with it.
        BatchEvaluator.DefaultLogFileName = Path.Combine(_folder, "BatchEvaluator.log")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>A result file of one cycle with the given tags, written through the data manager.</summary>
    Private Function NewResultFile(ByVal ParamArray tags() As String) As String
        ' Every call writes to the same name, run.blr, in this instance's folder.
        Dim fileName As String = Path.Combine(_folder, "run.blr")
        Dim data As New DataManager("Test", "1.0")
        Dim modifier As DataModifier = data.GetDataModifier()
        ' The new cycle's number is passed on, so the window belongs to that cycle.
        modifier.CreateWindow(modifier.NewRunCycle().CycleNumber, 1, "Sensorgram")
        For Each tag As String In tags
            modifier.AddFileTag(tag)
        Next
        data.SaveResultFileAs(fileName)
        ' The data manager closes the file so the report or evaluator can open it.
        data.CloseFile()
        Return fileName
    End Function

    Private Function Evaluate(ByVal script As String, ByVal resultFileName As String) As BatchEvaluator
        ' The script is read from a StringReader, and Run evaluates it line by line against the
        ' result file.
        Dim evaluator As New BatchEvaluator(New StringReader(script), New ResultFile(resultFileName))
        evaluator.Run()
        Return evaluator
    End Function

    <Fact>
    Public Sub ReportRunsTheProtocolTheFileTagsSelectAndFillsTheTemplate()
        ' The Replicates tag selects the replicate protocol. Mean comes out as 100.4 and the
        ' template writes it with two decimals as 100.40, with no variable left missing.
        Dim report As New Report(_definition, NewResultFile("Replicates"))

        Assert.True(report.BatchEvaluator.Evaluate("Ok").GetBoolean())
        Assert.Equal(100.4, report.BatchEvaluator.Results.GetResultItem("Mean").Value.GetNumber(), 6)
        Assert.Contains("Run summary: Replicate check", report.Text)
        Assert.Contains("Mean response: 100.40 RU", report.Text)
        Assert.Contains("CV: 0.80 %", report.Text)
        Assert.Contains("Result: Passed", report.Text)
        Assert.Empty(report.GetAllMissingVariables())
        ' The filled template spans two RTF pages.
        Assert.Equal(2, report.RtfPages.Count)
        ' The title is the result file's name without its extension.
        Assert.Equal("run", report.Title)
    End Sub

    <Fact>
    Public Sub VariablesTheOtherProtocolLeavesUnsetAreShownAsNA()
        ' With no tags, the other protocol runs and leaves Cv and Mean unset. The template then
        ' shows them as #NA, and the report lists them as missing.
        Dim report As New Report(_definition, NewResultFile())

        Assert.Contains("Result: No replicates to check", report.Text)
        Assert.Contains("Mean response: #NA RU", report.Text)
        Assert.Equal(New String() {"Cv", "Mean"}, report.GetAllMissingVariables())
    End Sub

    <Fact>
    Public Sub FormatLinesDecideHowLaterValuesAreWritten()
        ' Strings are read as numbers in the user's culture.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Dim evaluator As BatchEvaluator = Evaluate( _
            "a = 1234.5678" & vbLf & _
            "FORMAT = Fixed point;1" & vbLf & "b = 1234.5678" & vbLf & "s = ""2.25""" & vbLf & _
            "FORMAT = 0.000;convert" & vbLf & "c = 2" & vbLf & "t = ""2.25""" & vbLf & _
            "FORMAT = Scientific;2;variable" & vbLf & "d = 1234.5678" & vbLf & _
            "FORMAT = Fixed point;wide" & vbLf & "e = 1", NewResultFile())
        Dim values As VariableValues = evaluator.FormattedVariableValues

        ' Before any FORMAT line, a number keeps all its digits and uses the fixed font.
        Assert.Equal("1234.5678", values("a").Value)
        Assert.True(values("a").UseFixedFont)
        ' "Fixed point;1" rounds 1234.5678 to one decimal, 1234.6, while the string s stays as
        ' typed in the proportional font.
        Assert.Equal("1234.6", values("b").Value)
        Assert.Equal("2.25", values("s").Value)
        Assert.False(values("s").UseFixedFont)
        ' "0.000;convert" writes 2 as 2.000 and also converts the string "2.25" to the number
        ' 2.250 in the fixed font.
        Assert.Equal("2.000", values("c").Value)
        Assert.Equal("2.250", values("t").Value)
        Assert.True(values("t").UseFixedFont)
        ' "Scientific;2;variable" writes 1234.5678 as 1.23E+003 in the variable-width font.
        Assert.Equal("1.23E+003", values("d").Value)
        Assert.False(values("d").UseFixedFont)
        ' A bad FORMAT line is refused and the format before it stays in force.
        Assert.Equal("1.00E+000", values("e").Value)
    End Sub

    <Fact>
    Public Sub SaveResultFileWritesACopyTheDataManagerCanOpen()
        Dim copy As String = Path.Combine(_folder, "copy.reblr")
        ' SaveResultFile returns the name it wrote to, and the script stores it in name.
        Dim evaluator As BatchEvaluator = Evaluate("name = SaveResultFile(""" & copy & """)", NewResultFile("Replicates"))

        Assert.Equal(copy, evaluator.Evaluate("name").GetString())
        Dim reopened As New DataManager("Test", "1.0")
        reopened.OpenResultFile(copy)
        ' The copy keeps the file tags of the original.
        Assert.Equal("Replicates", reopened.FileTags(0).Value)
        reopened.CloseFile()
    End Sub

    <Fact>
    Public Sub MissingOrForeignResultFileIsReported()
        ' The second argument is the name shown to the user, and the exception carries it rather
        ' than the real path.
        Dim missing As RTFReportException = Assert.Throws(Of RTFReportException)(Function() New ResultFile(Path.Combine(_folder, "none.blr"), "shown.blr"))
        Assert.Equal(RTFReportExceptionType.InvalidResultFileName, missing.Type)
        Assert.Equal("shown.blr", missing.Arguments(0))

        Dim foreign As String = Path.Combine(_folder, "notes.blr")
        File.WriteAllText(foreign, "not a result file")
        ' A file that exists but is not a result file counts as a format error, not a name error.
        Dim bad As RTFReportException = Assert.Throws(Of RTFReportException)(Function() New ResultFile(foreign))
        Assert.Equal(RTFReportExceptionType.InvalidResultFileFormat, bad.Type)
    End Sub

    <Fact>
    Public Sub LongPageIsSplitIntoPrinterPagesThatKeepAllItsText()
        ' Joining 60 lines with \par makes one RTF page much taller than the 300-pixel-high print
        ' area below.
        Dim lines As String = String.Join("\par ", Enumerable.Range(1, 60).Select(Function(i) "Line " & i))
        Dim report As New Report("{\rtf1\ansi " & lines & "}", False, "long")
        Using bitmap As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(bitmap)
            ' The first rectangle is the printable area and the second the whole 850 by 1100 page,
            ' drawn on a bitmap's Graphics.
            Dim pages As Specialized.StringCollection = report.GetPrinterPages(g, New Rectangle(100, 80, 650, 300), New Rectangle(0, 0, 850, 1100))

            Assert.True(pages.Count > 2)
            Dim text As String = String.Join("", pages.Cast(Of String).Select(Function(p) RtfToText(p)))
            ' Line breaks are removed on both sides, so the comparison checks only that no text is
            ' lost or repeated at a page split.
            Assert.Equal(report.Text.Replace(vbLf, ""), text.Replace(vbLf, ""))
        End Using
    End Sub

    ''' <summary>
    ''' A RichTextBox turns each printer page's RTF back into plain text.
    ''' </summary>
    Private Shared Function RtfToText(ByVal rtf As String) As String
        Using box As New RichTextBox
            box.Rtf = rtf
            Return box.Text
        End Using
    End Function

    <Fact>
    Public Sub ShownReportStaysOpenUntilClosed()
        Dim report As New Report("{\rtf1\ansi shown}", False, "shown")
        report.Show()
        ' The window title is the report title followed by " - Report".
        Dim form As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "shown - Report")
        Assert.False(form.IsDisposed)
        form.Close()
        ' Closing disposes the form rather than only hiding it.
        Assert.True(form.IsDisposed)
    End Sub

End Class
