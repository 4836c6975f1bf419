' Tests a writer and a reader that work on temporary copies of a target file. A writer opened with
' WriteAccess copies the existing file to TempFileName, and BeginTransaction returns a path to
' write to. EndTransaction then either commits that content to the target, or aborts and leaves
' the temp copy and the target at the last committed content. A reader snapshots the file into its
' own temp copy, which Close deletes. ReadShared opens the target with ReadWrite sharing so it can
' read while the writer is open.
Imports System.IO
Imports Solrato.IO

Public Class TransactedFileTests

    <Fact>
    Public Sub CommittedWriteReachesTheFileAndAnAbortedOneDoesNot()
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, "original")
        Dim writer As New TransactedFileWriter(file, TransactedFileWriterModes.WriteAccess)
        Try
            ' The temp copy starts with the target's content.
            Assert.Equal("original", System.IO.File.ReadAllText(writer.TempFileName))

            System.IO.File.WriteAllText(writer.BeginTransaction(), "first")
            Assert.True(writer.TransactionActive)
            ' The target is unchanged until the transaction is committed.
            Assert.Equal("original", ReadShared(file))
            writer.EndTransaction(TransactionEndTypes.CommitTransaction)
            Assert.False(writer.TransactionActive)
            Assert.Equal("first", ReadShared(file))

            System.IO.File.WriteAllText(writer.BeginTransaction(), "second")
            writer.EndTransaction(TransactionEndTypes.AbortTransaction)
            ' After the abort, the temp copy is back at "first", the last committed content.
            Assert.Equal("first", System.IO.File.ReadAllText(writer.TempFileName))
            Assert.Equal("first", ReadShared(file))

            ' A snapshot can be read while the writer holds the file.
            Dim reader As New TransactedFileReader(file)
            Assert.Equal("first", System.IO.File.ReadAllText(reader.TempFileName))
            reader.Close()
            Assert.False(System.IO.File.Exists(reader.TempFileName))
        Finally
            writer.Close()
            System.IO.File.Delete(file)
        End Try
        ' Closing the writer removes its temp copy.
        Assert.False(System.IO.File.Exists(writer.TempFileName))
    End Sub

    <Fact>
    Public Sub WriteAccessNeedsAnExistingFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".res")
        ' WriteAccess needs an existing file, while Create makes one, which the commit then fills.
        Assert.Throws(Of FileNotFoundException)(Function() New TransactedFileWriter(file, TransactedFileWriterModes.WriteAccess))
        Dim writer As New TransactedFileWriter(file, TransactedFileWriterModes.Create)
        Try
            System.IO.File.WriteAllText(writer.BeginTransaction(), "new")
            writer.EndTransaction(TransactionEndTypes.CommitTransaction)
        Finally
            writer.Close()
        End Try
        Assert.Equal("new", System.IO.File.ReadAllText(file))
        System.IO.File.Delete(file)
    End Sub

    Private Shared Function ReadShared(ByVal file As String) As String
        ' ReadWrite sharing lets this read open the file while the writer still has it open.
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return New StreamReader(stream).ReadToEnd()
        End Using
    End Function

End Class
