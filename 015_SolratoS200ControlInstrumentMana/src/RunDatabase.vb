''' <summary>
''' Ids of the run events that the instrument manager adds to the result file itself.
''' </summary>
Friend Class RunDatabase
    Friend Enum EventId
        ''' <summary>An instrument (OS-9) error; parameter "e" is the exit code (as RunDataLink logs it).</summary>
        OS9ERROR = 22
    End Enum
End Class
