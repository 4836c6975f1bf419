Imports System.IO

''' <summary>
''' Runs ProgramSession once as a program beside the control software's data files, against the
''' simulated instrument on COM1, and collects the lines it prints.
''' </summary>
Public Class ProgramSessionFixture
    Inherits Job

    ''' <summary>The session's temp folder, where the simulated instrument keeps its state.</summary>
    Public Shared ReadOnly TempFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "MainProgram" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub New()
        MyBase.New("COM1:", "20", 180, TempFolder)
    End Sub
End Class

''' <summary>
''' A run that reads the dips into a result file, then a session of the control software on that
''' file: View Dips, then the sample import with the import enabled.
''' </summary>
Public Class StartedProgramsFixture
    Public ReadOnly Run As Job
    Public ReadOnly Session As Job

    Public Sub New()
        Dim resultFile As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ViewDips" & Guid.NewGuid().ToString("N"))).FullName, "Dips.blr")
        Run = New Job("rundips " & resultFile, "20", 180)
        Session = New Job(resultFile, Nothing, 120)
    End Sub
End Class

Public Class MainProgramTests
    Implements IClassFixture(Of ProgramSessionFixture), IClassFixture(Of StartedProgramsFixture)

    Private ReadOnly _session As ProgramSessionFixture
    Private ReadOnly _programs As StartedProgramsFixture

    Public Sub New(ByVal session As ProgramSessionFixture, ByVal programs As StartedProgramsFixture)
        _session = session
        _programs = programs
    End Sub

    <Fact>
    Public Sub StartupShowsTheLicenceAgreementThenTheMainWindowWithoutErrors()
        Assert.Equal({"Software License Agreement"}, _session.Values("licence"))
        Assert.Equal({"Solrato S200 Control Software"}, _session.Values("mainForm"))
        Assert.Equal({"File,View,Run,Tools,Help"}, _session.Values("menus"))
        Assert.Equal({"True"}, _session.Values("startPanel"))
        Assert.True(CInt(_session.Values("toolbarButtons").Single()) > 0)
        Assert.Empty(_session.Values("exception"))
    End Sub

    <Fact>
    Public Sub TheMainWindowConnectsToTheInstrumentAndDocksAChip()
        Assert.Equal({"shown"}, _session.Values("insertChip"))
        Dim status As List(Of String) = _session.Values("status")
        Assert.Contains("_connectionLabel:Online (COM1)", status)
        Assert.Contains(status, Function(label) label.EndsWith(":Current chip: CM5"))
    End Sub

    <Fact>
    Public Sub InsertChipWithAChipDockedSucceeds()
        Assert.Equal({"True"}, _session.Values("insertDocked"))
    End Sub

    <Fact>
    Public Sub ToolsPreferencesAsksAboutAMissingFolderAndShowsWhatItSaved()
        Assert.Equal({"Yes,No"}, _session.Values("folderQuestion"))
        Assert.Equal({"_foldersTabPage"}, _session.Values("preferencesPage"))
        Dim saved As String = _session.Values("preferencesSet").Single()
        Assert.StartsWith("True:", saved)
        Assert.Equal({saved}, _session.Values("preferencesShown"))
    End Sub

    <Fact>
    Public Sub ToolsTabRefusesToolsThatNeedAChipWhenNoneIsDocked()
        Assert.Equal({"This tool needs a docked chip.", "This tool needs a docked chip."}, _session.Values("refused"))
        Assert.Empty(_session.Values("exception"))
    End Sub

    <Fact>
    Public Sub ToolsTabStartsNoToolForAKeyThatNoLoadedToolHas()
        Dim asked As Integer = _session.Lines.IndexOf("unknownTool=No such tool")
        Assert.True(asked > 0)
        Assert.DoesNotContain(_session.Lines.Skip(asked), Function(line) line.StartsWith("refused=") OrElse line.StartsWith("exception="))
    End Sub

    <Fact>
    Public Sub ServiceLoginRefusesAWrongPasswordAndKeepsTheLevel()
        Assert.Single(_session.Values("serviceLogin"))
        Assert.Contains("password", _session.Values("serviceMessage").Single(), StringComparison.OrdinalIgnoreCase)
        Assert.Equal({"None", "None"}, _session.Values("serviceLevel"))
    End Sub

    <Fact>
    Public Sub AChipDockedInTheMainProgramGivesDipCheckDipsWithAMinimum()
        ' DipCheck connects to the instrument the main program has docked a chip in and closed.
        Dim dips As New Job("dips", Nothing, 90, ProgramSessionFixture.TempFolder)
        Assert.Equal({"27.0000", "29.0000", "31.0000", "33.0000"}, dips.Values("dipMin"))
    End Sub

    <Fact>
    Public Sub AChipDockedInTheMainProgramIsStillDockedWhenTheProgramConnectsAgain()
        ' The instrument kept the chip information the program downloaded when it docked the chip.
        Dim reconnect As New Job("reconnect", Nothing, 90, ProgramSessionFixture.TempFolder)
        Assert.Equal({"DOCKED"}, reconnect.Values("reconnectedChip"))
    End Sub

    <Fact>
    Public Sub FileExitAsksAndCloses()
        Assert.Equal({"Yes,No"}, _session.Values("question"))
        Assert.Equal({"closing"}, _session.Values("exited"))
    End Sub

    <Fact>
    Public Sub ViewDipsStartsDipCheckOnTheRunsDips()
        Assert.Equal({"True"}, _programs.Run.Values("dips"))
        ' DipCheck (in the program folder) read and deleted the dip file, and showed it until closed.
        Assert.Matches("/DipCheck\.exe /FILE=\S+dip\w+\.tmp /RUNNAME=Dips, 1$", _programs.Session.Values("started").First())
    End Sub

    <Fact>
    Public Sub SampleImportStartsTheImportProgramInItsFolderAndWaitsForIt()
        ' The default import program, started in its own folder, ran until closed.
        Assert.Matches("/Sample And Position Import.Solrato S200 Sample and Position Import\.exe /.+/SampleImport\.xml, 1$", _programs.Session.Values("started").Last())
        Assert.Equal({"True"}, _programs.Session.Values("import"))
    End Sub

    <Fact>
    Public Sub SampleImportHandsTheImportProgramAFilePathWithSpacesAsOneArgument()
        Assert.EndsWith("/Sample Import/SampleImport.xml", _programs.Session.Values("startedLastArgument").Last())
    End Sub

End Class
