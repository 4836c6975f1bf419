Imports System.Reflection

#Region " Commandsequence enums "
''' <summary>
''' Type of Sub Sequence: SPROG or APROG
''' </summary>
''' <remarks></remarks>
Public Enum SubSequenceType
    ''' <summary>
    ''' Class:  CommandSequence
    ''' </summary>
SPROG
    ''' <summary>
    ''' Class:  Command
    ''' </summary>
    APROG
End Enum

''' <summary>
''' Error types for sub sequences
''' </summary>
''' <remarks></remarks>
Public Enum SubSequenceErrorType
    ''' <summary>
    ''' No Error.
    ''' </summary>
    Ok
    ''' <summary> 
    ''' Failure at compile time. 
    ''' </summary>
    Compile
    ''' <summary>
    ''' Failure at run time. 
    ''' </summary>
    RunTime
    ''' <summary>
    ''' Failure when initiatiating the command sets. 
    ''' </summary>
    InitCommandSet
End Enum
#End Region

''' <summary>
''' These members have implicit values that follow declaration order. Inserting a member shifts
''' every later value, which matters wherever a value is stored or compared as a number.
''' Wait4TempOS9ExitCode wraps exceptions thrown while handling a wait-for-temperature exit
''' code.
''' </summary>
Public Enum InstrumentManagerExceptionType
InstrumentNotReady
MethodServerBusy
SyntaxErrorInMethod
InstrumentAlreadyConnected
NoChipDocked
InstrumentBusy
ChipAlreadyDocked
ComPortBusy
FailedToUndockChip
FailedToDockChip
NoCassetteInChipCompartment
NoChipInCassette
UnableToCreateTempFile
UnableToAccessTempFile
FailedToInsertRack
FailedToEjectRack
RackNotInPosition
InsertRackTimeout
FailedToReadRackId
    WrongRackInserted
ErrorBox
StandbyFailure
    FailedToDownloadInstrumentFile
    FailedToUploadInstrumentFile
    InvalidInstrumentConfiguration
FailedToInitiateInstrument
FailedToLoadIFCInformation
RunDoesNotExistInSaveDirectory
MissingSetTempCmdIfcIniDefinition
SetTempTimeout
SetRackTempTimeout
InvalidAnalysisTemperature
CannotSetReagentStationItIsReadOnly
InvalidRackTypeSpecified
InvalidReagentStationSpecified
InvalidDipPacketFormat
TimeoutDownloadingRackConfiguration
UnsupportedReagentRack
UnsupportedSampleRack
Wait4TempOS9ExitCode
MethodServerAbortTimeout
AbortResetTimeout
CustomCommandException
InvalidDockStatus
KeepRunningCanOnlyBeSetInOnCustomCommandStart
KeepRunningCannotBeSetForTerminatedCustomCommand
InvalidCustomCommandKeepRunningValue
CustomCommandIsAlreadyTerminated
InvalidCustomCommandExitCodeModuleId
CustomCommandIsTerminated
InvalidCustomCommandSupplierId
    CannotFindCustomCommandSupplierDll
    FailedToLoadAssembly
FailedToLoadCustomCommandSupplier
FailedToCreateCustomCommandSupplierObject
InvalidOrUnhandledCustomCommand
InvalidInstrumentExitCodeLookupFileSyntax
MissingErrorResetCmdIfcIniDefinition
ErrorResetTimeout
UserCancel
End Enum

Public Enum InstrumentExceptionType
OS9ErrorBox
SequenceErrorBox
InvalidRackTraySensorState
DipParseError
ErrorBox
NormmapMissing
NotEnoughSpaceOnDisk
SaveDirectoryDoesNotExist
SaveDirectorySettingDoesNotExist
End Enum

Public Enum SystemInitiationExceptionType
InitSeqFailedWithExitcode
InitSeqTimeout
InitSeqAborted
InvalidInstrumentType
InvalidInstrumentId
InvalidIFCConfiguration
ChipInfoUploadTimeout
ChipInfoUploadExitCode
    ChipInfoUploadParse
ChipInfoIsMissing
WaitForChipStateTimeout
    InvalidChipState
    IFCTypeIsMissing
ThermostatFailure
SetIntensityExitCode
InitSeqParseFailure
CommandConfiguration
UnexpectedOuterException
InstrumentStartupError
End Enum

