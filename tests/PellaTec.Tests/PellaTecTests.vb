' Exercises the import grid program from start to finish. Each fact opens the grid on a temporary
' copy of the shipped sample import file and edits vial positions in the flat DataSet bound to the
' grid. The first fact checks what sending writes back: the import XML, a .sampledata file beside
' it, and a later position list. The second checks which exception position validation raises.
' ProgramSettings.ArgumentFilePath is process-wide state that OpenSampleFile sets, and each fact
' deletes the file behind it when it ends.
Imports System.IO
Imports System.Xml
Imports PellaTec
Imports Solrato.Data.DataModel

Public Class PellaTecTests

    ''' <summary>
    ''' Copies the shipped sample import file to a temp file, points the program at it and opens the
    ''' grid on it, as a start with that file argument does, for a user with no saved sample files.
    ''' </summary>
    Private Shared Function OpenSampleFile() As GridMainForm
        ' Settings live for the whole test process, so clearing the saved names keeps one fact's
        ' files from changing what the next one loads.
        PellaTec.My.MySettings.Default.FileNames = Nothing
        ' A GUID name keeps repeated runs from colliding, and working on a copy leaves the shipped
        ' sample untouched when sending overwrites it.
        Dim argumentFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "PellaTec", "SampleImport.xml"), argumentFile)
        ProgramSettings.ArgumentFilePath = argumentFile
        ' True means the argument was an XML import and the grid should open; the position-list
        ' start in the first fact expects False instead.
        Assert.True(MainFormView.OnProgramInitialize())
        Dim form As New GridMainForm()
        form.Show()
        ' Pumping messages lets the form finish loading so the grid's data source is bound before
        ' the form is handed back.
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Row indexes follow the sample file: rows 0 and 1 are Sample steps and row 2 is a
    ''' Regeneration step. Column names join the step name, its number and the field, as in "Sample
    ''' 1Position".
    ''' </summary>
    Private Shared Sub SetPositions(ByVal flat As DataSet, ByVal sample1 As String, ByVal sample2 As String, ByVal reagent As String)
        With flat.Tables(0)
            .Rows(0)("Sample 1Position") = sample1
            .Rows(1)("Sample 1Position") = sample2
            .Rows(2)("Regeneration 1Position") = reagent
        End With
    End Sub

    <Fact>
    Public Sub ImportsSampleFileWritesItBackAndImportsPositions()
        Dim argumentFile As String = Nothing
        Dim positionFile As String = Path.GetTempFileName()
        Try
            Using form As GridMainForm = OpenSampleFile()
                argumentFile = ProgramSettings.ArgumentFilePath
                ' Edits to this DataSet are what sending reads, so positions are set here without
                ' going through the grid's cells.
                Dim flat As DataSet = CType(form._dataGridView.DataSource, DataSet)
                Assert.Equal("Serum B", flat.Tables(0).Rows(1)("Sample 1Sample solution"))
                Assert.Equal("Glycine", flat.Tables(0).Rows(2)("Regeneration 1Regeneration solution"))
                ' The three forms are a bare well, a zero-padded well and a lowercase rack prefix.
                ' The saved data below expects them normalised to R1 A1, R1 B2 and R2 A1, with
                ' rack 1 taken when none is given.
                SetPositions(flat, "a1", "B02", "r2 a1")
                ' Sending hides the form, and everything after the Using block reads only what
                ' reached the disk.
                form._sendButton.PerformClick()
                Assert.False(form.Visible)
            End Using

            Dim written As New XmlDocument()
            written.Load(argumentFile)
            ' row='2' is the second sample row, whose three values in document order are Serum B,
            ' 4 and 0.75.
            Dim values As XmlNodeList = written.SelectNodes("/MethodBuilderImport/AssaySteps/AssayStep[@name='Sample']/DataTable[@row='2']/Data/@val")
            Assert.Equal({"Serum B", "4", "0.75"}, values.Cast(Of XmlNode).Select(Function(n) n.Value).ToArray())

            Dim saved As New sampleData
            saved.ReadXml(argumentFile & ".sampledata")
            Assert.Equal({"R1 A1", "R1 B2", "R2 A1"}, saved.Command.Select(Function(c) c.Position).ToArray())
            Assert.Contains(saved.GeneralSettings, Function(s) s.Setting = "Rack1" AndAlso s.Value = "96 Well Microplate")

            ' A later start with a position list (not XML) fills in the positions last saved.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "PellaTec", "Positions.txt"), positionFile, True)
            ProgramSettings.ArgumentFilePath = positionFile
            Assert.False(MainFormView.OnProgramInitialize())
            Dim lines As String() = File.ReadAllLines(positionFile)
            Assert.Equal("Rack1=96 Well Microplate", lines(0))
            Assert.StartsWith("Position" & vbTab, lines(2))
            Assert.Equal({"R1 A1", "R1 B2", "R2 A1"}, lines.Skip(3).Select(Function(l) l.Split(ControlChars.Tab)(0)).ToArray())
            Assert.Equal("R1 B2" & vbTab & "Sample" & vbTab & "Serum B" & vbTab & "4" & vbTab & "0.75", lines(4).TrimEnd(ControlChars.Cr))
        Finally
            ' This runs even when an assert fails; argumentFile stays Nothing if opening failed
            ' before the path was read.
            File.Delete(positionFile)
            If argumentFile IsNot Nothing Then
                File.Delete(argumentFile)
                File.Delete(argumentFile & ".sampledata")
            End If
        End Try
    End Sub

    <Fact>
    Public Sub PositionsAreCheckedAgainstTheirRack()
        Using form As GridMainForm = OpenSampleFile()
            Dim flat As DataSet = CType(form._dataGridView.DataSource, DataSet)
            ' check applies the three positions and then runs the flat and typed validations in
            ' that order. The flat check must pass in every case here, and only the typed check's
            ' exception is recorded, or Nothing.
            Dim check = Function(sample1 As String, sample2 As String, reagent As String) As Exception
                            SetPositions(flat, sample1, sample2, reagent)
                            SampleDataHandler.ValidateFlatDataSet(flat)
                            Dim typed As sampleData = SampleDataHandler.TransformFromDataSet(flat)
                            Return Record.Exception(Sub() SampleDataHandler.ValidateHierarchicalDataSet(typed, flat))
                        End Function
            ' 96 well microplate: columns A-H, rows 1-12; reagent rack 2: columns A-G, rows 1-6 but 1-3 in A, D and G.
            Assert.Null(check("H12", "R1 A01", "R2 B6"))
            Assert.IsType(Of PositionOutOfRangeException)(check("I1", "A2", "R2 A1"))
            ' Row 13 lies beyond the microplate's 12 rows.
            Assert.IsType(Of PositionOutOfRangeException)(check("A13", "A2", "R2 A1"))
            ' Column D of rack 2 only has rows 1-3, so D4 is out of range.
            Assert.IsType(Of PositionOutOfRangeException)(check("A1", "A2", "R2 D4"))
            ' A trailing letter makes the text no position at all, which is a different error from
            ' out of range.
            Assert.IsType(Of PositionNotValidException)(check("A1x", "A2", "R2 A1"))
            ' The tray has no rack 3.
            Assert.IsType(Of RackNotValidException)(check("R3 A1", "A2", "R2 A1"))
            ' A1 and R1 A01 name the same well once rack 1 is assumed and the leading zero
            ' dropped.
            Assert.IsType(Of PositionAlreadyUsedException)(check("A1", "R1 A01", "R2 A1"))
            form.Close()
        End Using
        ' The form is closed and disposed by now, so the temp copy OpenSampleFile made can be
        ' removed.
        File.Delete(ProgramSettings.ArgumentFilePath)
    End Sub

End Class
