' Error kinds for data management and for number formatting exceptions.
Imports Solrato.ExceptionManagement

Public Enum ControlDataManagementExceptionType
    InvalidDataPackage
    FileOpenedAsReadOnly_CantSave
    FileOpenAbortedByUser
End Enum

Public Enum NumberFormatterExceptionType
    InvalidNumberOfDigits
End Enum
