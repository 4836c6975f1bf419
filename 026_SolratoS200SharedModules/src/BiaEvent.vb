' Fixed integer codes for kinds of event, plus one prefix string, held as public constants in a
' single module so that every project referencing it shares the same values. The integer codes run
' from 10 up to 113 without gaps or repeats, and each name holds exactly one value. Option Strict
' forbids implicit narrowing conversions and late binding, and Option Explicit requires every
' variable to be declared.
Option Strict On
Option Explicit On

''' <summary>
''' Members of a Module are shared and can be used without qualifying them by the module name.
''' Because these members are Const, their values are copied into referencing code at compile time,
''' so changing any number means rebuilding every project that uses it.
''' </summary>
Public Module BiaEvent

#Region "Declarations and Constants/ Enums"

    Public Const EVENT_PREFIX As String = "F" '$$Moved from BiaInstance as no module specific declarations should go in BiaInstance
#Region "Event set names and value"

    ''' <summary>
    ''' Numbering starts at 10, and no constant here uses a smaller value; each following line adds
    ''' one.
    ''' </summary>
    Public Const EV_TIMESTAMP As Integer = 10
    Public Const EV_DM_MULTI As Integer = 11
    Public Const EV_DM_SINGLE As Integer = 12
    Public Const EV_TEMPERATURE As Integer = 13
    Public Const EV_SETTEMP As Integer = 14
    Public Const EV_TEMP_OFF As Integer = 15
    Public Const EV_TEMP_STABLE As Integer = 16
    Public Const EV_TEMP_UNSTABLE As Integer = 17
    Public Const EV_DATACOLLECTION As Integer = 18
    Public Const EV_DATAREDUCTION As Integer = 19
    Public Const EV_DATAQUALITY As Integer = 20
    ''' <summary>
    ''' The NotUsed placeholders (21, 73, 75 and 76) still occupy their values, so no other name in
    ''' this module takes them. A new code given one of these numbers would share it with the
    ''' placeholder.
    ''' </summary>
    Public Const EV_NotUsed As Integer = 21 'previously EV_CONTROL
    Public Const EV_EXITCODE As Integer = 22
    Public Const EV_ERROR As Integer = 23
    Public Const EV_ABORTED As Integer = 24
    Public Const EV_TERMINATED As Integer = 25
    Public Const EV_CONNECTIONLOST As Integer = 26
    Public Const EV_FLOWPATH As Integer = 27
    Public Const EV_FLOW As Integer = 28
    Public Const EV_START As Integer = 29
    Public Const EV_READY As Integer = 30
    Public Const EV_FLOWFILL_START As Integer = 31
    Public Const EV_FLOWFILL_READY As Integer = 32
    ''' <summary>
    ''' START and READY codes usually sit next to each other, but a STOP code can change the order.
    ''' Injection runs 33 start, 34 ready, 35 stop.
    ''' </summary>
    Public Const EV_INJECT_START As Integer = 33
    Public Const EV_INJECT_READY As Integer = 34
    Public Const EV_INJECT_STOP As Integer = 35
    Public Const EV_FRACTION_READY As Integer = 36
    Public Const EV_DISSOC_READY As Integer = 37
    Public Const EV_TRANSFER_START As Integer = 38
    Public Const EV_TRANSFER_READY As Integer = 39
    Public Const EV_MIX_START As Integer = 40
    Public Const EV_MIX_READY As Integer = 41
    Public Const EV_DILUTE_START As Integer = 42
    Public Const EV_DILUTE_READY As Integer = 43
    Public Const EV_LOADLOOP_START As Integer = 44
    Public Const EV_LOADLOOP_READY As Integer = 45
    Public Const EV_ACC_VOLUME As Integer = 46
    Public Const EV_COMPRESSOR_START As Integer = 47
    Public Const EV_COMPRESSOR_READY As Integer = 48
    Public Const EV_WASHN_START As Integer = 49
    Public Const EV_WASHN_READY As Integer = 50
    Public Const EV_WASHR_START As Integer = 51
    Public Const EV_WASHR_READY As Integer = 52
    Public Const EV_INFO As Integer = 53
    Public Const EV_WASHI_START As Integer = 54
    Public Const EV_WASHI_READY As Integer = 55
    Public Const EV_RECOVER_START As Integer = 56
    Public Const EV_RECOVER_READY As Integer = 57
    Public Const EV_WASH_START As Integer = 58
    Public Const EV_WASH_READY As Integer = 59
    Public Const EV_RACK1 As Integer = 60
    Public Const EV_RACK2 As Integer = 61
    Public Const EV_EXTINJ_START As Integer = 62
    Public Const EV_EXTINJ_STOP As Integer = 63
    ''' <summary>
    ''' External injection puts stop in the middle: 62 start, 63 stop, 64 ready. So READY is not
    ''' always START plus one, and code should name the constant rather than compute it.
    ''' </summary>
    Public Const EV_EXTINJ_READY As Integer = 64
    Public Const EV_IM_EXTERNAL As Integer = 65
    Public Const EV_PRESSURE As Integer = 66
    Public Const EV_DETECTION As Integer = 67
    Public Const EV_RACKR As Integer = 68
    Public Const EV_BIFODIL_START As Integer = 69
    Public Const EV_BIFODIL_READY As Integer = 70
    Public Const EV_QDILMIX_START As Integer = 71
    Public Const EV_QDILMIX_READY As Integer = 72
    Public Const EV_NotUsed2 As Integer = 73 'previously EV_BASELINECORR
    Public Const EV_DETECTIONSPOT As Integer = 74
    ''' <summary>
    ''' This name differs from its neighbours only in letter case. Visual Basic names are
    ''' case-insensitive, so EV_NOTUSED3 refers to this same constant.
    ''' </summary>
    Public Const Ev_NotUsed3 As Integer = 75 'previously EV_PID
    Public Const EV_NotUsed4 As Integer = 76 ' previously EV_FILENAME
    Public Const EV_PREDIP As Integer = 77
    Public Const EV_BB_WASH_START As Integer = 78
    Public Const EV_BB_WASH_READY As Integer = 79
    Public Const EV_WASHPOS_START As Integer = 80
    Public Const EV_WASHPOS_READY As Integer = 81
    Public Const EV_DEBUG As Integer = 82
    Public Const EV_POSTDIP As Integer = 83
    Public Const EV_INJID As Integer = 84 ' supports multi-syringe
    Public Const EV_RACKTEMP As Integer = 85
    Public Const EV_STATUSMSG As Integer = 86 ' dev only
    ''' <summary>
    ''' Each degasser has an ON, OFF and ERROR triple in that order: 87 to 89 here, and 90 to 92 for
    ''' the IFC degasser.
    ''' </summary>
    Public Const EV_DEGASSER_ON As Integer = 87
    Public Const EV_DEGASSER_OFF As Integer = 88
    Public Const EV_DEGASSER_ERROR As Integer = 89
    Public Const EV_IFC_DEGASSER_ON As Integer = 90
    Public Const EV_IFC_DEGASSER_OFF As Integer = 91
    Public Const EV_IFC_DEGASSER_ERROR As Integer = 92
    Public Const EV_USE_BUFFER As Integer = 93
    Public Const EV_RACKTEMP_ACTUAL As Integer = 94
    Public Const EV_IFTHEN As Integer = 95 ' $added to enable Step Monitor to take care of useless info/error/warning lines

    ''' <summary>
    ''' The eight AIMFOR outcome codes fill the contiguous block from 96 to 103.
    ''' </summary>
    Public Const EV_AIMFOR_PRECONC_TOOLOW As Integer = 96
    Public Const EV_AIMFOR_PRECONC_TOOHIGH As Integer = 97
    Public Const EV_AIMFOR_PRECONC_VALID As Integer = 98
    Public Const EV_AIMFOR_REACHED As Integer = 99
    Public Const EV_AIMFOR_OUTOFLIGAND As Integer = 100
    Public Const EV_AIMFOR_MAXNOPULSES As Integer = 101
    Public Const EV_AIMFOR_RESPONSEDECREASE As Integer = 102
    Public Const EV_AIMFOR_VOLUMETOOLOW As Integer = 103

    Public Const EV_WARNING As Integer = 104
    Public Const EV_INCUBATION_START As Integer = 105
    Public Const EV_INCUBATION_READY As Integer = 106

    'added for V3.0
    Public Const EV_SEQ_INJ_START As Integer = 107
    Public Const EV_SEQ_INJ_READY As Integer = 108
    Public Const EV_POS_MOVEMENT As Integer = 109
    ''' <summary>
    ''' The vacuum unit follows the same ON, OFF, ERROR order as the degassers, using 110 to 112.
    ''' </summary>
    Public Const EV_VACUUMUNIT_ON As Integer = 110
    Public Const EV_VACUUMUNIT_OFF As Integer = 111
    ''' <summary>
    ''' The largest value in the module is 113, given two lines below, so the next unused code is
    ''' 114.
    ''' </summary>
    Public Const EV_VACUUMUNIT_ERROR As Integer = 112

    ' $added SP dil flanking solution start - begin 4/20/05 added for WB dil.
    Public Const EV_FLANKING_SOLUTION_START As Integer = 113 ' added 2005.4.20 for WB dilution
    ' end
#End Region

#End Region

End Module
