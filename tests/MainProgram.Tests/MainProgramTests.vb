''' <summary>
''' Runs ProgramSession once as a program beside the control software's data files, against the
''' simulated instrument on COM1, and collects the lines it prints.
''' </summary>
Public Class ProgramSessionFixture
    Inherits Job

    Public Sub New()
        MyBase.New("COM1:", "20", 180)
    End Sub
End Class

Public Class MainProgramTests
    Implements IClassFixture(Of ProgramSessionFixture)

    Private ReadOnly _session As ProgramSessionFixture

    Public Sub New(ByVal session As ProgramSessionFixture)
        _session = session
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
    Public Sub ServiceLoginRefusesAWrongPasswordAndKeepsTheLevel()
        Assert.Single(_session.Values("serviceLogin"))
        Assert.Contains("password", _session.Values("serviceMessage").Single(), StringComparison.OrdinalIgnoreCase)
        Assert.Equal({"None", "None"}, _session.Values("serviceLevel"))
    End Sub

    <Fact>
    Public Sub FileExitAsksAndCloses()
        Assert.Equal({"Yes,No"}, _session.Values("question"))
        Assert.Equal({"closing"}, _session.Values("exited"))
    End Sub

End Class
