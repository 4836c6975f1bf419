' Binds the native SolraTo1 library for error alerts, tracing, error and version text, point
' calculations over curve data, and a command-queue window. Constants describe the library's cause
' flags, data type codes and error codes. Computed numbers come back through ByRef Double
' arguments, and text comes back in caller-supplied strings. Each command-queue call after
' cuMCQCreate takes the window as hwndMCQ.
Option Strict On
Option Explicit On

Public Module Solrato1

#Region "Declarations and Constants"

    'causes
    Public Const CUTC_INIT As Short = 1
    ''' <summary>
    ''' The cause values are single bits (1, 2, 4, &amp;H4000, &amp;H8000), so they can be combined
    ''' with Or and tested with And.
    ''' </summary>
    Public Const CUTC_FNSELDOM As Short = 2
    Public Const CUTC_FNOFTEN As Short = 4
    Public Const CUTC_USERERR As Short = &H4000S
    ''' <summary>
    ''' &amp;H8000S sets the sign bit of a Short, so this constant equals -32768 and compares as
    ''' less than zero.
    ''' </summary>
    Public Const CUTC_ERR As Short = &H8000S

    'data types
    Public Const CUDT_NULL As Short = 0
    ''' <summary>
    ''' The data type codes are plain sequential values from 0 to 3, not bits.
    ''' </summary>
    Public Const CUDT_TEXT As Short = 1
    Public Const CUDT_ByVal As Short = 2
    Public Const CUDT_DBL As Short = 3

    'errors
    Public Const CUE_OK As Short = 0
    ''' <summary>
    ''' Every failure code is negative, so any result below CUE_OK marks an error.
    ''' </summary>
    Public Const CUE_PRM1 As Short = -(1)
    Public Const CUE_PRM2 As Short = -(2)
    Public Const CUE_PRM3 As Short = -(3)
    Public Const CUE_PRM4 As Short = -(4)
    Public Const CUE_PRM5 As Short = -(5)
    Public Const CUE_PRM6 As Short = -(6)
    Public Const CUE_PRM7 As Short = -(7)
    Public Const CUE_PRM8 As Short = -(8)
    Public Const CUE_PRM9 As Short = -(9)
    Public Const CUE_OOM As Short = -(10)
    Public Const CUE_LOCKFAIL As Short = -(11)
    Public Const CUE_FPE As Short = -(12)
    Public Const CUE_UNK As Short = -(13)
    ''' <summary>
    ''' Shares -13 with CUE_UNK as the lowest listed code, so a code from CUE_LASTERR through CUE_OK
    ''' is one declared here; for example, -12 is and -14 is not.
    ''' </summary>
    Public Const CUE_LASTERR As Short = -(13)

#End Region

#Region " general DLL entry points"

    Declare Sub cuSetErrAlert Lib "SolraTo1.DLL" Alias "cuSetErrAlert" (ByVal bOn As Integer)
    Declare Sub cuSetTrace Lib "SolraTo1.DLL" Alias "cuSetTrace" (ByVal bOn As Integer, ByVal uiTraceItems As Integer)
    Declare Function cuGetLastErr Lib "SolraTo1.DLL" Alias "cuGetLastErr" () As Integer
    ''' <summary>
    ''' Text comes back in lpszBuffer, whose capacity is passed separately as cbBuffer, so the
    ''' string passed should be at least that long, for example 256 characters with cbBuffer 256.
    ''' </summary>
    Declare Function cuGetErrMsg Lib "SolraTo1.DLL" Alias "cuGetErrMsg" (ByVal nErrCode As Short, ByVal lpszBuffer As String, ByVal cbBuffer As Short) As Integer

    ''' <summary>
    ''' Follows the same buffer rule as cuGetErrMsg, with nMaxLen giving the length of lpsz.
    ''' </summary>
    Declare Function solrato1GetVer Lib "SolraTo1.DLL" Alias "solrato1GetVer" (ByVal lpsz As String, ByVal nMaxLen As Short) As Integer
    ''' <summary>
    ''' The four ByRef Doubles receive the computed results; the data arrive only as the Integer
    ''' handles hX and hY, together with the count uiPts.
    ''' </summary>
    Declare Function cuCalcReportPt Lib "SolraTo1.DLL" Alias "cuCalcReportPt" (ByVal uiPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByRef lprResp As Double, ByRef lprSlope As Double, ByRef lprSd As Double, ByRef lpSd As Double) As Integer
    Declare Function cuCalcAreaPt Lib "SolraTo1.DLL" Alias "cuCalcAreaPt" (ByVal uiPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal rYLeft As Double, ByVal rYRight As Double, ByVal rOffset As Double, ByRef lprPt2Pt As Double, ByRef lprLowPt As Double, ByRef lprOffPt As Double) As Integer
#End Region

#Region " command queue DLL entry points"

    Declare Function cuMCQCreate Lib "SolraTo1.DLL" Alias "cuMCQCreate" (ByVal hwndParent As Integer, ByVal nStyle As Short, ByVal lpszCaption As String, ByVal hwndCmdQue As Integer) As Integer
    Declare Sub cuMCQSetData Lib "SolraTo1.DLL" Alias "cuMCQSetData" (ByVal hwndMCQ As Integer, ByVal lpPic As Integer, ByVal bTr As Integer, ByVal clrTr As Integer)
    Declare Sub cuMCQShow Lib "SolraTo1.DLL" Alias "cuMCQShow" (ByVal hwndMCQ As Integer, ByVal bShow As Integer)
    Declare Sub cuMCQKeepPos Lib "SolraTo1.DLL" Alias "cuMCQKeepPos" (ByVal hwndMCQ As Integer, ByVal lTopOfs As Integer, ByVal lBottomOfs As Integer)
    Declare Sub cuMCQDestroy Lib "SolraTo1.DLL" Alias "cuMCQDestroy" (ByVal hwndMCQ As Integer)

#End Region

End Module
