' Covers IniFile reading and writing: typed setters and getters with defaults, section and key
' names that ignore case, and whole-section reads. It also shows that an instance made with True
' sees later writes by another instance, while one made with False does not.
Imports System.IO
Imports Solrato.IO

Public Class IniFileTests

    <Fact>
    Public Sub ValuesWrittenAreReadBack()
        Dim file As String = Path.GetTempFileName()
        Try
            Dim writer As New IniFile(file, True)
            writer.SetString("Hardware", "Name", "S200")
            writer.SetInteger("Hardware", "Id", 42)
            writer.SetBoolean("State", "Recovery", True)
            writer.SetDouble("State", "Level", 1.5)
            ' The lower-case key replaces the earlier Name entry instead of adding a second one.
            writer.SetString("Hardware", "name", "S201")

            Dim reader As New IniFile(file, False)
            ' The section name matches regardless of case.
            Assert.Equal("S201", reader.GetString("HARDWARE", "Name"))
            Assert.Equal(42, reader.GetInteger("Hardware", "Id", 0))
            Assert.True(reader.GetBoolean("State", "Recovery", False))
            Assert.Equal(1.5, reader.GetDouble("State", "Level", 0))
            Assert.Equal("fallback", reader.GetString("Hardware", "Missing", "fallback"))
            Assert.Equal(7, reader.GetInteger("Missing", "Id", 7))
            ' A section reads as key=value lines ending in LF, in write order, with the key's
            ' first spelling kept.
            Assert.Equal("Name=S201" & vbLf & "Id=42" & vbLf, reader.GetSection("Hardware"))
            Assert.Null(reader.GetSection("Missing"))
            Assert.True(IniFile.IsIniFile(file))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ReadEveryCallSeesLaterChanges()
        Dim file As String = Path.GetTempFileName()
        Try
            Dim direct As New IniFile(file, True)
            Dim cached As New IniFile(file, False)
            ' A third instance does the write, so neither instance under test made the change
            ' itself.
            Call New IniFile(file, False).SetInteger("Index", "Count", 2)
            Assert.Equal(2, direct.GetInteger("Index", "Count", 0))
            ' The instance made with False still returns the default, not the value 2 written
            ' after it was created.
            Assert.Equal(0, cached.GetInteger("Index", "Count", 0))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

End Class
