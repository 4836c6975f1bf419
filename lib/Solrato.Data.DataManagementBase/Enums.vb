''' <summary>
''' Application data streams of a result file. A stream is stored under the name of its member
''' (ToString).
''' </summary>
Public Enum AppDataStreams
    AuditTrail
    Method
    Dump
    ConfigurationDump
    Dip
    Wizard
    WizardTemplate
    WizardResults
    EvaluationTemplateForPublishedRun
End Enum

''' <summary>
''' Keys of the environment variables of a result file, stored under the member name.
''' </summary>
Public Enum EnvironmentVariableKeys
    AddonPackage
    AddonPackageName
    SystemComponentName
    SystemComponentVersion
    StartTime
    StopTime
    GxPSnapShot
    InstrumentIFCType
    InstrumentId
    InstrumentType
    InternalRunTypeId
    MachineName
    Method
    MethodName
    ModifiedInNonGxPSoftware
    ModuleOwner
    ModulesCount
    OSPlatform
    OSVersion
    OWNER
    PublishedProcedureFile
    PublishedProcedureFileName
    PublishedProcedureGuid
    PublishedProcedureName
    PublishedProcedureVersion
    PublishedRunFileName
    RUN_ID
    ResultFileName
    RunTerminationReason
    RunType
    ServiceModeEnabled
    ServiceModeLevel
    Template
    TemplateFileName
    UnexpectedEndMessage
    Update
    UpdateDescription
    UpdatesCount
    UserName
    WizardId_gb
End Enum

''' <summary>Keywords the system sets on curves; stored under the member name.</summary>
Public Enum SystemKeywords
    AnalysisDataVersion
    ChartModeEnum
    CycledataFileName
    CyclestartDate
    Diode
    Flowcell
    TcomValue
    WorkingDirectory
End Enum

''' <summary>
''' Evenly spaced curves (y values at a fixed x step) and x/y pair curves, under the names the
''' parts use for each.
''' </summary>
Public Enum BDataCurveType
    DataType = 1
    bcEvenlySpaced = DataType
    BDataCurveYSegementedDataType = DataType
    SignalCurve = DataType
    ResultType = 2
    bcUnEvenlySpaced = ResultType
    BDataCurveXYDataPairs = ResultType
End Enum

''' <summary>Curve class ids as the instrument reports them (BIACLS_*).</summary>
Public Enum BDataCurveClass
    Sensorgram = 1
End Enum

Public Enum BDataCurveDataType
    XYDataTypePackedData = 6
End Enum

Public Enum BDataExceptionType
    ''' <summary>The engine returned an error code (BDataError).</summary>
    BDataError
End Enum
