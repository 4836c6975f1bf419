' Declares the constants and native entry points of an external library: control operation flags,
' trace data-type codes and error codes, then functions for error alerts, tracing, error messages,
' the version string, report-point and area-point calculation, and a command panel window. The
' panel is created first; its returned handle is then passed to the set-data, show, keep-position
' and destroy calls.
Option Explicit On

Friend Module Solrato1

#Region "SOLRATO1 CONTROL VALUES"
    '  control control operations
    Public Const CUTC_INIT             As Short = 1
    Public Const CUTC_FNSELDOM         As Short = 2
    Public Const CUTC_FNOFTEN          As Short = 4
    ''' <summary>
    ''' The S suffix makes these Short literals; &amp;H4000S is 16384, and &amp;H8000S sets the sign
    ''' bit, so it equals -32768 as a Short.
    ''' </summary>
    Public Const CUTC_USERERR          As Short = &H4000S
    Public Const CUTC_ERR              As Short = &H8000S

    '  control trace data types
    Public Const CUDT_NULL             As Short = 0
    Public Const CUDT_TEXT             As Short = 1
    Public Const CUDT_ByVal            As Short = 2
    Public Const CUDT_DBL              As Short = 3

    '  control error code (must keep in sync with cuerror.rc)
    Public Const CUE_OK                As Short = 0
    Public Const CUE_PRM1              As Short = -1
    Public Const CUE_PRM2              As Short = -2
    Public Const CUE_PRM3              As Short = -3
    Public Const CUE_PRM4              As Short = -4
    Public Const CUE_PRM5              As Short = -5
    Public Const CUE_PRM6              As Short = -6
    Public Const CUE_PRM7              As Short = -7
    Public Const CUE_PRM8              As Short = -8
    Public Const CUE_PRM9              As Short = -9
    Public Const CUE_OOM               As Short = -10
    Public Const CUE_LOCKFAIL          As Short = -11
    Public Const CUE_FPE               As Short = -12
    Public Const CUE_UNK               As Short = -13
    Public Const CUE_LASTERR           As Short = -13

#End Region


#Region "SOLRATO1 MAIN DLL ENTRY POINTS"

    Declare Sub cuSetErrAlert Lib "SolraTo1.DLL" (ByVal bOn As Integer)
    Declare Sub cuSetTrace Lib "SolraTo1.DLL" (ByVal bOn As Integer, ByVal uiTraceItems As Integer)
    Declare Function cuGetLastErr Lib "SolraTo1.DLL" () As Integer
    ''' <summary>
    ''' The buffer must be preallocated by the caller, for example with Space, and cbBuffer must
    ''' give its length; as a Short, that length cannot exceed 32767.
    ''' </summary>
    Declare Function cuGetErrMsg Lib "SolraTo1.DLL" (ByVal nErrCode As Short, ByVal lpszBuffer As String, ByVal cbBuffer As Short) As Integer

    Declare Function solrato1GetVer Lib "SolraTo1.DLL" (ByVal lpsz As String, ByVal nMaxLen As Short) As Integer
    ''' <summary>
    ''' uiPts is the point count, hX and hY pass data handles, and the four ByRef Double arguments
    ''' receive the results.
    ''' </summary>
    Declare Function cuCalcReportPt Lib "SolraTo1.DLL" (ByVal uiPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByRef lprResp As Double, ByRef lprSlope As Double, ByRef lprSd As Double, ByRef lpSd As Double) As Integer
    ''' <summary>
    ''' rYLeft, rYRight and rOffset are inputs; the three values after them are ByRef and receive
    ''' the calculated points.
    ''' </summary>
    Declare Function cuCalcAreaPt Lib "SolraTo1.DLL" (ByVal uiPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal rYLeft As Double, ByVal rYRight As Double, ByVal rOffset As Double, ByRef lprPt2Pt As Double, ByRef lprLowPt As Double, ByRef lprOffPt As Double) As Integer

#End Region


#Region "CONTROL CTRLVIEW MESSAGING"

    '  picture messaging style
    Public Const CU_CMD              As Short = 1     '  gen cmd panel
    ''' <summary>
    ''' These styles are passed as nStyle to cuMCQCreate.
    ''' </summary>
    Public Const CU_PIC              As Short = 2     '  mouse controlled picture box
    Public Const CU_TRANS            As Short = 3     '  transparent beneath BRS (trace) data

    '  MCQ definitions
    Declare Function cuMCQCreate Lib "SolraTo1.DLL" (ByVal hwndParent As Integer, ByVal nStyle As Short, ByVal lpszCaption As String, ByVal hwndCmdQue As Integer) As Integer
    Declare Sub cuMCQSetData Lib "SolraTo1.DLL" (ByVal hwndMCQ As Integer, ByVal lpPic As Integer, ByVal bTr As Integer, ByVal clrTr As Integer)
    Declare Sub cuMCQShow Lib "SolraTo1.DLL" (ByVal hwndMCQ As Integer, ByVal bShow As Integer)
    Declare Sub cuMCQKeepPos Lib "SolraTo1.DLL" (ByVal hwndMCQ As Integer, ByVal lTopOfs As Integer, ByVal lBottomOfs As Integer)
    Declare Sub cuMCQDestroy Lib "SolraTo1.DLL" (ByVal hwndMCQ As Integer)

#End Region

End Module
