Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Runs tools through the tool driver as <see cref="Jobs"/> does, in a program of their own from
''' bin/, and checks the lines it prints.
''' </summary>
Public Class ToolDriverTests

    ''' <summary>The lines the job prints from the instrument's connection on; it is stopped after
    ''' three minutes.</summary>
    Private Shared Function RunJob(ByVal tool As String) As List(Of String)
        ' Definitions of other plug-ins that are not built are reported while the registry loads.
        Dim lines As List(Of String) = Job.Run("""" & tool & """", "50", 180).SkipWhile(Function(line) Not line.StartsWith("connection=")).ToList()
        Assert.Contains("connection=READY", lines)
        Assert.DoesNotContain(lines, Function(line) line.StartsWith("exception=") OrElse line.StartsWith("message="))
        Return lines
    End Function

    ''' <summary>The lines of <see cref="RunJob"/> for a tool whose definition, the given lines, is written to
    ''' a temp folder of its own under the given file name.</summary>
    Private Shared Function RunDefinition(ByVal fileName As String, ByVal ParamArray definitionLines() As String) As List(Of String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ToolDriverTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim definition As String = Path.Combine(folder, fileName)
            File.WriteAllText(definition, String.Join(vbCrLf, definitionLines))
            Return RunJob(definition)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Function

    <Fact>
    Public Sub DesorbRunsItsDialogsAndItsMethodOnTheInstrument()
        Dim lines As List(Of String) = RunJob("Desorb")

        Assert.Contains("plugin=BWToolDriver.WizMain", lines)
        ' The dialog before the run starts it; the run dialog shows while the method runs.
        Assert.Contains("dialog=Desorb:Cleans the flow system with desorb solutions. Press Start to begin.:&Start", lines)
        Assert.Contains(lines, Function(line) line.StartsWith("mdl=") AndAlso line.Contains("|MAIN||FILETAGCMD Start Desorb|APROG Desorb|FILETAG TIMESTAMP|FILETAGCMD Stop Desorb|"))
        Assert.Contains("running=Desorb:The desorb is running.:Preparing...", lines)
        Assert.Contains("runReady=completed", lines)
        ' The run's end leads to the last dialog, which has no Next.
        Assert.True(lines.IndexOf("runReady=completed") < lines.IndexOf("dialog=Desorb:The desorb has finished.:-"))
        Assert.Contains("closed=Completed", lines)
    End Sub

    <Fact>
    Public Sub SystemCheckShowsItsResultAndShowsItAgainFromTheResultFile()
        Dim lines As List(Of String) = RunJob("SysChk")

        ' The report definition reads the run's report points: each cycle's Check less its Baseline,
        ' then their mean and CV.
        Dim results As List(Of String) = lines.FindAll(Function(line) line.StartsWith("result="))
        Assert.Equal(2, results.Count)
        Dim figures As Match = Regex.Match(results(0), "injections: ([-\d.]+), ([-\d.]+), ([-\d.]+) RU Mean response: ([-\d.]+) RU CV: ([-\d.]+) % Result: Passed")
        Assert.True(figures.Success, results(0))
        Dim values() As Double = Enumerable.Range(1, 5).Select(Function(i) Double.Parse(figures.Groups(i).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Dim responses() As Double = values.Take(3).ToArray()
        ' The stand-in's check solution gives a bulk response of 50 RU with the detector's noise.
        Assert.All(responses, Sub(response) Assert.InRange(response, 48.0, 52.0))
        Assert.InRange(Math.Abs(values(3) - responses.Average()), 0, 0.01)
        Dim sd As Double = Math.Sqrt(responses.Sum(Function(r) (r - responses.Average()) ^ 2) / 2)
        Assert.InRange(Math.Abs(values(4) - 100 * sd / responses.Average()), 0, 0.02)
        Assert.True(lines.IndexOf(results(0)) < lines.IndexOf("closed=Completed"))
        Assert.Equal(results(0).Replace("result=System Check:", "result=Results - System Check:"), results(1))
    End Sub

    <Fact>
    Public Sub AcceptedResultsAreDownloadedByTheDownloadStepThatFollows()
        Dim report As String = Path.Combine(Path.GetDirectoryName(GetType(ToolDriverTests).Assembly.Location), "System", "SysChk.brd")
        Dim lines As List(Of String) = RunDefinition("CheckStore.ut",
            "[Header]", "Name=Check and Store", "Id=CheckStore", "ToolType=WIZARD", "ObjectId=BWToolDriver.dll;BWToolDriver.WizMain",
            "[Config]", "DlgSeqCount=1",
            "[DlgSeq1]", "1=Start", "2=Run", "3=Result", "4=Store", "5=Done",
            "[Start]", "Type=TEXT", "TextCount=1", "Text1=Press Start.", "ExpName=SysChk",
            "[Run]", "Type=RUN", "TextCount=1", "Text1=Checking.", "AllowStartWithoutChip=1",
            "[Result]", "Type=RESULT", "TabName=Summary", "DefinitionFile=" & report, "Download=1", "DownloadExpName=Store",
            "[Store]", "Type=DOWNLOAD", "TextCount=1", "Text1=Storing.",
            "[Done]", "Type=TEXT", "TextCount=1", "Text1=Done.",
            "[SysChk:Def]", "DEFINE APROG SysChk", "  FLOW 30", "  FLOWPATH 1", "  DETECTION 1", "  * INJECT check 15 30 20",
            "  -2 RPOINT -b Baseline -w 2", "  25 RPOINT Check -w 2", "END",
            "[SysChk:Main]", "APROG SysChk", "APROG SysChk", "APROG SysChk",
            "[Store:Def]", "DEFINE APROG Store", "  FLOW 30", "  ! Mean $(Mean)", "  WAIT 5", "END", "[Store:Main]", "APROG Store", "")

        ' The check passes, so its result dialog offers the parameters; accepted, the download
        ' step runs the part that takes the report's results.
        Assert.Contains("accept=&Accept parameters", lines)
        Dim mdl As List(Of String) = lines.FindAll(Function(line) line.StartsWith("mdl="))
        Assert.Equal(2, mdl.Count)
        Assert.Contains("|FILETAGCMD Start Store|APROG Store|", mdl(1))
        Assert.Matches("! Mean [\d.]+\|", mdl(1))
        Assert.Equal(2, lines.FindAll(Function(line) line = "runReady=completed").Count)
        Assert.Contains("dialog=Check and Store:Done.:-", lines)
        Assert.Contains("closed=Completed", lines)
    End Sub

    <Fact>
    Public Sub PrimeAndShutdownOfTheToolsMenuRunTheirMethodsToTheEnd()
        For Each tool As String In {"Prime", "Shutdown"}
            Dim lines As List(Of String) = RunJob(tool)

            Assert.Contains(lines, Function(line) line.StartsWith("mdl=") AndAlso line.Contains("|APROG " & tool & "|"))
            Assert.Contains("runReady=completed", lines)
            Assert.Contains("closed=Completed", lines)
        Next
    End Sub

    <Fact>
    Public Sub OptionAndCheckboxListsChooseTheSequenceAndTheMethodParts()
        Dim lines As List(Of String) = RunDefinition("Cleaning.ut",
            "[Header]", "Name=Cleaning", "Id=Cleaning", "ToolType=WIZARD", "ObjectId=BWToolDriver.dll;BWToolDriver.WizMain",
            "[Config]", "DlgSeqCount=3",
            "[DlgSeq1]", "1=Choose",
            "[Choose]", "Type=OPTIONLIST", "TextCount=1", "Text1=Choose the cleaning.", "OptionCount=2",
            "[Choose:Option1]", "Title=Quick", "NextSeq=2",
            "[Choose:Option2]", "Title=Full", "NextSeq=3",
            "[DlgSeq2]", "1=Done",
            "[DlgSeq3]", "1=Parts", "2=Run", "3=Done",
            "[Parts]", "Type=CHECKBOXLIST", "TextCount=1", "Text1=Choose the solutions.", "CheckBoxCount=2", "FirstExpName=Prime",
            "[Parts:CheckBox1]", "Title=Desorb", "ExpName=Desorb", "Default=1",
            "[Parts:CheckBox2]", "Title=Sanitize", "ExpName=Sanitize",
            "[Run]", "Type=RUN", "TextCount=1", "Text1=Cleaning.", "AllowStartWithoutChip=1",
            "[Done]", "Type=TEXT", "TextCount=1", "Text1=Done.",
            "[Prime:Def]", "DEFINE APROG Prime", "  FLOW 100", "  WAIT 10", "END", "[Prime:Main]", "APROG Prime",
            "[Desorb:Def]", "DEFINE APROG Desorb", "  FLOW 100", "  WAIT 20", "END", "[Desorb:Main]", "APROG Desorb", "")

        ' The chosen option leads to its sequence: the checkbox list, not the quick sequence's end.
        Assert.Contains("options=Quick,Full:Full", lines)
        Assert.Contains("checklist=Desorb+,Sanitize-", lines)
        ' FirstExpName comes first, then the checked parts; the unchecked part is left out.
        Dim mdl As String = lines.Find(Function(line) line.StartsWith("mdl="))
        Assert.Contains("|MAIN||FILETAGCMD Start Prime|APROG Prime|FILETAGCMD Stop Prime|||FILETAGCMD Start Desorb|APROG Desorb|", mdl)
        Assert.DoesNotContain("Sanitize", mdl)
        Assert.Contains("runReady=completed", lines)
        Assert.Contains("dialog=Cleaning:Done.:-", lines)
        Assert.Contains("closed=Completed", lines)
    End Sub

End Class
