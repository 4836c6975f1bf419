''' <summary>
''' Every entry in this enumeration must correspond to a resource Id which must
''' be is defined in 'resStringResources.xml'.
''' </summary>
Public Enum MessageResourceId
    ''' <summary>
    ''' Values run implicitly from 0 in declaration order, so IOExceptionTheDiskIsReadOnly is 0 and
    ''' inserting a member renumbers all later ones.
    ''' </summary>
    IOExceptionTheDiskIsReadOnly
    SecurityExceptionSave
    ''' <summary>
    ''' This member shares its name with a ControlSoftwareExceptionType member but not its value: it
    ''' is 2 here and 9 there.
    ''' </summary>
    FailedToSetAnalysisTemperature
    InvalidSolratoFileFormat
    FileNotFound
    ''' <summary>
    ''' FileLocked_OnOpen and FileLocked_OnSave are separate ids for the same lock condition, one
    ''' met while opening and one while saving.
    ''' </summary>
    FileLocked_OnOpen
    FileLocked_OnSave
    UnauthorizedFileAccess
    IncompatibleSolratoFileType
    SyntaxErrorInMethod
    InstrumentNotReady
    InstrumentBusy
    WashAfterAbort
    AChipTypeMustBeSelected
    AChipIdMustBeEntered
    AChipForReuseMustBeSelected
    NoCassetteInChipCompartment
    NoChipInCassette
    ConnectionLost
    InvalidPassword
    EjectRackPrompt
    RackTrayIsIncorrectlyMounted
    InsertCorrectRackPrompt
    CommandConfigurationHasBeenReloaded
    InstrumentNotReadyForRun
    PerformToolTimingQuestion

    ''' <summary>
    ''' "The instrument is offline or not in a state when
    ''' you are able to run a method."
    ''' </summary>
    InstrumentOfflineOrNotReadyToRun

    ''' <summary>
    ''' The documented member above takes 26, and numbering continues with 27 here up to
    ''' CompressorError at 69.
    ''' </summary>
    IncorrectRackTrayInsertedBeforeRun
    NoRackTrayInsertedBeforeRun
    CheckRackTrayBeforeRun
    TooManyCommandLineFiles
    MDLMethodReady
    DoYouWantToQuit
    ToolRequiresInstrumentConnection
    ToolRequiresChip
    FindTextNotFound
    FindSearchComplete
    RenameTemplateExtensionNotAllowed
    FailedToRenameFileOrDirectory
    ''' <summary>
    ''' This member also appears in ControlSoftwareExceptionType, where it is 10; here it is 39.
    ''' </summary>
    FailedToSetRackTemperature
    CannotDeleteNonEmptyDirectory
    PublishedProcedureHasChanged
    AuditTrailCommentNeeded
    InvalidFileFormat
    EjectChip
    InvalidReminderName
    InvalidReminderPromptText
    CannotOverwriteExistingResultFile
    FolderNameNeeded
    FileNameNeeded
    FailedToStartImportProgram
    QueryStopRun
    NoPrintoutContent
    ReminderNameAlreadyUsed
    QueryDeleteServiceReminder
    ErrorValidatingPath
    NoPrintersInstalled
    PrintRangeDidNotReturnAnySensorgrams
    FailedToSaveReportPointTable
    UserCannotOpenNonPublishedFiles
    FileOrFolderNameToLong
    DiskFull_OnSave
    DirectoryNotFound
    DestionationFileOffline
    TemplatesFolderNotFound
    TemplatesFolderNotFoundOpeningDefaultTemplateFolder
    ChipIdAlreadyExists
    ImmunogenicityPackageRequired
    CannotOverwriteExistingExportFile
    CompressorError
End Enum
