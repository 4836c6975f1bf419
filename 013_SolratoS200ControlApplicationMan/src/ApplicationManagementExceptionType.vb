' Two enums of error kinds. ApplicationManagementExceptionType is passed with a string array of
' message arguments to ApplicationManagementException, as XmlBagCollection does with
' RequestedXmlBagKeyDoesNotExist and the bag name, key and file name.
' ReportableApplicationManagementExceptionType is a separate list of position-import errors.
Imports Solrato.ExceptionManagement

''' <summary>
''' Members take implicit values from zero in declaration order, and regions and blank lines do not
''' affect that numbering, so inserting a member anywhere renumbers every member after it.
''' </summary>
Public Enum ApplicationManagementExceptionType
    FoldersNotFoundInConfiguration
    WizardDefinitionDoesNotExist
    NotAWizardDefinition
    InvalidWizardDefinition
    NotBasedOnAnIniFile
    InvalidToolType
    InvalidWizardFileType
    InvalidWindowStyle
    CannotFindWizardDll
    FailedToLoadAssembly
    FailedToLoadWizard
    MissingCommandLineDefinition
    FailedToProcessCommandLineDefinition
    NotAnExecutableToolType
    NotAWizardToolType
    FailedToStartExecutable
    FailedToCreateWizardObject
    FileIsNotAWizardTemplate
    FileIsNotWizardResults
    ObjectAlreadyInIndexedHashtable
    InvalidKeyInIndexedHashtable
    FailedToLoadXMLWizardDefinition
    FailedToLoadINIWizardDefinition

#Region "Used in WizardService"

    RunPublishedModeRequired
    ProcedureRequiredForRunPublished
    IncompatibleWizardServiceWrongWizardDefinitionIsUsed

#End Region

    FailedToLoadXMLBagCollection
    FailedToLoadXMLBag

#Region "Used in ApplicationConfiguration"

    ApplicationNotFound
    ApplicationPlatformNotSupported
    ApplicationTypeNotSupported

#End Region

#Region "Used in IRunCustomCommand"

    InvalidCustomCommandKeepRunningValue
    CanOnlyBeSetInOnCustomCommandStart
    CustomCommandIsTerminated
    InvalidCustomCommandExitCodeModuleId
    InvalidCustomCommandObjectId

#End Region

#Region "Used in CustomCommandSupplier"

    CannotFindCustomCommandSupplierDll
    FailedToLoadCustomCommandSupplier
    FailedToCreateCustomCommandSupplierObject

#End Region

#Region "Used in Wizard Phases (Initialisation)"

    CannotFetchUnknownState
    UnknownInstrumentState

#End Region

#Region "Used in XmlBagCollection"

    RequestedXmlBagDoesNotExist
    RequestedXmlBagKeyDoesNotExist
    RequestedXmlBagKeyTypeMismatch

#End Region

#Region "Used in Position Import"

    MethodLinesaveNotBeenPreparedWithPositions
    FailedToLoadImportFile
    ImportFileNotLoaded
    FailedToLoadAliasFileData

    MissingDefaultContactTimeInChipFile
    MissingDefaultFlowInChipFile
    FailedToOpenChipFile
    FailedToReadChipFile
    MissingKeyInFile
    InvalidOrUnsupportedChipName

#End Region


    ''' <summary>
    ''' WizardTypeNotSupported sits outside every region and still takes the next value after
    ''' InvalidOrUnsupportedChipName.
    ''' </summary>
    WizardTypeNotSupported

End Enum

''' <summary>
''' A separate enum, so its values restart at zero and can coincide with
''' ApplicationManagementExceptionType values.
''' </summary>
Public Enum ReportableApplicationManagementExceptionType
#Region "Used in PositionImport"
    PropertyAlreadyDefinedInPositionImport
    NoHeaderRowFoundInPositionImport
    NoDataRowsFoundInPositionImport
    LookupValueColumnNotFoundInPositionImport
    InvalidRackSpecifiedInPositionImport
#End Region
End Enum
