#Region "Imports"
#End Region

''' <summary>
''' Enumeration of some ToolbarPictureIndexes supported by S200 (short type)
''' </summary>
Public Enum ToolbarPictureIndexes As Short
    ''' <summary>
    ''' Values are set explicitly, from 0 to 11 without gaps. The type is Short, so any new
    ''' index must fit in -32768 to 32767.
    ''' </summary>
    Open = 0
    Save = 1
    EjectChip = 2
    InsertChip = 3
    EjectRack = 4
    ReferenceLine = 5
    ReportPoint = 6
    RunWizard = 7
    ManualRun = 8
    RunMethod = 9
    RunPublished = 10
    Home = 11
End Enum

''' <summary>
''' Enumeration of the sections in tools.ini file on S200
''' </summary>
''' <remarks>
''' </remarks>
Public Enum ToolsIniSections
    ''' <summary>
    ''' Section values are set explicitly from 0, so renumbering a member changes every use of
    ''' that number.
    ''' </summary>
    Tools = 0
    ExitSoftware = 1
End Enum


''' <summary>
''' Enumeration of the keys in tools.ini file on S200
''' </summary>
''' <remarks>
''' </remarks>
Public Enum ToolsIniKeys
    ''' <summary>
    ''' Key values are set explicitly from 0 to 5. Add a new key with the next free number so
    ''' that existing keys keep their numbers.
    ''' </summary>
    StandbyStartMsg = 0
    StandbyHelp = 1
    CloseHelp = 2
    ShutdownHelp = 3
    TerminateHelp = 4
    ShutdownId = 5
End Enum

''' <summary>
''' Enumeration for starting time logs
''' </summary>
''' <remarks>
''' </remarks>
Public Enum TimeLogIds
    ''' <summary>
    ''' Each step has a fixed explicit number. Give a new step the next free number, as
    ''' UnDockingWithPreparation takes 11, so existing numbers stay the same.
    ''' </summary>
    InitiatingConnection = 0
    Docking = 1
    UnDocking = 2
    EjectingRack = 3
    InsertingRack = 4
    AbortWashing = 5
    AbortNoWashing = 6
    StoppingStandby = 7
    SettingTemperature = 8
    ClosingDownInstrument = 9
    ClosingDownSoftware = 10
    UnDockingWithPreparation = 11
End Enum

''' <summary>
''' Enumeration with the resource id's of the overloaded GetString of VBCL
''' </summary>
''' <remarks></remarks>
Public Enum TwoParameterMessageResourceId
    ''' <summary>
    ''' Invalid analysis temperature input. It must be a numeric value from $/$ to $/$.
    ''' </summary>
    InvalidAnalysisTemperatureInput

    ''' <summary>
    ''' Invalid rack temperature input. It must be a numeric value from $/$ to $/$.
    ''' </summary>
    InvalidRackTemperatureInput

    ''' <summary>
    ''' It is $not possible to open method run file $. The chip file may be cleared.
    ''' </summary>
    GenericOpenFailureBDE

    ''' <summary>
    ''' The difference between the minimum and maximum values must be at $ least $.
    ''' </summary>
    ScaleDiffBetweenMinAndMaxTooSmall

    ''' <summary>
    ''' The difference between the minimum and maximum values must be at $ most $.
    ''' </summary>
    ScaleDiffBetweenMinAndMaxTooBig

    ''' <summary>
    ''' Invalid reminder interval. It must be from $ to $ days.
    ''' </summary>
    InvalidReminderInterval

    ''' <summary>
    ''' $This file already exists in the path: $. Please type another filename.
    ''' </summary>
    BackupFailed

    ''' <summary>
    ''' Invalid character in path. Please correct it.
    ''' </summary>
    InvalidCharactersInPath

    ''' <summary>
    ''' Invalid character in file name. Please correct it.
    ''' </summary>
    InvalidCharactersInFileName
End Enum

''' <summary>
''' Enumeration with the resource id's of the overloaded GetString of VBCL
''' </summary>
''' <remarks></remarks>
Public Enum ThreeParameterMessageResourceId
    ''' <summary>
    ''' $ is not within the range $ and $ ...
    ''' </summary>
    ScaleMinOutOfRange

    ''' <summary>
    ''' $ is not within the range $ and $ ...
    ''' </summary>
    ScaleMaxOutOfRange

    ''' <summary>
    ''' Low free space on $ drive:\$ There is not enough disk space for new result file creation.
    ''' </summary>
    LowFreeSpaceOnTargetDrive

    ''' <summary>
    ''' $Low free space on $ drive: $ Not enough disk space for continued temperature acquisition.
    ''' </summary>
    LowFreeSpaceOnTempDrive
End Enum

''' <summary>
''' Enumeration for Temperature status monitoring
''' </summary>
''' <remarks></remarks>
Public Enum TemperatureStatusMessages
    ''' <summary>
    ''' These members have no explicit values, so they take 0 to 4 in declaration order.
    ''' Inserting or reordering a member changes the number of every member after it.
    ''' </summary>
    UnstableTemperature
    StableTemperature
    SetTemperature
    TemperatureInactive
    RackTemperature
End Enum
