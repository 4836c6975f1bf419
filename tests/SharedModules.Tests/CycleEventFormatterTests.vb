' Checks that external inject events get the inject id suffix once the shared service mode level
' is raised to 4.
Imports Solrato.S200.SharedModules

Public Class CycleEventFormatterTests

    <Fact>
    Public Sub CycleEventFormatter_ExternalInjectEventsShowTheInjectIdInServiceMode()
        CycleEventFormatter.Settings.ServiceModeLevel = 4
        Try
            Assert.Equal("External inject start. (inject id 7)", CycleEventFormatter.FormatEvent(62, "i7"))
            Assert.Equal("External inject stop. (inject id 8)", CycleEventFormatter.FormatEvent(63, "xR1A1;i8"))
        Finally
            ' The level is shared by all formatter tests, so it is put back to 0 even when an
            ' assertion fails.
            CycleEventFormatter.Settings.ServiceModeLevel = 0
        End Try
    End Sub

End Class
