''' <summary>
''' Shared constant table: implementation, class, classification, data-type and numeric-type codes,
''' path and file-name length limits, default folder paths, registry key and value names, license
''' role strings and two integer codes. All members are compile-time constants, so the module holds
''' no state.
''' </summary>
Friend Module BIA

    '  SolraTo implemntations
    Public Const BIAIMPL_CRV              As Short = 1  'data is CURVE
    Public Const BIAIMPL_XYCRV            As Short = 6  'data is XYCURVE
    ''' <summary>
    ''' Each LAST constant marks the top of its code group; BIACLS_LAST equals the highest listed
    ''' class id, 23, so an inclusive range check up to it accepts every class.
    ''' </summary>
    Public Const BIAIMPL_LAST             As Short = 17

    '  standard class ids
    Public Const BIACLS_SENSORGRAM        As Short = 1
    Public Const BIACLS_TEMPERATURE       As Short = 2
    Public Const BIACLS_TEXTFILE_CURVE    As Short = 7
    Public Const BIACLS_BIALOGUE_CURVE    As Short = 8
    Public Const BIACLS_TEMPORARY_CURVE   As Short = 9
    Public Const BIACLS_GENERIC_CURVE     As Short = 18
    Public Const BIACLS_RMIN_CURVE        As Short = 21
    Public Const BIACLS_DIP               As Short = 22
    Public Const BIACLS_RESPDIFF          As Short = 23
    Public Const BIACLS_LAST              As Short = 23

    '  standard classification types
    Public Const BIACT_UNKNOWN            As Short = 0
    Public Const BIACT_SENSORGRAM         As Short = 1
    Public Const BIACT_TEMP               As Short = 2
    Public Const BIACT_RMIN               As Short = 3

    '  standard data type decriptors
    Public Const BIADT_UNKNOWN            As Short = 0
    Public Const BIADT_TIME               As Short = 1
    Public Const BIADT_RESPONSE           As Short = 2
    Public Const BIADT_TEMP               As Short = 3

    '  solrato data types
    Public Const BDT_FLT                  As Short = 1
    Public Const BDT_DBL                  As Short = 2

    '  counts
    Public Const biaMAXFILE               As Short = 260   '  includes 3 chars extension
    ''' <summary>
    ''' The maximum path length is 1024 characters, four times the 260 allowed for a file name or
    ''' title.
    ''' </summary>
    Public Const biaMAXPATH               As Short = 1024
    Public Const biaMAXFILETITLE         As Short = 260   '  includes 3 chars extension

    Public Const szBIAUSERS     As String = "C:\BIA Users"
    Public Const szBIAPROJECTS  As String = "C:\BIA Projects"

    ''' <summary>
    ''' Registry key root, with the value names below used beneath it; the trailing backslash lets a
    ''' value name be appended directly.
    ''' </summary>
    Public Const RKEY_REG       As String = "HKEY_LOCAL_MACHINE\Software\Solrato\"
    Public Const RVAL_ORG       As String = "Organisation"
    Public Const RVAL_DEP       As String = "Department"

    Public Const RVAL_SERNO     As String = "SerialNo"
    Public Const RVAL_USERFOLDER As String = "UserFolder"


    '    Claimed license strings
    Public Const BIAUSER_ADMIN As String = "BIAadministrator"
    Public Const BIAUSER_DEVELOPER As String = "BIAdeveloper"
    Public Const BIAUSER_USER As String = "BIAuser"

    Public Const BPC_DECIMAL As Integer = 500
    Public Const BPC_COMDLG32 As Integer = 501

End Module