Public Enum CommandConfigurationExceptionType
    RangeMissing
InvalidRangeType
InvalidRange2FewValues
InvalidRangeValues
OverfillMissing
InvalidOverfillValue
IFCDeadVolumesSectionParsingError
IFCDeadVolumesSectionFlowcellVolumeMismatch
IFCDeadVolumesSectionDoublicatedEntry
InvalidDefineMissingParameter
MissingParameterNameDefinition
InvalidCalcKeySpecifiedInVolumeDefinition
InvalidCalcKeyValue
MissingVolumeKey
FailedToCalculateVolume
FailedToCalculateCommandSequenceVariableValue
FailedToSetCommandSequenceVariableValue
End Enum

Public Enum AbortState
Abort
Reset
Restart
Wash
Finished
End Enum

Public Enum TraceMarkType
Ready
Go
Start
Idle
End Enum

#Region " Instrumentstate enums "
''' <summary>
''' One entry per instrument state category; the names match the state enums below.
''' </summary>
Public Enum StateId
ConnectionState
ChipState
MethodState
SensorgramState
LEDState
StandbyState
DegasserState
VacuumUnitState
End Enum

Public Enum InstrumentRunState
Idle
Busy
End Enum

''' <summary>
''' NotConnected is -1, so Offline is 0 and the following members count up from there: Ready is
''' 3.
''' </summary>
Public Enum InstrumentConnectionState
NotConnected = -1
Offline
ConnectionLost
Initiating
Ready
InitiationFailure
LoadingInstrument
End Enum

Public Enum ConnectionState
UNDEF
OFFLINE
INIT
READY
INIT_FAILED
End Enum

Public Enum ChipState
UNDEF
DOCKED
UNDOCKED
End Enum

Public Enum MethodState
    UNDEF
    IDLE
    [RUN]
    RUN_APROG
End Enum

Public Enum WizardState
    UNDEF
    IDLE
    [RUN]
End Enum

Public Enum SensorgramState
    UNDEF
    IDLE
    [RUN]
End Enum

Public Enum LEDState
LED_OFF
LED_ON
End Enum

''' <summary>
''' Wait4TempCommand tests Is &lt;= IDLE, so UNDEF and IDLE must stay below RUN, STARTING and
''' ENDING.
''' </summary>
Public Enum StandbyState
UNDEF
IDLE
[RUN]
STARTING
ENDING
End Enum

''' <summary>
''' Negative values are failure states and Off is 0, so a value below zero means a failure.
''' </summary>
Public Enum DegasserStates
FailureDegasserTurnedOff = -2
Failure = -1
Off
Run
End Enum

Public Enum VacuumUnitState
FailureTurnedOff = -2
Failure = -1
Off
Working
PressureOk
End Enum

''' <summary>
''' Failure and Off have the same values as in DegasserStates, -1 and 0.
''' </summary>
Friend Enum InternalDegasserState
Failure = -1
Off
Working
Ok
End Enum

#End Region

#Region " CustomCommand enums "
''' <summary>
''' Busy on Wait4TempCommand is true only for Pending and WaitingForTemperature. Entering Ready
''' also releases the communication link.
''' </summary>
Public Enum Wait4TempStates
Pending
WaitingForTemperature
StoppingStandby
Ready
End Enum

''' <summary>
''' These three members match the first three of InternalCustomCommandExitAction in both name
''' and order.
''' </summary>
Public Enum CustomCommandExitAction
ExitCommand
ExitAProg
ExitMethod
End Enum

''' <summary>
''' Same first three members and values as CustomCommandExitAction, followed by two internal
''' actions.
''' </summary>
Friend Enum InternalCustomCommandExitAction
ExitCommand
ExitAProg
ExitMethod
KeepRunning
ErrorExit
End Enum

''' <summary>
''' None is 0, and Wait4TempCommand compares raw instrument exit codes against it, so 0 means
''' success. The other members count up from 64769, so Wait4TempMissingCommandDefinition is
''' 64774 and Wait4TempException is 64775. Inserting a member changes every code after it.
''' </summary>
Public Enum CustomCommandOS9ExitCode
None
SetTempInvalidOrMissingArgument = 64769
SetTempMissingCommandDefinition
SetRackTempInvalidOrMissingArgument
SetRackTempMissingCommandDefinition
Wait4TempInvalidOrMissingArgument
Wait4TempMissingCommandDefinition
Wait4TempException
Exception
InvalidCommand
ReadDipsNotAllowedWhenNoResultsAreAvailable
DipParseFailure
End Enum
#End Region

