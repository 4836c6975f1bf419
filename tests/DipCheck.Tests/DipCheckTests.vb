Imports System.IO
Imports DipCheck
Imports SimulatedInstrument

''' <summary>
''' DipCheck's jobs: dips read from the instrument stand-in, and a run's dip file shown. The links
''' deliver their events through the message loop of the thread that made them, so each step pumps
''' messages until its condition holds.
''' </summary>
Public Class DipCheckTests

    Private Shared Sub PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Sub DockChipOnCom7()
        Using chip As New ComLink()
            chip.ComPort = 7
            chip.Spawn = "dock D"
            PumpUntil(Function() Not chip.Busy)
        End Using
        [Global].ComPort = 7
    End Sub

    <Fact>
    Public Sub ReadsTheDipsOfTheIfcRowsAndFindsTheirCentres()
        ' A chip is docked on the instrument on COM7, so its rows show dips.
        DockChipOnCom7()

        Using form As New ReadDipsFromInstrumentForm()
            form.Show()
            PumpUntil(Function() form._readFromInstrumentButton.Enabled AndAlso Not form._spotMapLink.Busy)
            Assert.Equal("Initiating: Finished", form._initiatingPanel.Text)
            form._readFromInstrumentButton.PerformClick()
            PumpUntil(Function() form._dipComboBox.Items.Count = 4 AndAlso Not form._dipLink.Busy)

            Dim curves = form._dipComboBox.Items.Cast(Of XYCurve)().ToList()
            Assert.Equal({"1 Row=1 Raw", "2 Row=2 Raw", "3 Row=3 Raw", "4 Row=4 Raw"}, curves.Select(Function(c) c.Name).ToArray())
            Assert.All(curves, Sub(c) Assert.Equal(64, c.NumberOfPoints))
            ' The dip of diode row r lies at pixel 25 + 2r; its centre of gravity is the dip min.
            Assert.Equal({27, 29, 31, 33}.Select(Function(x) Format(x, "0.0000")).ToArray(), curves.Select(Function(c) CStr(c.Tag)).ToArray())

            ' A second read without "Add dips" replaces the curves; with it, they are added.
            form._addDipsCheckBox.Checked = True
            form._readFromInstrumentButton.PerformClick()
            PumpUntil(Function() form._dipComboBox.Items.Count = 8 AndAlso Not form._dipLink.Busy)
            Assert.Equal("8 Row=4 Raw", CType(form._dipComboBox.Items(7), XYCurve).Name)
        End Using
    End Sub

    <Fact>
    Public Sub DetectorViewReadsTheDetectorAndChartsARowAndAPixel()
        ' As "DipCheck.exe /DETECTOR" starts it, on the instrument on COM7 with a chip docked.
        DockChipOnCom7()

        Using form As New DetectorViewForm()
            form.Show()
            PumpUntil(Function() form._initiatingPanel.Text = "Initiating: Finished" AndAlso Not form._spotMapLink.Busy)
            form._ReadButton.PerformClick()
            PumpUntil(Function() form._rowsPanel.Text = "Rows: 4" AndAlso Not form._dipLink.Busy AndAlso form._ReadButton.Enabled)
            ' Every row is shown, the last too; diode row r has its dip at pixel 25 + 2r.
            For row As Short = 0 To 3
                Dim values = form.detectorViewControl.GetRowData(row).Split(";"c).Select(Function(v) CDbl(v)).ToList()
                Assert.Equal(64, values.Count)
                Assert.Equal(26 + 2 * row, values.IndexOf(values.Min()))
            Next
            ' A click on the detector charts the row (64 pixels) and the pixel (4 rows).
            form.GetType().GetMethod("detectorViewControl_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form.detectorViewControl, New BarClickEventArgs(1, 28)})
            Assert.Contains(64, Enumerable.Range(1, 9).Select(Function(id) BChart5.cCrvGetNoPts(form._rowChart.lChart, id)))
            Assert.Contains(4, Enumerable.Range(1, 9).Select(Function(id) BChart5.cCrvGetNoPts(form._pixelChart.lChart, id)))
        End Using
    End Sub

    <Fact>
    Public Sub ShowsTheDipsOfARunAndFiltersThem()
        ' Started by View Dips, DipCheck gets the run's dip stream as a temporary file and deletes it.
        Dim dipFile As String = Path.Combine(Path.GetTempPath(), "dip" & Guid.NewGuid().ToString("N") & ".tmp")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", "DipCheck", "RunDips.ini"), dipFile)
        Using form As New ViewFromFileForm()
            form.LoadFile(dipFile, "Run 7")
            form.Show()
            Application.DoEvents()
            Assert.Equal("Dips From Run - Run 7", form.Text)
            Assert.False(File.Exists(dipFile))

            ' Two dips, each 4 normalized and 4 raw curves; the first is the first dip's flow cell 1.
            Assert.Equal(16, form._dipComboBox.Items.Count)
            Dim first As XYCurve = CType(form._dipComboBox.Items(0), XYCurve)
            Assert.StartsWith("Norm Fc=1  Time=", first.Name)
            Dim x, y As Double
            Assert.True(first.GetXY(26, x, y))
            Assert.Equal(27.0, x)
            Assert.Equal(200.0, y)

            form._rawDipsCheckBox.Checked = False
            form._flowCellTextBox.Text = "2"
            form._filterApplayButton.PerformClick()
            Dim shown = form._dipComboBox.Items.Cast(Of XYCurve)().Select(Function(c) c.Name).ToList()
            Assert.Equal(2, shown.Count)
            Assert.All(shown, Sub(name) Assert.StartsWith("Norm Fc=2 ", name))
        End Using
    End Sub

End Class
