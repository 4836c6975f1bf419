''' <summary>
''' Enumerations for environment counter keys, chip origins, curve reference-subtraction roles, file
''' progress stages and save kinds.
''' </summary>
Public Enum ControlEnvironmentVariableKeys
    DegasserWorkingTime
    DegasserIdleTime
    DegasserErrors
    VacuumUnitWorkingTime
    VacuumUnitIdleTime
    VacuumUnitErrors
    Rack1BarCode
    Rack2BarCode
End Enum

Public Enum ChipOrigin
    NewlyCreated
    UsedInSystem
    FromRecentList
    FromResFile
End Enum

''' <summary>
''' The values are powers of two, so they can be combined as flags.
''' </summary>
Public Enum CurveReferenceSubtractionType
    Undefined = 1
    Active = 2
    Reference = 4
    ReferenceSubtracted = 8
End Enum

Public Enum FileProgressType
    FileOpen
    FileSave
    Finished
End Enum

Public Enum TypeOfSave
    SaveDuringRun
    FinalSaveAfterRun
    Save
End Enum
