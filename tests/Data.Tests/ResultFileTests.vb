' Round-trip facts for result and chip files. Data is built through a DataModifier, saved with
' SaveResultFileAs, then read back by a new DataManager through its DataReader. xUnit makes a new
' instance per fact, so the constructor makes a unique temp folder and Dispose deletes it with all
' the fact wrote. Opened files are closed in Finally blocks so the folder can be removed.
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

Partial Public Class ResultFileTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "DataTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete of the fact's folder and every file in it.
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Writes a chip-type ini whose DisplayName the chip reports as ChipName. It fills spot (2, 1)
    ''' with the ligand, level and immobilization date that the round-trip facts compare.
    ''' </summary>
    Private Function NewChip() As ChipInformation
        Dim chipType As String = Path.Combine(_folder, "cm5.ini")
        File.WriteAllText(chipType, "[Config]" & vbCrLf & "DisplayName=Series S CM5" & vbCrLf)
        Dim chip As New ChipInformation(chipType, "10283", "L-7", "IFC 1", "Standard IFC", 2, 1)
        chip.SpotInformations(2, 1).SetLigandName("IgG")
        chip.SpotInformations(2, 1).SetLigandLevel(1234.5)
        chip.SpotInformations(2, 1).SetImmobilizationDate(New DateTime(2020, 5, 4, 3, 2, 1))
        Return chip
    End Function

    <Fact>
    Public Sub ResultFileSavedAndReopenedKeepsItsData()
        Dim fileName As String = Path.Combine(_folder, "run.blr")
        Dim data As New DataManager("Test", "1.0")
        Dim modifier As DataModifier = data.GetDataModifier()
        Dim cycle As CycleItem = modifier.NewRunCycle()
        modifier.CreateWindow(cycle.CycleNumber, 1, "Sensorgram")
        Dim properties As New CurveProperties With {.CurveName = "Fc2", .CurveType = BDataCurveType.DataType, _
            .CurveClass = BDataCurveClass.Sensorgram, .DeltaX = 1000, .xOffset = 0, .MaxCurveLength = 100, .yAxisUnit = "RU"}
        Dim curve As CurveItem = modifier.CreateCurve(cycle.CycleNumber, 1, properties)
        Dim reduced As Boolean
        ' Five points with DeltaX 1000 put the last at x 4.0; the report-point numbers below need
        ' "11,0" to count as the single value 11.
        modifier.AddCurveData(curve, "10 11,0 12 13 14", reduced)
        ' True makes Flowcell a system keyword; the reloaded curve exposes its value as FlowCell.
        modifier.AddKeyword(curve, SystemKeywords.Flowcell.ToString(), "2", True)
        modifier.AddKeyword(curve, "Ligand", "IgG", False)
        modifier.CreateReportPoint("base", 1.0, 2.0, True, curve)
        modifier.CreateReportPoint("stab", 3.0, 2.0, False, curve)
        modifier.AddEvent(cycle, 12, 2.5, "a3")
        modifier.AddAppDataStream("Evaluation", "settings=1")
        modifier.SetEnvironmentVariable(EnvironmentVariableKeys.RunType, "Manual run")
        modifier.SetNotebook("first run")
        modifier.SetChipInformation(NewChip())
        data.SaveResultFileAs(fileName)
        data.CloseFile()

        Dim reopened As New DataManager("Test", "1.0")
        reopened.OpenResultFile(fileName)
        Try
            Dim reader As DataReader = reopened.GetDataReader()
            Assert.Equal(1, reader.Cycles.Count)
            Dim loaded As CurveItem = reader.Curves("1", "1")("Fc2")
            Assert.Equal(5, loaded.BDataCurve.NumberOfPoints)
            Assert.Equal(4.0, loaded.BDataCurve.GetLastX())
            Assert.Equal("RU", loaded.BDataCurve.YUnit)
            Assert.Equal("2", loaded.FlowCell)
            Assert.True(loaded.KeyWords(SystemKeywords.Flowcell).IsSystemKeyword)
            Assert.False(loaded.KeyWords("Ligand").IsSystemKeyword)
            ' "stab" averages the points at 2, 3 and 4 s; "base" those at 0, 1 and 2 s.
            Dim stab As ReportPointItem = loaded.ReportPoints("stab")
            ' Points 12, 13 and 14 average 13; base averages 10, 11 and 12 to 11, so the relative
            ' response is 13 - 11 = 2.
            Assert.Equal(13.0, stab.AbsoluteResponse, 6)
            Assert.Equal(2.0, stab.RelativeResponse, 6)
            Assert.True(loaded.ReportPoints("base").IsBaseline)
            Dim cycleEvent As CycleEventItem = reader.CycleEvents("1")(0)
            Assert.Equal(12, cycleEvent.EventId)
            Assert.Equal(2.5, cycleEvent.Time)
            Assert.Equal("settings=1", reader.AppDataStreams("Evaluation").StreamData)
            ' Environment variables are read from the manager, not through the reader.
            Assert.Equal("Manual run", reopened.EnvironmentVariables(EnvironmentVariableKeys.RunType).Value)
            Assert.Equal("first run", reader.ResultFileInformation.Notebook)
            Dim chip As ChipInformation = reader.ResultFileInformation.ChipInformation
            Assert.Equal("10283", chip.ChipId)
            Assert.Equal("Series S CM5", chip.ChipName)
            Assert.Equal("IgG", chip.SpotInformations(2, 1).LigandName)
            Assert.Equal(1234.5, chip.SpotInformations(2, 1).LigandLevel)
        Finally
            reopened.CloseFile()
        End Try
    End Sub

    <Fact>
    Public Sub ChipInformationSavedToChipFileLoadsBack()
        Dim chip As ChipInformation = NewChip()
        Dim fileName As String = Path.Combine(_folder, "chip.ini")
        chip.SaveInstrumentChipFile(fileName)

        Dim loaded As ChipInformation = ChipInformation.LoadInstrumentChipFile(fileName)
        Assert.Equal("10283", loaded.ChipId)
        Assert.Equal("CM5", loaded.InternalChipName)
        Assert.Equal("Series S CM5", loaded.ChipName)
        Assert.Equal("L-7", loaded.ChipLotNumber)
        Assert.Equal("Standard IFC", loaded.ImmobilizedWithIfcDescription)
        Assert.Equal(2, loaded.SpotInformations.Count)
        Dim spot As SpotInformationItem = loaded.SpotInformations(2, 1)
        Assert.Equal("IgG", spot.LigandName)
        Assert.Equal(1234.5, spot.LigandLevel)
        Assert.Equal(New DateTime(2020, 5, 4, 3, 2, 1), spot.ImmobilizationDate)
        ' Compared as OLE Automation dates rounded to 6 decimal places of a day (0.000001 day is
        ' 0.0864 s), so small sub-second differences do not fail the fact.
        Assert.Equal(chip.FirstDockDate.ToOADate(), loaded.FirstDockDate.ToOADate(), 6)
    End Sub

    <Fact>
    Public Sub MissingOrForeignFileIsReportedAsFileIOException()
        Dim data As New DataManager("Test", "1.0")
        Dim missing As FileIOException = Assert.Throws(Of FileIOException)(Sub() data.OpenResultFile(Path.Combine(_folder, "none.blr")))
        Assert.Equal(FileIOExceptionType.FileNotFound, missing.Type)

        Dim foreign As String = Path.Combine(_folder, "notes.blr")
        ' The right extension with text content must still be refused as BadResultFileFormat, so
        ' the extension alone does not decide.
        File.WriteAllText(foreign, "not a result file")
        Dim bad As FileIOException = Assert.Throws(Of FileIOException)(Sub() data.OpenResultFile(foreign))
        Assert.Equal(FileIOExceptionType.BadResultFileFormat, bad.Type)
    End Sub

    <Fact>
    Public Sub SaveIsCancelledWhenAuditTrailChangesAreRefused()
        Dim fileName As String = Path.Combine(_folder, "audited.blr")
        Dim data As New DataManager("Test", "1.0")
        ' Cancel = True refuses the audit-trail changes the save asks about once the trail is
        ' activated.
        AddHandler data.AskForAuditTrailChanges, Sub(sender As Object, e As AskForAuditTrailEventArgs) e.Cancel = True
        data.ActivateAuditTrail()
        data.GetDataModifier().SetNotebook("edited")
        data.SaveResultFileAs(fileName)
        ' A refused save writes no file and leaves the edit unsaved, so the manager stays dirty.
        Assert.False(File.Exists(fileName))
        Assert.True(data.IsDirty)
    End Sub

End Class
