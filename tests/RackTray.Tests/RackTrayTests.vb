' Loads shipped rack files into racks and a tray and checks that faulty rack files fail with the
' expected error type. It also checks how FormatVialName normalises position names. SystemFile
' resolves names in the System folder beside the test assembly.
Imports System.IO
Imports Solrato.Windows.Forms.RackTray
Imports Tray = Solrato.Windows.Forms.RackTray.RackTray

Public Class RackTrayTests

    Private Shared Function SystemFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System", name)
    End Function

    <Fact>
    Public Sub ShippedRackFilesLoadIntoATrayWithTheirVials()
        Dim sample As New Rack(SystemFile("Microplate96.rack"))
        Dim reagent As New Rack(SystemFile("Reagent.rack"))
        Assert.Equal(RackType.Sample, sample.RackType)
        ' The microplate rack has 96 vials.
        Assert.Equal(96, sample.Vials.Count)
        Assert.True(sample.IsVialPresent("H12"))
        Assert.Equal(10, reagent.Vials.Count)

        Using tray As New Tray()
            tray.RackTrayType = RackTrayTypes.NoReagentStation
            tray.SetRacks(sample, reagent)
            Assert.Same(sample, tray.RackR1)
            Assert.Same(reagent, tray.RackR2)
            ' 106 is the 96 sample vials plus the reagent rack's 10.
            Assert.Equal(106, tray.Vials.Count)
            Assert.Throws(Of RackTrayException)(Sub() tray.GetVialWithTag(CObj("no such tag")))
        End Using
    End Sub

    <Fact>
    Public Sub RackFileErrorsAreReportedByType()
        Dim file = Path.GetTempFileName()
        Try
            ' The syntax check refuses this vial range line's number of parameters.
            IO.File.WriteAllText(file, "[RACK]" & vbLf & "TYPE=SAMPLE" & vbLf & "[POS]" & vbLf & "R A1 H12 0 0 0 900" & vbLf)
            Dim ex = Assert.Throws(Of RackTrayException)(Sub() Call New Rack().LoadAndCheckSyntax(file))
            ' The specific error arrives wrapped, so the loop walks down to the innermost
            ' exception.
            Dim innermost As Exception = ex
            Do While innermost.InnerException IsNot Nothing
                innermost = innermost.InnerException
            Loop
            Assert.Equal(RackTrayExceptionType.InvalidNoParametersInRackFileVialRange, CType(innermost, RackTrayException).Type)
            ' An unknown rack type makes plain Load fail with a read failure at the top level.
            IO.File.WriteAllText(file, "[RACK]" & vbLf & "TYPE=PLATE" & vbLf)
            ex = Assert.Throws(Of RackTrayException)(Sub() Call New Rack().Load(file))
            Assert.Equal(RackTrayExceptionType.ReadRackFileFailure, ex.Type)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub FormatVialNameNormalisesPositionNames()
        ' True puts a space between rack and well. For example, "s12" becomes "S 12", "r2 h1" with
        ' False becomes "R2H1", and "H 2" gets rack 1 to become "R1 H2".
        Assert.Equal("S 12", Tray.FormatVialName("s12", True))
        Assert.Equal("R2H1", Tray.FormatVialName("r2 h1", False))
        Assert.Equal("R1 H2", Tray.FormatVialName("H 2", True))
    End Sub

End Class
