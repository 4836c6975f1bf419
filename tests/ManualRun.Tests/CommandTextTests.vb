Imports Solrato.S200.Control.ManualRun

''' <summary>
''' Command lines typed in the control panel with leading spaces, e.g. an indented line pasted from a script:
''' each is read as its command, as without the spaces.
''' </summary>
Public Class CommandTextTests

    <Theory>
    <InlineData("  Flowpath 1,2", "Flowpath 1,2")>
    <InlineData("  Wait 30", "Wait 30")>
    <InlineData("  New Cycle 30 1,2", "New Cycle 30 1,2")>
    <InlineData("  Pause", "Pause")>
    Public Sub AnIndentedCommandLineIsReadAsItsCommand(ByVal line As String, ByVal commandText As String)
        Dim placeholders() As CommandBase = {NewCycleCommand.CreatePlaceholderObject(), FlowpathCommand.CreatePlaceholderObject(), _
            FlowCommand.CreatePlaceholderObject(), WaitCommand.CreatePlaceholderObject(), New PauseCommand()}
        Dim command As CommandBase = Nothing
        Dim message As String = Nothing
        Dim parser As CommandBase = placeholders.FirstOrDefault(Function(placeholder) placeholder.TryParseCommandText(line, command, message))
        Assert.True(parser IsNot Nothing, "not read: " & line)
        Assert.True(command IsNot Nothing, message)
        Assert.Equal(commandText, command.CommandText)
    End Sub
End Class
