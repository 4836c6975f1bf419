''' <summary>
''' Twelve status message identifiers, numbered implicitly from 0 (Undocked) to 11
''' (CurrentChipIsUnknown).
''' </summary>
Public Enum MainStatusMessages
    Undocked
    TestingMethodBeforeRun
    RunMethod
    Aborting
    StartingStandby
    RunningStandbyRemainingDays
    RunningStandbyRemainingHours
    RunningStandbyRemainingMinutes
    EndingStandby
    Run
    CurrentChip
    CurrentChipIsUnknown
End Enum
