Imports System.IO
Imports Solrato.S200.PublishedProceduresManagement

''' <summary>Names, comments and file names holding '=' as a published procedure stores and reads them.</summary>
Public Class SavedTextTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "PublishedProceduresTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub TextHoldingEqualsSignsReadsBackWhole()
        Dim templateFile As String = Path.Combine(_folder, "pH=7.method")
        File.WriteAllText(templateFile, "<xmlBagCollection><Properties><AllowPublish>True</AllowPublish><TypeName>Kinetics</TypeName></Properties></xmlBagCollection>")
        Dim template As New Template
        template.LoadFromFile(templateFile)

        Dim procedure As New PublishedProcedureItem
        procedure.SetName("Kinetics pH=7")
        Dim version As New PublishedProcedureVersionItem(1, PublishedProcedureVersionType.Publish, Now.Date, "Buffer changed to pH=7")
        version.SetPublishedBy("tester")
        version.SetPublishedDate(Now.Date)
        version.SetRunTemplate(template)
        procedure.PublishedProcedureVersions.Add(version)
        Dim fileName As String = Path.Combine(_folder, "Kinetics pH=7.bpp")
        procedure.GetExclusiveWriteAccess(fileName)
        Assert.Equal(0, procedure.Save(fileName))
        procedure.ReleaseWriteAccess()

        Dim reread As New PublishedProcedureItem
        reread.Open(fileName, True)
        Assert.Equal("Kinetics pH=7", reread.Name)
        Assert.Equal("Buffer changed to pH=7", reread.ActiveVersion.Comment)
        Assert.Equal(templateFile, reread.ActiveVersion.RunTemplate.OriginalFileName)
    End Sub

End Class
