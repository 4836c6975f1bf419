' Loads rack definition files and checks two things: how vial display names are built from the
' file, and that a failed reload leaves a tray's rack unchanged.
Imports System.IO
Imports Solrato.Windows.Forms.RackTray
Imports Tray = Solrato.Windows.Forms.RackTray.RackTray

Public Class RackFileLoadingTests

    Private Shared Function SystemFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System", name)
    End Function

    <Fact>
    Public Sub AnEmptyRemoveTextLeavesTheVialNamesAsTheyAre()
        Dim file = Path.GetTempFileName()
        Try
            ' The file has an empty REMOVE entry, INCLUDERACKID=N and a display name for vial 1
            ' only.
            IO.File.WriteAllText(file, String.Join(vbLf,
                "[RACK]", "NAME=Reagent Rack 2", "TYPE=REAGENT", "ID=2",
                "[POS]", "R 1 3 -600 0 0 1200 0 C1000",
                "[WELLS]", "C1000=50,1500",
                "[VIALDISPLAYNAMES]", "REMOVE=", "INCLUDERACKID=N", "1=Buffer", ""))
            Dim rack As New Rack(file)
            ' Vial 1 takes its listed name. Vial 2 has no entry and keeps its plain position name
            ' "2", so the empty REMOVE strips nothing from it.
            Assert.Equal("Buffer", rack.GetVial("1").DisplayName)
            Assert.Equal("2", rack.GetVial("2").DisplayName)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ARackFileOfAnotherTypeLeavesTheRackInTheTrayAsItWas()
        Dim sample As New Rack(SystemFile("Microplate96.rack"))
        Using tray As New Tray()
            tray.RackTrayType = RackTrayTypes.NoReagentStation
            tray.SetRacks(sample, New Rack(SystemFile("Reagent.rack")))
            ' RackR1 holds the 96-well plate, and a reagent rack file loaded into it is refused
            ' with a type mismatch.
            Dim ex = Assert.Throws(Of RackTrayException)(Sub() tray.RackR1.Load(SystemFile("Reagent.rack")))
            Assert.Equal(RackTrayExceptionType.RackTypeMismatch, ex.Type)
            ' After the refusal the plate's 96 vials, up to the last well H12, are still in place.
            Assert.Equal(96, tray.RackR1.Vials.Count)
            Assert.True(tray.RackR1.IsVialPresent("H12"))
        End Using
    End Sub

End Class
