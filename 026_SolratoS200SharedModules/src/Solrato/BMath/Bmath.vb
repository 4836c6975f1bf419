' Exposes the native numeric library Bmath.DLL to managed code as a single module: Short constants
' for selectors, limits, parameter flags, component bits and status codes, followed by P/Invoke
' declarations whose empty bodies the runtime binds to the DLL exports of the same name. Every
' declaration uses ANSI strings, exact export names and SetLastError. Arrays, compiled
' expressions, ODEs and splines stay inside the DLL and pass through these calls only as Integer
' handles or ids, so the module itself holds no state. The BME_ and BMS_ constants form the status
' vocabulary: zero is BME_OK, warnings are positive and errors are negative.
Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

Namespace Global.Solrato.BMath

    ''' <summary>
    ''' Summary of Bmath.
    ''' </summary>
    Public Module Bmath
#Region "Const"

        ''' <summary>
        ''' Consecutive values 1 to 3 rather than distinct bits, so exactly one of them can be given
        ''' at a time instead of being Or-ed together.
        ''' </summary>
        Public Const BM_EXPR As Short = 1
        Public Const BM_DLL As Short = 2
        Public Const BM_ODE As Short = 3


        ''' <summary>
        ''' AscW of a semicolon is a constant expression, so it can initialise a Const; its value is
        ''' 59, which fits in a Short.
        ''' </summary>
        Public Const BM_PARAM_SEPARATOR As Short = AscW(";"c)
        ''' <summary>
        ''' Limits are held as Short. Passing one to the Integer count parameters below widens it
        ''' without loss.
        ''' </summary>
        Public Const BM_MAX_PARAMS As Short = 323
        Public Const BM_MAX_CURVES As Short = 64


        ''' <summary>
        ''' FIXED is zero, so it means that no fit bit is set. FITLOCAL and FITGLOBAL are bits 0 and
        ''' 1, and POSITIVE is bit 4, so it can be Or-ed with either: FITGLOBAL Or POSITIVE gives
        ''' &amp;H12, which is 18. The S suffix types each hex literal as Short.
        ''' </summary>
        Public Const BM_PRM_FIXED As Short = &H0S
        Public Const BM_PRM_FITLOCAL As Short = &H1S
        Public Const BM_PRM_FITGLOBAL As Short = &H2S
        Public Const BM_PRM_POSITIVE As Short = &H10S

        ' enable up to bm_max_sections
        Public Const BM_MAX_SECTIONS As Short = 2

        ' component numbers
        Public Const BMTC_INIT As Short = 1
        ''' <summary>
        ''' Together with BMTC_INIT these are bits 0 to 3 (1, 2, 4, 8), so several components can
        ''' share one Short through Or.
        ''' </summary>
        Public Const BMTC_UTL As Short = 2
        Public Const BMTC_XPR As Short = 4
        Public Const BMTC_CALC As Short = 8
        ''' <summary>
        ''' 16384 is &amp;H4000, bit 14, which keeps it clear of the low component bits.
        ''' </summary>
        Public Const BMTC_USERERR As Short = 16384
        ''' <summary>
        ''' -32768 is &amp;H8000, the sign bit of a Short, so any value with this bit set is
        ''' negative. For example, BMTC_ERR Or BMTC_CALC gives -32760.
        ''' </summary>
        Public Const BMTC_ERR As Short = -32768


        ' warnings
        Public Const BMS_WARNG_BAD_SPLINE As Short = 2
        ''' <summary>
        ''' Warning codes are positive, so they never collide with BME_OK (0) or with the negative
        ''' BME_ codes.
        ''' </summary>
        Public Const BMS_PRMUNUSED As Short = 1

        ' no error
        Public Const BME_OK As Short = 0

        'parameter errors ( message can contain parameter number)

        Public Const BME_PRM1 As Short = -1

        ''' <summary>
        ''' The codes follow the pattern -n for parameter n, so parameter 7 maps to BME_PRM7, which
        ''' is -7.
        ''' </summary>
        Public Const BME_PRM2 As Short = -2

        Public Const BME_PRM3 As Short = -3

        Public Const BME_PRM4 As Short = -4

        Public Const BME_PRM5 As Short = -5

        Public Const BME_PRM6 As Short = -6

        Public Const BME_PRM7 As Short = -7

        Public Const BME_PRM8 As Short = -8

        Public Const BME_PRM9 As Short = -9

        ''' <summary>
        ''' This code takes -10 directly after BME_PRM9, so the parameter-numbered range covers -1
        ''' through -9 only.
        ''' </summary>
        Public Const BME_OOM As Short = -10

        'above is source file specific

        'user abort (from mathutil)
        Public Const BME_OOLM As Short = -11
        '-34 is defined inc source below

        Public Const BME_FPE As Short = -12
        ' signals floating point error

        'the following deals with (internal) multithreading

        Public Const BME_BUSY As Short = -13

        'show last expr used -> if needed in user message
        Public Const BME_FUNCDESCR As Short = -14
        ''' <summary>
        ''' These are the codes -14 and -15, one for each of the two description strings that
        ''' mExprCompile and mGetLastFPErr take.
        ''' </summary>
        Public Const BME_PRMDESCR As Short = -15


        'data errors
        Public Const BME_LOCKFAIL As Short = -16
        ''' <summary>
        ''' Three consecutive codes, -17 to -19, with a separate value for the generic, X and Y
        ''' cases.
        ''' </summary>
        Public Const BME_ARRAY As Short = -17
        Public Const BME_XARRAY As Short = -18
        Public Const BME_YARRAY As Short = -19

        ''' <summary>
        ''' -20 closes the data-error group that starts at BME_LOCKFAIL (-16).
        ''' </summary>
        Public Const BME_NOPTS As Short = -20


        'fit
        Public Const BME_TOLERANCE As Short = -21

        'math

        Public Const BME_REPL_DIFF As Short = -24
        '                                                  rotational symmetrie in replicate spots
        '                                                     check the spots with low dho variance
        Public Const BME_XISLOG As Short = -25
        '                                                  current data type is not linear, see BME_NOTLIN
        '                                                  function supports linear data type only
        Public Const BME_YISLOG As Short = -26
        '                                                  current data type is not linear, see BME_NOTLIN
        '                                                  function supports linear data type only
        Public Const BME_CALCULATED As Short = -27
        '                                                  CurveCalculation not performed
        Public Const BME_NOT_CALCULATED As Short = -28

        ''' <summary>
        ''' The math group runs from -24 to -29.
        ''' </summary>
        Public Const BME_NOT_AVAILABLE As Short = -29


        'math util
        Public Const BME_OORANGE As Short = -30
        ''' <summary>
        ''' The math-util group takes -30 to -33, and BME_ODEORDER follows at -34.
        ''' </summary>
        Public Const BME_PTS As Short = -31
        Public Const BME_TYPE As Short = -32
        Public Const BME_BUFSIZE As Short = -33

        'ode
        Public Const BME_ODEORDER As Short = -34

        'not enuf prms defined in fit
        Public Const BME_2MANYPRMS As Short = -35
        ''' <summary>
        ''' These two codes, -35 and -36, pair with the BM_MAX_PARAMS and BM_MAX_CURVES limits
        ''' above.
        ''' </summary>
        Public Const BME_2MANYCRVS As Short = -36

        'mathx

        Public Const BME_THREAD As Short = -37

        ' number of threads exceeds number of cores
        Public Const BME_NOTHREADEC As Short = -38

        ' min NA threshold less or equal than zero
        Public Const BME_NA_LOW As Short = -39

        ' max NA threshold greater than maximum data point
        Public Const BME_NA_HIGH As Short = -40

        'all other errors -99 to <
        Public Const BME_UNK As Short = -99

