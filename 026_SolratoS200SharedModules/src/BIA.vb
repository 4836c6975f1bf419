' This file contains module level declarations which are used on
' more than one place in the application.

Public Module BIA

    ' Registry strings
    Public Const RKEY_REG As String = "HKEY_LOCAL_MACHINE\Software\Solrato\"
    ''' <summary>
    ''' Registry value names, kept apart from the key path in RKEY_REG, which ends in a backslash so
    ''' a name can be appended directly.
    ''' </summary>
    Public Const RVAL_ORG As String = "Organisation"
    Public Const RVAL_DEP As String = "Department"
    Public Const RVAL_SERNO As String = "SerialNo"
    Public Const RVAL_USERFOLDER As String = "UserFolder"

    'BIA_User groups
    Public Const BIAUSER_ADMIN As String = "BIAadministrator"
    Public Const BIAUSER_DEVELOPER As String = "BIAdeveloper"
    Public Const BIAUSER_USER As String = "BIAuser"
    ' BiaImplementation
    Public Const BIAIMPL_CRV As Short = 1
    Public Const BIAIMPL_XYCRV As Short = 6
    ''' <summary>
    ''' BIAIMPL_LAST and BIACLS_LAST hold the highest defined number, not a count; numbers in
    ''' between, such as classes 3 to 6, have no constant here.
    ''' </summary>
    Public Const BIAIMPL_LAST As Short = 17
    ' BiaClasses
    Public Const BIACLS_SENSORGRAM As Short = 1
    Public Const BIACLS_TEMPERATURE As Short = 2
    Public Const BIACLS_TEXTFILE_CURVE As Short = 7
    Public Const BIACLS_BIALOGUE_CURVE As Short = 8
    Public Const BIACLS_TEMPORARY_CURVE As Short = 9
    Public Const BIACLS_GENERIC_CURVE As Short = 18
    Public Const BIACLS_RMIN_CURVE As Short = 21
    Public Const BIACLS_DIP As Short = 22
    Public Const BIACLS_RESPDIFF As Short = 23
    ''' <summary>
    ''' Equal to BIACLS_RESPDIFF (23), so a class numbered above 23 needs this value raised as well.
    ''' </summary>
    Public Const BIACLS_LAST As Short = 23

    ' Biaclasses TableTypes
    Public Const BIACT_UNKNOWN As Short = 0
    Public Const BIACT_SENSORGRAM As Short = 1
    Public Const BIACT_TEMP As Short = 2
    Public Const BIACT_RMIN As Short = 3

    ' Biaclasses table data types
    Public Const BIADT_UNKNOWN As Short = 0
    Public Const BIADT_TIME As Short = 1
    Public Const BIADT_RESPONSE As Short = 2
    Public Const BIADT_TEMP As Short = 3

    ''' <summary>
    ''' Storage width codes for numeric values: 1 for Single, 2 for Double.
    ''' </summary>
    Public Const BDT_FLT As Short = 1     'single
    Public Const BDT_DBL As Short = 2     'double

    ''' <summary>
    ''' Sizes in characters; 260 is the usual Windows MAX_PATH length.
    ''' </summary>
    Public Const biaMAXFILE As Short = 260
    Public Const biaMAXPATH As Short = 1024
    Public Const biaMAXFILETITLE As Short = 260

    Public Const BPC_DECIMAL As Integer = 500
    Public Const BPC_COMDLG32 As Integer = 501


End Module
