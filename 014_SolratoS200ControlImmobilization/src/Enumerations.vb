' Declares the assembly-internal enumerations the immobilization code uses for procedure kinds,
' method commands, help topics, error codes, aim-for-ready reasons, pre-concentration outcomes and
' flow cell numbers; being Friend, they are visible only within this assembly.
Imports Solrato.Framework
Imports System.Resources

Friend Enum ImmobilizationProcedure
    TimeAndFlow
    TargetLevel
    Blank
End Enum

Friend Enum CommandTypes
    Inject
    LigandInject
    PreConcentration
    MixAndInject
    Wash
End Enum


Friend Enum HelpTopics
    ImmobilizationWizardStep
    PublishedImmobilizationWizardStep
    CustomMethods
    PreConcCommand
    InjectCommand
    MixInjectCommand
    WashCommand
    Results
End Enum

'Error numbers 0-200
Friend Enum ImmobilizationExceptionType
    ''' <summary>
    ''' Members take implicit values from 0 upward in declaration order, so inserting or reordering
    ''' an entry shifts every later error number.
    ''' </summary>
    CannotRenameAPredefinedMethod
    InvalidImmobilizationMethodCommand
    MultipleLigandInjectionsAreNotAllowedInMethod
    MissingRequiredLigandInjection
    InvalidCommandPurpose
    InvalidLigandInjectionPurpose
    ' Chips File
    FailedToOpenChipFile
    FailedToReadChipFile
    MissingKeyInFile
    FailedToLoadAliasFileData
    FailedToLoadMethodFromChipFile
    TheSpecifiedDefaultMethodDoesNotExist
    InvalidIntegerValueInChipFile
    InvalidDoubleValueInChipFile
    InvalidAimForSetting
    FailedToFetchReportPoint
    FailedToStartPulseSubSequence
    LoadVolumeForPulseInjectIsOutOfRange
    InvalidMDLCustomCommand

    'Sub-sequence failure e.g. Unexpected exception occured while Aiming for Ready during Immobilization.
    SubSequenceFailure
    FailedToFetchCurveWhileSettingCycleEvent
    CannotModifyReadOnlyFlowcellResults
    InvalidVolumeIndex
    InvalidSelectedFlowcellIndex
    MissingDefaultContactTimeInChipFile
    MissingDefaultFlowInChipFile
End Enum

Friend Enum AimForReadyReasons
    ''' <summary>
    ''' None is 0, the default an uninitialized variable of this type holds.
    ''' </summary>
    None
    TargetLevelReached
    MaxNoPulses
    OutOfLigand
    ResponseDecrease
End Enum

Friend Enum PreConcResults
    ''' <summary>
    ''' None is 0, so a result that was never assigned reads as None.
    ''' </summary>
    None
    Successful
    TooFast
    TooSlow
End Enum

Friend Enum flowCellIds
    ''' <summary>
    ''' Numbering starts at 1, so a zero-based index needs one added before casting; 0 has no named
    ''' member.
    ''' </summary>
    flowcell1 = 1
    flowcell2 = 2
    flowcell3 = 3
    flowcell4 = 4
End Enum