#End Region

#Region "declare function of Bmath.dll"
        ''' <summary>
        ''' VBByRefStr hands the DLL a writable ANSI copy of the String and copies the result back
        ''' into it. The buffer is as long as the String, so lpszVer needs at least uiMaxLen
        ''' characters first, for example Space(uiMaxLen).
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mGetVerStr(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszVer As String, ByVal uiMaxLen As Integer) As Integer
        End Function

        ''' <summary>
        ''' A Sub with no status result. bOn is an Integer, so under Option Strict a Boolean needs
        ''' an explicit conversion, and CInt(True) yields -1, not 1.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Sub mSetTrace(ByVal bOn As Integer, ByVal uiTraceItems As Integer)
        End Sub

        ''' <summary>
        ''' Returns the DLL's own error code. This is separate from the Win32 error that
        ''' SetLastError:=True makes available through Marshal.GetLastWin32Error.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mGetLastErr() As Integer
        End Function

        ''' <summary>
        ''' cbBuffer bounds the text written into lpszBuffer, so the String has to be preallocated
        ''' to at least that length.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mGetErrMsg(ByVal nErrCode As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszBuffer As String, ByVal cbBuffer As Integer) As Integer
        End Function
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mGetLastExprErr(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszMsg As String, ByVal nMaxLen As Integer) As Integer
        End Function
        ''' <summary>
        ''' All three String buffers share the single nMaxLen bound, so each one has to be at least
        ''' that long. lpnParsedLen is written back through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mGetLastFPErr(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszFuncDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrmDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszErr As String, ByVal nMaxLen As Integer, ByRef lpnParsedLen As Integer) As Integer
        End Function
        ''' <summary>
        ''' phX is ByRef, so the new array handle is written into the caller's Integer. The return
        ''' value carries the status.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCreateArray(ByVal uiDT As Integer, ByVal nNumPts As Integer, ByVal rDX As Double, ByVal rX0 As Double, ByRef phX As Integer) As Integer
        End Function
        ''' <summary>
        ''' Both descriptions travel as writable ANSI buffers, and pnUnusedPrms and lpnParsedLen are
        ''' outputs written back through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mExprCompile(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszFuncDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrmDescr As String, ByRef pnUnusedPrms As Integer, ByRef lpnParsedLen As Integer) As Integer
        End Function
        ''' <summary>
        ''' Sub with no return value, so a failure to release the id is not reported here.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Sub mExprUncompile(ByVal nExprId As Integer)
        End Sub

        ''' <summary>
        ''' A ByRef Double passes the address of one Double. To hand over nNumPrms values, pass the
        ''' first element of an array at least that long, for example prms(0) with prms.Length.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mExprSetPrm(ByVal nExprId As Integer, ByRef lprPrmVal As Double, ByVal nNumPrms As Integer) As Integer
        End Function
        ''' <summary>
        ''' Returns the computed Double directly and carries no status code, unlike most calls in
        ''' this module.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mExprExec(ByVal nExprId As Integer, ByVal rX As Double) As Double
        End Function
        ''' <summary>
        ''' lprPrm follows the same first-element convention for nNumPrm values, and lprApprox
        ''' receives the result.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mExprIntegrate(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszExpr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrms As String, ByVal nNumPrm As Integer, ByRef lprPrm As Double, ByVal rLBound As Double, ByVal rUBound As Double, ByVal rTolerance As Double, ByRef lprApprox As Double) As Integer
        End Function
        ''' <summary>
        ''' pnOrder is an output written back through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mODECompile(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszExpr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszVars As String, ByRef pnOrder As Integer) As Integer
        End Function
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Sub mODEUncompile(ByVal nODEId As Integer)
        End Sub
        ''' <summary>
        ''' hX is passed in by value, while lphY receives a handle. lphCompArr is the first element
        ''' of an Integer array with room for nMaxComp handles.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvCalculate(ByVal nType As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszFuncDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrmDescr As String, ByVal nNumPrm As Integer, ByRef lprPrm As Double, ByVal uiDataType As Integer, ByVal nNumPts As Integer, ByVal hX As Integer, ByRef lphY As Integer, ByVal nMaxComp As Integer, ByRef lphCompArr As Integer) As Integer
        End Function
        ''' <summary>
        ''' Same output pattern as mCrvCalculate, but with no type selector and no parameter array.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvODECalculate(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszFuncDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrmDescr As String, ByVal uiDT As Integer, ByVal nNumPts As Integer, ByVal hX As Integer, ByRef lphY As Integer, ByVal nMaxComp As Integer, ByRef lphCompArr As Integer) As Integer
        End Function
        ''' <summary>
        ''' lpnNumPts is ByRef, so the DLL can change the point count, and the caller has to read it
        ''' back before using hX and hY again.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvTransform(ByVal uiDataType As Integer, ByRef lpnNumPts As Integer, ByVal hX As Integer, ByVal hY As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszTransExpr As String) As Integer
        End Function
        ''' <summary>
        ''' Same count write-back as mCrvTransform, with a second Y handle, hY2.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvMath(ByVal uiDataType As Integer, ByRef lpnNumPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal hY2 As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszExpr As String) As Integer
        End Function
        ''' <summary>
        ''' Passes the count by value; the characteristic value returns through prChar.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvCalcChar(ByVal uiDataType As Integer, ByVal nNumPts As Integer, ByVal hX As Integer, _
                                     ByVal hY As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszCharExpr As String, ByRef prChar As Double) As Integer
        End Function
        ''' <summary>
        ''' The count is ByVal here, so it cannot change; only the contents behind hX and hY are
        ''' affected.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvQSortX(ByVal uiDT As Integer, ByVal nNumPts As Integer, ByVal hX As Integer, ByVal hY As Integer) As Integer
        End Function

        ''' <summary>
        ''' lpnNumPts is ByRef because points can be removed. bMarkAsBad is an Integer flag, and
        ''' rFromX and rToX bound the X range.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvZapXRange(ByVal uiDT As Integer, ByRef lpnNumPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal bMarkAsBad As Integer, ByVal rFromX As Double, ByVal rToX As Double) As Integer
        End Function

        ''' <summary>
        ''' The count is again ByRef, and rXWnd is a Double width along X.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mCrvCreateSlope(ByVal uiDataType As Integer, ByRef lpnPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal rXWnd As Double) As Integer
        End Function
        ''' <summary>
        ''' One input count and two handles, with six Double results each written through its own
        ''' ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mLinearFit(ByVal nPts As Integer, ByVal hX As Integer, ByVal hY As Integer, ByRef lprSlope As Double, ByRef lprSlopeSd As Double, ByRef lprIcpr As Double, ByRef lprIcprSd As Double, ByRef lprCorr As Double, ByRef lprLRSd As Double) As Integer
        End Function
        ''' <summary>
        ''' lpuiFlags is a ByRef Integer next to nNumPrm, so an array's first element passes nNumPrm
        ''' contiguous flags. The Short BM_PRM_ bits widen to Integer when stored in it.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitBegin(ByVal nType As Integer, ByVal rAccept As Double, ByVal nStepLen As Integer, ByVal dwMaxTime As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszFuncDescr As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef lpszPrmDescr As String, ByVal nNoCrvs As Integer, ByVal nNumPrm As Integer, ByRef lpuiFlags As Integer) As Integer
        End Function
        ''' <summary>
        ''' lprStart and lprEnd are first elements of arrays with nNumSects entries, and lprPrm has
        ''' nNumPrm entries.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitAdd(ByVal nNumSamples As Integer, ByVal hX As Integer, ByVal hY As Integer, ByVal nNumSects As Integer, ByRef lprStart As Double, ByRef lprEnd As Double, ByVal nNumPrm As Integer, ByRef lprPrm As Double) As Integer
        End Function
        ''' <summary>
        ''' The iteration count comes back through lpnIterations.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitDoIteration(ByRef lpnIterations As Integer) As Integer
        End Function
        ''' <summary>
        ''' Takes no arguments and reports only a status.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitCalcStatistics() As Integer
        End Function
        ''' <summary>
        ''' Parameters are read per curve index nCrv into an array of nNumPrm Doubles starting at
        ''' lprPrm.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitGetPrms(ByVal nCrv As Integer, ByVal nNumPrm As Integer, ByRef lprPrm As Double) As Integer
        End Function
        ''' <summary>
        ''' Same layout as mFitGetPrms, with standard errors written in place of parameter values.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitGetStderr(ByVal nCrv As Integer, ByVal nNumPrm As Integer, ByRef lprStderr As Double) As Integer
        End Function
        ''' <summary>
        ''' A single Double output.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitGetChi2(ByRef lprChi2 As Double) As Integer
        End Function
        ''' <summary>
        ''' lpbAborted receives an Integer flag through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mFitEnd(ByRef lpbAborted As Integer) As Integer
        End Function

        ''' <summary>
        ''' Takes two chi-square and degrees-of-freedom pairs and returns the probability through
        ''' lprProb.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mPFTest(ByVal rChi2_1 As Double, ByVal nDF_1 As Integer, ByVal rChi2_2 As Double, ByVal nDF_2 As Integer, ByRef lprProb As Double) As Integer
        End Function
        ''' <summary>
        ''' A Sub with no status; pszSplineDB is still marshaled as a writable buffer.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Sub mSplineSetDB(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszSplineDB As String)
        End Sub

        ''' <summary>
        ''' Takes no arguments and returns an Integer.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineInitEx() As Integer
        End Function
        ''' <summary>
        ''' Adds one X/Y pair per call to the spline identified by hVBSpline.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineAddXY(ByVal hVBSpline As Integer, ByVal rX As Double, ByVal rY As Double) As Integer
        End Function
        ''' <summary>
        ''' Both options are Integer flags, unlike mSplineQCalc, which takes its smoothing as a
        ''' Double.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineCalc(ByVal hVBSpline As Integer, ByVal bUseMedian As Integer, ByVal bSmooth As Integer) As Integer
        End Function
        ''' <summary>
        ''' The smoothing amount is a Double here, not a flag.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
         Public Function mSplineQCalc(ByVal hVBSpline As Integer, ByVal bUseMedian As Integer, ByVal rSmooth As Double) As Integer
        End Function

        ''' <summary>
        ''' Same signature as mSplineQCalc.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
         Public Function mSplineQubicCalc(ByVal hVBSpline As Integer, ByVal bUseMedian As Integer, ByVal rSmooth As Double) As Integer
        End Function

        ''' <summary>
        ''' Extends mSplineLCalc with a third output, rR2, written through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineLCalcEx(ByVal hVBSpline As Integer, ByRef lprSlope As Double, ByRef lprIntercept As Double, ByRef rR2 As Double) As Integer
        End Function

        ''' <summary>
        ''' Slope and intercept are both written through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
         Public Function mSplineLCalc(ByVal hVBSpline As Integer, ByRef lprSlope As Double, ByRef lprIntercept As Double) As Integer
        End Function

        ''' <summary>
        ''' Takes only the spline handle.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineP2PCalc(ByVal hVBSpline As Integer) As Integer
        End Function

        ''' <summary>
        ''' Extends mSplineECalc with rChi2, written back through ByRef.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
         Public Function mSplineECalcEx(ByVal hSplData As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszSpline As String, ByVal bUseMedian As Integer, ByRef rChi2 As Double) As Integer
        End Function
        ''' <summary>
        ''' pszSpline travels as a writable ANSI buffer, and bUseMedian is an Integer flag.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineECalc(ByVal hSplData As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszSpline As String, ByVal bUseMedian As Integer) As Integer
        End Function
        ''' <summary>
        ''' uiInx selects the entry by index, and uiMaxSpl bounds the write into pszSpl.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineEGetName(ByVal uiInx As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszSpl As String, ByVal uiMaxSpl As Integer) As Integer
        End Function
        ''' <summary>
        ''' uiMax bounds pszFormula, which has to be preallocated to at least that length.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineEGetFormula(ByVal hSplData As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszFormula As String, ByVal uiMax As Integer) As Integer
        End Function
        ''' <summary>
        ''' Same buffer rule as mSplineEGetFormula, applied to pszName.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineEGetVarName(ByVal hSplData As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszName As String, ByVal uiMax As Integer) As Integer
        End Function
        ''' <summary>
        ''' Returns both a name in pszPrm, bounded by uiMaxPrm, and a value in prVal for index
        ''' uiInx.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineGetPrm(ByVal hSplData As Integer, ByVal uiInx As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszPrm As String, ByVal uiMaxPrm As Integer, ByRef prVal As Double) As Integer
        End Function
        ''' <summary>
        ''' Reads pszSrcFormula and pszPrmLst and writes into pszDestFormula up to uiMax, so only
        ''' the destination needs preallocating. bUseCustomDec is an Integer flag.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSubstExprPrm(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszSrcFormula As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszPrmLst As String, ByVal bUseCustomDec As Integer, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef pszDestFormula As String, ByVal uiMax As Integer) As Integer
        End Function
        ''' <summary>
        ''' Takes the same handle the other spline calls use, and returns a status.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineRelease(ByVal hVBSpline As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns a status and writes X through lprX, whereas mSplineCalcX returns X directly with
        ''' no status.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineEstimateX(ByVal hVBSpline As Integer, ByVal rY As Double, ByRef lprX As Double) As Integer
        End Function

        ''' <summary>
        ''' Returns a Double with no status code.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineCalcX(ByVal hVBSpline As Integer, ByVal rY As Double) As Double
        End Function

        ''' <summary>
        ''' Status plus a ByRef Y result; it is the counterpart of mSplineCalcY.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineEstimateY(ByVal hVBSpline As Integer, ByVal rX As Double, ByRef lprY As Double) As Integer

        End Function

        ''' <summary>
        ''' Returns Y directly as a Double.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineCalcY(ByVal hVBSpline As Integer, ByVal rX As Double) As Double
        End Function

        ''' <summary>
        ''' An Integer query on the spline handle.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineGetIterations(ByVal hVBSpline As Integer) As Integer
        End Function

        ''' <summary>
        ''' Reports the error for one spline handle, separate from the module-wide mGetLastErr.
        ''' </summary>
        <DllImport("Bmath.DLL", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
        Public Function mSplineGetLastError(ByVal hVBSpline As Integer) As Integer
        End Function

#End Region
    End Module
End Namespace
