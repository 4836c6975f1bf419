Imports System.IO
Imports Solrato.S200.PublishedProceduresManagement

''' <summary>Names, comments and file names holding '=' as a published procedure stores and reads them.</summary>
Partial Public Class PublishedProcedureTests

    <Fact>
    Public Sub TextHoldingEqualsSignsReadsBackWhole()
        Dim fileName As String = PublishNewProcedure("Kinetics pH=7", "pH=7.method", "Buffer changed to pH=7")

        Dim reread As New PublishedProcedureItem
        reread.Open(fileName, True)
        Assert.Equal("Kinetics pH=7", reread.Name)
        Assert.Equal("Buffer changed to pH=7", reread.ActiveVersion.Comment)
        Assert.Equal(Path.Combine(_folder, "pH=7.method"), reread.ActiveVersion.RunTemplate.OriginalFileName)
    End Sub

End Class