#Region " Rack tray  enums "
''' <summary>
''' Explicit values 0 to 3 keep each state fixed regardless of member order.
''' </summary>
Public Enum RackStates
RackInPlace = 0
NoRack = 1
BadPlacement = 2
    RackError = 3
End Enum

Public Enum RackIdConstants
    NONE = -1
    ''' <summary>
    ''' &amp;H1F is 31.
    ''' </summary>
    MISSING = &H1F
End Enum
#End Region

#Region " Log manager enums "
''' <summary>
''' LogClass is a core concept in the logging mechanism and is used for two purposes:
''' The first is to sort the text entries accordning to contents.
''' The second is to get a coarse filter to get the output. The coarse filter is used
''' to decide what should be output to the trace file.
''' </summary>
''' <remarks></remarks>
Public Enum LogClass
    ''' <summary> Data regarding the biosensor system itself. </summary>
    USAGE = 1
    ''' <summary> Surface preparation. </summary>
    SURFACE_PREPARATION = 5
    ''' <summary> Sequence changing to FLOW/INJECT. </summary>
    INJECTION_MODE_CHANGE = 6
    ''' <summary> See <see cref="Assist"></see></summary>
    ASSIST = 7
    ''' <summary> See <see cref="Tool"></see></summary>
    TOOL = 11
    ''' <summary> See <see cref="Wizard"></see></summary>
    WIZARD = 12
End Enum

''' <summary>
''' This type is used to decide what shall be output to the trace file from the
''' recieved raw data from the system.
''' See LogClass for more function.
''' </summary>
''' <remarks></remarks>
<FlagsAttribute()> _
Public Enum LogType
    ''' <summary> Display one line for each report item. </summary>
    COUNT = &H1
    ''' <summary> Display the time of the event. </summary>
    TIME = &H2
    ''' <summary> Display all data from injection start. </summary>
    [RUNSTART] = &H4
    ''' <summary> Display all data from the earlier saves posistion. </summary>
    [RUNPART] = &H8
    ''' <summary> Display all data from injection start and previous timing loop values. </summary>
    [TIMINGSTART] = &H10
    ''' <summary> Display all data from the earlier saves posistion + current timing loop values. </summary>
    [TIMINGEND] = &H20
    ''' <summary> Display value with one "pass" stored as a maximum value. </summary>
    [TIMINGEND_MAXTIME] = &H40
    ''' <summary> Display value using under "pass" as a sequence persistant values. </summary>
    [PERSISTANT_TIMING] = &H80
End Enum
#End Region

Namespace RunData
	Public Enum CycleDataExceptionType
        InvalidBeginPackagePrintBack
        InvalidBeginPackageSensogramId
        InvalidBeginPackageCurveType
        InvalidBeginPackageCurveId
        InvalidBeginPackageCurveIdAlreadyUsed
        InvalidBeginPackageSpot
        InvalidBeginPackageDiodRow
        InvalidDataPackageCurveId
        InvalidDataPackageFormat
        FailedToParseCompressedSegementedDataBlockInformation
        CurveDoesNotExist
        InvalidEventPackagePrefix
        InvalidEventPackageArguments
        InvalidEventPackageTime
        InvalidEventPackageId
        InvalidEventPackageArgumentsInjectionId
        InvalidReferenceModeRequest
    End Enum
End Namespace

Namespace MethodParsing
	Public Enum MethodParserExceptionType
		FailedToCalculateBuffer
		FailedToCalculateTime
		FailedToCalculateS3
        FailedToCalculateWater
        FailedToCalculateAProgConsumption
		FailedToCalculateRFlowWashPump
		FailedToCalculateSubFormula
		InvalidStringContent
		UnableToParseName
		UnableToParseDouble
		FailedToParseCommand
		FailedToParseMethod
		FailedToParseAProg
		FailedToParseAProgCall
		FailedToParseMain
		FailedToCreateCycle
        InvalidVialPosition
        InvalidPaletteChange
        InvalidAProgPosition
        InvalidMainPosition
        RackTrayNotInSystem
        UnknownAProg
        PositionMissingPaletteId
        UnknownVariable
        LoopFoundInMethod
    End Enum
End Namespace
