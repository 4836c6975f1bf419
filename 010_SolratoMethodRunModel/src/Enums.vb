''' <summary>
''' Enumerations with explicit integer values used across the method and run model. They cover
''' exception categories, the owner, scope, type and variability of dynamic data, field visibility,
''' block movement, report point handling, solution kinds and the verification mode. RunSettings
''' builds each of its field descriptors from DynamicDataOwnerType.Method,
''' DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic and
''' SolutionType.NotASolution. Because every member has an explicit value, reordering members leaves
''' their numbers unchanged.
''' </summary>
Public Enum CollectionExceptionType As Integer
    insertFailed = 0
    moveFailed = 1
    removeFailed = 2
End Enum

Public Enum DynamicDataOwnerType As Integer
    Method = 0
    Block = 1
    Cycle = 2
    Command = 3
End Enum

Public Enum DynamicDataScope As Integer
    internal = 0
    external = 1
End Enum

Public Enum DynamicDataType As Integer
    Solution = 0
    Position = 1
    Volume = 2
    MixVialVolume = 3
    MixVialOverfill = 4
    Overfill = 5
    Concentration = 6
    Dilution = 7
    MoleculeWeight = 8
    Generic = 9
    GenericConcentration = 10
    UserDefinedColumn = 11
End Enum

Public Enum DynamicDataVaries As Integer
    AlwaysVaries = 0
    CanVary = 1
    MayNotVary = 2
End Enum

''' <summary>
''' RunSettings sets MethodDefinition on every FieldData it creates.
''' </summary>
Public Enum FieldDataVisibility As Integer
    MethodDefinition = 0
    RunSetupReadOnly = 1
    RunSetup = 2
End Enum

Public Enum ImportExceptionType As Integer
    importFileValidationFailed = 0
    invalidDataTableRowNumber = 1
    invalidData = 2
    importFileNotFound = 3
    importFailedForUnknownReason = 4
    invalidAssayStep = 5
End Enum

Public Enum MethodGenerationExceptionType As Integer
    connectionFailure = 0
    reoccuringFailure = 1
    keyValueListFailure = 2
    missingData = 3
    CycleRunListIsTooLong = 4
End Enum

''' <summary>
''' Two directions for moving a block relative to its neighbour blocks.
''' </summary>
Public Enum MoveDirection As Integer
    RunBeforePreviousBlock = 0
    RunAfterNextBlock = 1
End Enum

Public Enum ReportPointModel As Integer
    NoReportPoints = 0
    RelateToPreviousBaseLine = 1
End Enum

Public Enum SolutionType As Integer
    NotASolution = 0
    Sample = 1
    Reagent = 2
    Predip = 3
    PredipSample = 4
    Wash = 5
    SolventCorrection = 6
    Normalize = 7
    Regeneration = 8
    CarryOver = 9
    Enhancement = 10
    Capture = 11
    Mix = 12
    MixWithSolution = 13
    OtherSolution = 14
    PredipOtherSolution = 15
    FlankingSolution = 16
End Enum

Public Enum VariableDefinesStates As Integer
    allInMethodMode = 0
    allInRunMode = 1
    choise = 2
End Enum

''' <summary>
''' Selects whether verification runs against a template or a run.
''' </summary>
Public Enum VerificationMode As Integer
    templateMode = 0
    runMode = 1
End Enum
