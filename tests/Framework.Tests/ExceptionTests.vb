' Checks how SolratoException builds its message from a type id and arguments. It also checks how
' ExceptionMessageManager takes the text, code and measure from an exceptionManagement XML file,
' and how ExceptionManager wraps other exceptions.
Imports System.IO
Imports Solrato.ExceptionManagement
Imports Solrato.ExceptionManagement.ExceptionHandlers

Public Class ExceptionTests

    <Fact>
    Public Sub ArgumentsAppearInTheMessage()
        Dim ex As New SolratoException("FileNotFound", New String() {"run.res"})
        Assert.Equal("FileNotFound", ex.Type)
        ' The id FileNotFound resolves to a text with the argument appended after a colon.
        Assert.Equal("File not found: run.res", ex.Message)
        ' Text that is not a known id is used as a format string, with {0} replaced by the first
        ' argument.
        Assert.Equal("The file run.res is locked", New SolratoException("The file {0} is locked", New String() {"run.res"}).Message)
        Assert.Empty(New SolratoException("NoArguments").Arguments)
        ' The detailed message lists the arguments.
        Assert.Contains("Arguments: run.res", ExceptionManager.Instance.GetDetailedMessage(ex))
    End Sub

    <Fact>
    Public Sub ConfiguredMessageTakesTheArguments()
        Dim file As String = Path.GetTempFileName()
        ' The message text uses {0} for the argument and \n for a line break.
        System.IO.File.WriteAllText(file, "<configuration><exceptionManagement><exception type=""Solrato.ExceptionManagement.SolratoException"">" & _
            "<message id=""FileLocked"" caption=""Files"" code=""12"" measure=""Close the file"">The file {0} is locked.\nTry again.</message>" & _
            "</exception></exceptionManagement></configuration>")
        Try
            Dim ex As New SolratoException("FileLocked", New String() {"run.res"})
            Dim message As ExceptionMessage = ExceptionMessageManager.Instance.GetMessage(Path.GetFileName(file), Path.GetDirectoryName(file), ex.GetType().FullName, ex.Type, ex)
            ' \n becomes CRLF and {0} is filled with the exception's argument.
            Assert.Equal("The file run.res is locked." & vbCrLf & "Try again.", message.Message)
            Assert.Equal("12", message.Code)
            Assert.Equal("Close the file", message.Measure)
            Dim unknown As ExceptionMessage = ExceptionMessageManager.Instance.GetMessage(Path.GetFileName(file), Path.GetDirectoryName(file), ex.GetType().FullName, "DiskFull", ex)
            ' An id missing from the file still gets a default text with the argument.
            Assert.Equal("Disk full: run.res", unknown.Message)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub WrappingKeepsTheOriginalAsInnerException()
        Dim original As New InvalidOperationException("broken")
        Dim wrapped As SolratoException = ExceptionManager.Instance.WrapException(original)
        Assert.Same(original, wrapped.InnerException)
        Assert.Contains("broken", wrapped.Message)
        ' Wrapping a SolratoException returns the same instance instead of nesting it.
        Assert.Same(wrapped, ExceptionManager.Instance.WrapException(wrapped))
    End Sub

End Class
