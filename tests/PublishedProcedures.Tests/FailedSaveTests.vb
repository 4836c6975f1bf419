' Checks that a version added and then removed after a failed save leaves the other versions as
' they were. The retry then gets the same next number and saves, and a reread confirms the
' statuses.
Imports System.IO
Imports Solrato.S200.PublishedProceduresManagement

''' <summary>A new version whose save fails, as the New Version dialog takes it out again for a retry.</summary>
Partial Public Class PublishedProcedureTests

    <Fact>
    Public Sub RetryAfterAFailedSaveKeepsTheOtherVersionsAsTheyWere()
        Dim procedure As New PublishedProcedureItem
        procedure.SetName("Kinetics")
        Dim versions As PublishedProcedureVersionItemCollection = procedure.PublishedProcedureVersions
        ' Version 1 is effective today and version 2 ten days later.
        versions.Add(New PublishedProcedureVersionItem(1, PublishedProcedureVersionType.Publish, Now.Date, "Original version"))
        versions.Add(New PublishedProcedureVersionItem(2, PublishedProcedureVersionType.Publish, Now.Date.AddDays(10), "Next"))
        For Each version As PublishedProcedureVersionItem In versions
            version.SetPublishedBy("tester")
        Next

        ' Effective before version 2, which it cancels; the folder is gone, so the save fails.
        Dim failed As New PublishedProcedureVersionItem(3, PublishedProcedureVersionType.Publish, Now.Date.AddDays(5), "Sooner")
        failed.SetPublishedBy("tester")
        versions.Add(failed)
        ' Version 3 is effective on day 5, before version 2 on day 10. Adding it cancels version 2
        ' at once, before any save.
        Assert.Equal(PublishedProcedureVersionStatus.Canceled, versions(1).Status)
        ' The path names a subfolder of _folder that is never created, so Save must throw.
        Assert.ThrowsAny(Of Exception)(Function() procedure.Save(Path.Combine(_folder, "gone", "Kinetics.bpp")))
        ' Removing the failed version has to bring version 2 back to Approved, and it makes number
        ' 3 free again for the retry.
        versions.Remove(failed)

        ' The retry is effective after version 2, which stays approved.
        Dim retry As New PublishedProcedureVersionItem(procedure.GetNextProcedureVersionNumber, PublishedProcedureVersionType.Publish, Now.Date.AddDays(12), "Later")
        retry.SetPublishedBy("tester")
        versions.Add(retry)
        Dim fileName As String = Path.Combine(_folder, "Kinetics.bpp")
        ' A return value of 0 is the success the test requires. Write access is released
        ' afterwards, as PublishNewProcedure also does.
        Assert.Equal(0, procedure.Save(fileName))
        procedure.ReleaseWriteAccess()

        Dim reread As New PublishedProcedureItem
        reread.Open(fileName, True)
        Assert.Equal(3, reread.PublishedProcedureVersions.Count)
        Assert.Equal("1", reread.ActiveVersion.Version)
        Assert.Equal(PublishedProcedureVersionStatus.Approved, reread.PublishedProcedureVersions(1).Status)
        Assert.Equal("3", reread.PublishedProcedureVersions(2).Version)
        Assert.Equal(PublishedProcedureVersionStatus.Approved, reread.PublishedProcedureVersions(2).Status)
    End Sub

End Class
