''' <summary>
''' Enumeration used to traversal Cycle Events (eventsXml node) 
''' in a resultXml.
''' </summary>
''' <remarks>
''' <overloads>The Events in the modern resultXml file are maintained in the eventsXml
''' node tree.
''' </overloads>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="CycleEventParameters">CycleEventParameters</seealso>
''' <seealso cref="RTFReportAppearance">RTFReportAppearance</seealso>
''' <seealso cref="RTFReportExceptionType">RTFReportExceptionType</seealso>
Public Enum CycleEventIds
    ''' <summary>
    ''' Values are explicit and not contiguous: 21, 73, 75 and 76 are unused. Validation or
    ''' loops must not assume every number from 10 to 108 is a member.
    ''' </summary>
    Timestamp = 10
    DmMulti = 11
    DmSingle = 12
    Temperature = 13
    SetTemp = 14
    TempOff = 15
    TempStable = 16
    TempUnStable = 17
    DataCollection = 18
    DataReduction = 19
    DataQuality = 20
    ExitCode = 22
    ''' <summary>
    ''' Error is a Visual Basic keyword, so the name needs brackets. Callers still write
    ''' CycleEventIds.Error.
    ''' </summary>
    [Error] = 23
    Aborted = 24
    Terminated = 25
    ConnectionLost = 26
    FlowPath = 27
    Flow = 28
    Start = 29
    Ready = 30
    FlowFillStart = 31
    FlowFillReady = 32
    InjectStart = 33
    InjectReady = 34
    InjectStop = 35
    FractionReady = 36
    DissocReady = 37
    TransferStart = 38
    TransferReady = 39
    MixStart = 40
    MixReady = 41
    DiluteStart = 42
    DiluteReady = 43
    LoadLoopStart = 44
    LoadLoopReady = 45
    AccVolume = 46
    CompressorStart = 47
    CompressorReady = 48
    WashNStart = 49
    WashNReady = 50
    WashRStart = 51
    WashRReady = 52
    Info = 53
    WashIStart = 54
    WashIReady = 55
    RecoverStart = 56
    RecoverReady = 57
    WashStart = 58
    WashReady = 59
    Rack1 = 60
    Rack2 = 61
    ExtInjStart = 62
    ExtInjStop = 63
    ExtInjReady = 64
    ImExternal = 65
    Pressure = 66
    Detection = 67
    RackR = 68
    BifodilStart = 69
    BifodilReady = 70
    QDilMixStart = 71
    QDolMixReady = 72
    DetectionSpot = 74
    PreDip = 77
    BBWashStart = 78
    BBWashReady = 79
    WashPosStart = 80
    WashPosReady = 81
    Debug = 82
    PostDip = 83
    InjId = 84
    RackTemp = 85
    StatusMsg = 86
    DegasserOn = 87
    DegasserOff = 88
    DegasserError = 89
    IfcDegasserOn = 90
    IfcDegasserOff = 91
    IfcDegasserError = 92
    UseBuffer = 93
    RackTempActual = 94
    IfThen = 95
    AimForPreConcTooLow = 96
    AimForPreConcTooHigh = 97
    AimForPreConcValid = 98
    AimForReached = 99
    AimForOutOfLigand = 100
    AimForMaxNoPulses = 101
    AimForResponseDecrease = 102
    AimForVolumeTooLow = 103
    Warning = 104
    IncubationStart = 105
    IncubationReady = 106
    SeqInjStart = 107
    SeqInjReady = 108

End Enum

''' <summary>
''' Enumeration used to traversal Cycle Event parameters (eventsXml node) 
''' in a resultXml.
''' </summary>
''' <remarks>
''' <overloads>The Events in the modern resultXml file are maintained in the eventsXml
''' node tree.
''' </overloads>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="CycleEventIds">CycleEventIds</seealso>
''' <seealso cref="RTFReportAppearance">RTFReportAppearance</seealso>
''' <seealso cref="RTFReportExceptionType">RTFReportExceptionType</seealso>
Public Enum CycleEventParameters As Short
    'Previous/Other Special ones from enum component
    Flowcells = 99
    BufferId = 98
    'Time and Date
    TimeAndDate = 100
    ''' <summary>
    ''' The values from 100 upward leave gaps, such as 103, 104, 106 and 107. They must also fit
    ''' the Short range of -32768 to 32767.
    ''' </summary>
    Exitcode = 101
    Flow = 102
    InjectId = 105
    ''' <summary>
    ''' Boolean is a keyword, hence the brackets.
    ''' </summary>
    [Boolean] = 108
    Spot = 111
    Position = 112
    Quality = 113
    Time = 115
    Temperature = 116
    Volume = 118
    [Text] = 120
    Frequency = 122
    'Special, calculated ones
    Percent = 37
    ''' <summary>
    ''' These values lie below the rest, so the members are not in numeric order. Code must not
    ''' rely on declaration order matching numeric order.
    ''' </summary>
    CycleTime = 64
End Enum
