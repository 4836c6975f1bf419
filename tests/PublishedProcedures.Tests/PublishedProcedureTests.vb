' Tests publishing procedures to .bpp files in a temporary folder, which each test instance
' creates in its constructor and deletes with its contents in Dispose. PublishNewProcedure writes
' RUN_TEMPLATE to a file, loads it as a Template and saves it as the first version of a new
' procedure while holding exclusive write access. The tests reopen that file with or without the
' hash check, alter a stored stream through Bdata2, reload a checked-out file that is not a
' procedure, and add later and cancelling versions to watch the statuses and the active version
' change.
Imports System.IO
Imports Solrato.S200.PublishedProceduresManagement

Partial Public Class PublishedProcedureTests
    Implements IDisposable

    ''' <summary>
    ''' HtmlPreview is stored XML-escaped, and the reread preview is compared with the unescaped
    ''' text.
    ''' </summary>
    Private Const RUN_TEMPLATE As String = "<xmlBagCollection><Properties><AllowPublish>True</AllowPublish>" & _
        "<TypeName>Kinetics</TypeName><HtmlPreview>&lt;p&gt;Kinetics&lt;/p&gt;</HtmlPreview></Properties></xmlBagCollection>"

    ''' <summary>
    ''' A GUID in the name gives each test instance its own folder, so tests never share files.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "PublishedProceduresTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes every .bpp and template file the test wrote.
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>Publishes a run template as a new procedure, the way the New Procedure dialog saves it.</summary>
    Private Function PublishNewProcedure(ByVal name As String, Optional ByVal templateName As String = "kinetics.method", Optional ByVal comment As String = "Original version") As String
        Dim templateFile As String = Path.Combine(_folder, templateName)
        File.WriteAllText(templateFile, RUN_TEMPLATE)
        Dim template As New Template
        template.LoadFromFile(templateFile)

        Dim procedure As New PublishedProcedureItem
        procedure.SetName(name)
        ' On a procedure with no versions yet, the next number is 1, which the reread checks as
        ' Version "1".
        Dim version As New PublishedProcedureVersionItem(procedure.GetNextProcedureVersionNumber, PublishedProcedureVersionType.Publish, Now.Date, comment)
        version.SetPublishedBy("tester")
        version.SetPublishedDate(Now.Date)
        version.SetRunTemplate(template)
        procedure.PublishedProcedureVersions.Add(version)
        Dim fileName As String = Path.Combine(_folder, name & ".bpp")
        ' Exclusive write access is taken before Save and released after it.
        procedure.GetExclusiveWriteAccess(fileName)
        Assert.Equal(0, procedure.Save(fileName))
        procedure.ReleaseWriteAccess()
        Return fileName
    End Function

    <Fact>
    Public Sub PublishedTemplateReadsBackWithItsHashVerified()
        Dim fileName As String = PublishNewProcedure("Kinetics")

        Dim procedure As New PublishedProcedureItem
        procedure.Open(fileName, True)
        Assert.Equal("Kinetics", procedure.Name)
        Assert.Equal(1, procedure.PublishedProcedureVersions.Count)
        Dim active As PublishedProcedureVersionItem = procedure.ActiveVersion
        Assert.Equal("1", active.Version)
        Assert.Equal(PublishedProcedureVersionType.Publish, active.Type)
        Assert.Equal("tester", active.PublishedBy)
        ' The template text is compared whole, so the stored run template must read back
        ' unchanged.
        Assert.Equal(RUN_TEMPLATE, active.RunTemplate.Template)
        Assert.True(active.RunTemplate.AllowPublish)
        Assert.Equal("<p>Kinetics</p>", active.RunTemplate.HTMLPreview)
        Assert.False(active.EvaluationTemplate.IsAvailable)
        Assert.True(New RunProcedureItem(procedure, active).VerifyThatSelectedVersionIsActive())
    End Sub

    <Fact>
    Public Sub TamperedStreamIsRefusedWhereTheHashIsChecked()
        Dim fileName As String = PublishNewProcedure("Kinetics")
        ' Change the stored run template but keep the hash line that was written with it.
        Dim storage As Integer = Bdata2.dStgFileOpen(fileName, 0, 0)
        Dim version As Integer = Bdata2.dStgOpen(storage, "Procedure1", 0)
        Dim size As Integer
        Bdata2.dStmGetSize(version, "Run-template", size)
        ' Space(size) gives a string as long as the stream, to receive the loaded text.
        Dim text As String = Space(size)
        Bdata2.dStmLoad(version, "Run-template", text, text.Length, size)
        ' Both words are eight characters long, so the edited text keeps the stream's length.
        text = text.Replace("Kinetics", "Kinetic5")
        Bdata2.dStmSave(version, "Run-template", text, text.Length)
        Bdata2.dStgClose(version)
        Assert.Equal(0, Bdata2.dStgFileSave(storage, 0, ""))
        Bdata2.dStgFileClose(storage)

        ' Opening with True checks the hash and must throw with type HashKeyDoNoMatch.
        Dim refused As PublishedProcedureManagementException = Assert.Throws(Of PublishedProcedureManagementException)(Sub() Call New PublishedProcedureItem().Open(fileName, True))
        Assert.Equal(PublishedProcedureManagementExceptionType.HashKeyDoNoMatch, refused.Type)
        ' The folder listing reads without the check; running the version checks again and fails.
        Dim listed As New PublishedProcedureItem
        ' Opening with False skips the check, so the altered text is read. Verifying the version
        ' for a run still fails.
        listed.Open(fileName, False)
        Assert.Contains("Kinetic5", listed.ActiveVersion.RunTemplate.Template)
        Assert.False(New RunProcedureItem(listed, listed.ActiveVersion).VerifyThatSelectedVersionIsActive())
    End Sub

    <Fact>
    Public Sub FailedOpenWithTheFileCheckedOutGivesUpTheWriter()
        Dim fileName As String = Path.Combine(_folder, "Notes.bpp")
        ' Plain text in a .bpp file is not a procedure, so ReloadFile throws. The test then
        ' requires that the exclusive access taken just before has been given up.
        File.WriteAllText(fileName, "not a published procedure")
        Dim procedure As New PublishedProcedureItem
        procedure.GetExclusiveWriteAccess(fileName)
        Assert.Throws(Of PublishedProcedureManagementException)(Sub() procedure.ReloadFile(True))
        Assert.False(procedure.HasExclusiveAccess)
    End Sub

    <Fact>
    Public Sub LaterVersionWaitsForItsDateAndCancelEndsTheActiveOne()
        Dim procedure As New PublishedProcedureItem
        procedure.Open(PublishNewProcedure("Kinetics"), False)
        Dim versions As PublishedProcedureVersionItemCollection = procedure.PublishedProcedureVersions

        ' Version 2, dated three days ahead, is approved but not yet active. Version 1 stays
        ' active, and the next number becomes 3.
        versions.Add(New PublishedProcedureVersionItem(procedure.GetNextProcedureVersionNumber, PublishedProcedureVersionType.Publish, Now.Date.AddDays(3), "Next"))
        Assert.Equal(PublishedProcedureVersionStatus.Approved, versions(1).Status)
        Assert.Equal("1", procedure.ActiveVersion.Version)
        Assert.Equal(3, procedure.GetNextProcedureVersionNumber)

        ' A Cancel version dated today makes version 1 inactive and version 2 canceled. This
        ' leaves no active version and makes the new item the last cancelled version.
        versions.Add(New PublishedProcedureVersionItem(0, PublishedProcedureVersionType.Cancel, Now.Date, "Withdrawn"))
        Assert.Equal(PublishedProcedureVersionStatus.Inactive, versions(0).Status)
        Assert.Equal(PublishedProcedureVersionStatus.Canceled, versions(1).Status)
        Assert.Null(procedure.ActiveVersion)
        Assert.Same(versions(2), procedure.GetLastCancelledVersion)
    End Sub

End Class
