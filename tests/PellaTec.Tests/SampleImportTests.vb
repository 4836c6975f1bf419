Imports System.IO
Imports System.Xml
Imports PellaTec

Partial Public Class PellaTecTests

    ''' <summary>
    ''' A method of eleven assay steps is written back with its steps in their own order, so that
    ''' the main program, which numbers the steps by position, reads each step's samples back
    ''' under its own step.
    ''' </summary>
    <Fact>
    Public Sub AMethodOfElevenAssayStepsIsWrittenBackInStepOrder()
        Dim names As String() = Enumerable.Range(1, 11).Select(Function(n) "Step " & n).ToArray()
        Dim document As New XmlDocument()
        document.XmlResolver = Nothing
        document.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "PellaTec", "SampleImport.xml"))
        Dim steps As XmlNode = document.SelectSingleNode("/MethodBuilderImport/AssaySteps")
        steps.RemoveAll()
        For n As Integer = 1 To names.Length
            Dim assayStep As XmlElement = document.CreateElement("AssayStep")
            assayStep.SetAttribute("name", names(n - 1))
            assayStep.InnerXml = "<DataTable row=""1""><Data cmd=""Sample " & n & """ grp="""" fld=""Sample solution"" val=""Serum " & n & """ /></DataTable>"
            steps.AppendChild(assayStep)
        Next
        Dim argumentFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        document.Save(argumentFile)
        Try
            ProgramSettings.ArgumentFilePath = argumentFile
            Assert.True(MainFormView.OnProgramInitialize())
            Assert.True(SampleDataHandler.ReadSampleInformation())

            Assert.True(SampleDataHandler.WriteSampleInformationToXML())

            Dim written As New XmlDocument()
            written.XmlResolver = Nothing
            written.Load(argumentFile)
            Assert.Equal(names, written.SelectNodes("/MethodBuilderImport/AssaySteps/AssayStep/@name").Cast(Of XmlNode).Select(Function(a) a.Value).ToArray())
            Assert.Equal("Serum 10", written.SelectSingleNode("/MethodBuilderImport/AssaySteps/AssayStep[10]/DataTable/Data/@val").Value)
        Finally
            ' The next file is read as by a new start of the program.
            ProgramSettings.AssaySteps = New ObjectModel.Collection(Of AssayStep)
            ProgramSettings.SampleInformation = Nothing
            File.Delete(argumentFile)
        End Try
    End Sub

    ''' <summary>
    ''' One cell copied from a spreadsheet, whose text ends with a line break, is pasted into one
    ''' cell only.
    ''' </summary>
    <Fact>
    Public Sub ACellCopiedFromASpreadsheetIsPastedIntoOneCell()
        Using form As GridMainForm = OpenSampleFile()
            Dim grid As DataGridView = form._dataGridView
            Dim column As DataGridViewColumn = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.DataPropertyName = "Sample 1Sample solution")
            grid.CurrentCell = grid(column.Index, 0)
            Clipboard.SetText("Serum C" & ControlChars.CrLf)

            form.PasteToolStripMenuItem.PerformClick()

            Dim flat As DataSet = CType(grid.DataSource, DataSet)
            Assert.Equal("Serum C", flat.Tables(0).Rows(0)("Sample 1Sample solution"))
            Assert.Equal("Serum B", flat.Tables(0).Rows(1)("Sample 1Sample solution"))
            form.Close()
        End Using
        File.Delete(ProgramSettings.ArgumentFilePath)
    End Sub

End Class
