Imports System.IO
Imports DipCheck

''' <summary>
''' A dump file (.dmp) opened in View From File: each line "row,time=v1;v2;...;" is one curve.
''' </summary>
Public Class ViewDumpFileTests

    <Fact>
    Public Sub ShowsEveryCurveOfADumpFile()
        Dim dumpFile As String = Path.Combine(Path.GetTempPath(), "dips" & Guid.NewGuid().ToString("N") & ".dmp")
        File.WriteAllText(dumpFile, "12,-3=4;5;6;" & vbLf & "13,-3=7;8;9;" & vbLf)
        Try
            Using form As New ViewFromFileForm()
                form.LoadFile(dumpFile)
                Dim curves = form._dipComboBox.Items.Cast(Of XYCurve)().ToList()
                Assert.Equal({"1 Row=12 Time=-3", "2 Row=13 Time=-3"}, curves.Select(Function(c) c.Name).ToArray())
                Assert.All(curves, Sub(c) Assert.Equal(3, c.NumberOfPoints))
            End Using
        Finally
            File.Delete(dumpFile)
        End Try
    End Sub

End Class
