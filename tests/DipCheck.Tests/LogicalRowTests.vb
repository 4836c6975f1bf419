Imports DipCheck

''' <summary>
''' Binned reads: logical row n holds detector rows (n-1)*w+1 to n*w.
''' </summary>
Public Class LogicalRowTests

    <Fact>
    Public Sub EachDetectorRowFallsInItsOwnBlock()
        Dim detector As New IMSEDetector()
        Assert.Equal({1, 1, 2, 2, 3, 3}, Enumerable.Range(1, 6).Select(Function(r) detector.GetLogicalRow(r, 2)).ToArray())
    End Sub

End Class
