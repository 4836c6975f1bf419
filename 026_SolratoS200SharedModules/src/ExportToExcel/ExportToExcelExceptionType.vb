Namespace ExportToExcel

    ''' <summary>
    ''' Exception type of Export to Excel
    ''' </summary>
    Public Enum ExportToExcelExceptionType
        ''' <summary>
        ''' Members number 0 and 1 by position, so an unset value reads as FailedToGetCurveArrays.
        ''' </summary>
        FailedToGetCurveArrays
        FailedToGetCurveName
    End Enum
End Namespace
