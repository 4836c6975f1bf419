' Lists the kinds of failure that report generation can report. None of the members is given an
' explicit value, so each takes its position counted from zero in declaration order. Inserting,
' removing or reordering a member therefore shifts the number of every member after it.
Option Explicit On
Option Strict On

''' <summary>
''' Enumerates the types of errors that can occur when a report is generated.
''' <seealso cref="RTFReport">RTFReport</seealso>
''' </summary>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="VariableFileType">VariableFileType</seealso>
''' <seealso cref="RTFReportAppearance">RTFReportAppearance</seealso>
''' <seealso cref="CycleEventIds">CycleEventIds</seealso>
''' <seealso cref="CycleEventParameters">CycleEventParameters</seealso>
Public Enum RTFReportExceptionType
    ''' <summary>
    ''' First member, so its value is 0.
    ''' </summary>
    InvalidResultFileName
    ResultFileIsInUse
    InvalidResultFileFormat
    UnexpectedBData2Error
    FailedToLoadResultFileEnvironment
    FailedToLoadReportPointTableHeader
    FailedToLoadReportPointTableRow
    FailedToLoadApplicationData
    MissingEqualCharacterInVariableAssignment
    MissingVariableNameInAssignment
    MissingLeftParentesisCharacterInArrayAssignment
    ''' <summary>
    ''' Value 11, counting from InvalidResultFileName at 0.
    ''' </summary>
    ForLoopStepValueIsZero
    FailedToFetchLoopVariable
    NumberOrArrayVariableNameExpected
    OnlyOneDimensionalArraysAreSupportedInThisFunction
    ArraysMustBeOfSameLength
    ArrayPairMustHaveIdenticalIndexes
    CannotCreateAnArrayVariableWithSameNameAsAVariable
    CannotCreateAVariableWithSameNameAsAnArrayVariable
    FailedToCreateBLRFile
    InvalidPageNumber
    NoColumnHeadersInTable
    CannotFindAMatch
    MissingUseAllResultsParameter
    ResultItemPathMayContainsDoubleSlashes
    InvalidRelativeResultItemPath
    RelativePathBeyondRootLevel
    ResultItemPathNotFound
    FailedToSaveVariableFile
    NoResultXmlNodesFound
    OnlyOneRootResultXmlNodeIsAllowed
    InvalidResultXmlTypeAttribute
    InvalidResultXmlBooleanValue
    InvalidResultXmlDoubleValue
    ''' <summary>
    ''' Value 34, the count of members declared above it.
    ''' </summary>
    PageCountIsReadOnlyWhenRTFReportIsAttached
    PageNumberOutOfRange
    CycleEventDoesNotExist
    CycleEventTimestampSyntax
    CycleEventParameterNotFound
    InvalidCycleNumber
    InvalidCycleEventId
    InvalidCycleEventParameterId
    FailedToLoadAndInterpretApplicationIniFileData
    FailedToLoadAndInterpretApplicationXmlData
    UnsupportedDataTypeInXMLNode
    ApplicationDataStreamNotFound
    ''' <summary>
    ''' Last member, with value 46, so the enum spans 0 through 46.
    ''' </summary>
    FailedToSaveDataStream
End Enum
