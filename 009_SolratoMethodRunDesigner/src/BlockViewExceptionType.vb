''' <summary>
''' Enumerates block view error kinds; Undefined is zero, and later members count upward implicitly.
''' </summary>
Public Enum BlockViewExceptionType
    Undefined = 0
    RunOrderDoesNotExist
    ReoccuringTypeDowsNotExist
End Enum
