' Stands in for the constants module BChart of the native chart library (axis ids, status codes,
' tick label formats and the flags of BChart5.cAxisAdjustScale).

Public Module BChart

    Public Const CONST_AXIS_X As Short = 0
    Public Const CONST_AXIS_YL As Short = 2
    Public Const CONST_AXIS_YR As Short = 3

    Public Const LIB_STA_SUCCESS As Integer = 0

    ''' <summary>Tick label format of a time axis, as cTickGetLabelFormat reports it.</summary>
    Public Const CONST_SCALE_TIME As Short = 2

    ''' <summary>Scale ends at the data (no headroom).</summary>
    Public Const CONST_ADJUST_QUANTITY As Integer = 0
    ''' <summary>Round the ends to the major tick step.</summary>
    Public Const CONST_ADJUST_NICE As Integer = 2
    ''' <summary>Leave 5% headroom on both ends.</summary>
    Public Const CONST_ADJUST_MEDIA As Integer = 8
    ''' <summary>Round the ends to the major tick step of the updated range.</summary>
    Public Const CONST_ADJUST_UPDATE As Integer = 16
    ''' <summary>Twice as many major ticks.</summary>
    Public Const CONST_ADJUST_MANY As Integer = 64

End Module
