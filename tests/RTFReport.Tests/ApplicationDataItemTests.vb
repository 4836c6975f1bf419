Imports Solrato.Text.RTFReportGenerator

Public Class ApplicationDataItemTests

    ''' <summary>In a typed ini stream the first section drops its type letters as the later ones do.</summary>
    <Fact>
    Public Sub EveryTypedIniSectionDropsItsTypeLetters()
        Dim item As New ApplicationDataItem(0, "Settings")
        item.RawData = "[first]" & vbCrLf & "name=SChip" & vbCrLf & "[second]" & vbCrLf & "name=SRack" & vbCrLf

        Assert.Equal("Chip", item.Data.GetResultItem("first\name").Value.GetString())
        Assert.Equal("Rack", item.Data.GetResultItem("second\name").Value.GetString())
    End Sub

End Class
