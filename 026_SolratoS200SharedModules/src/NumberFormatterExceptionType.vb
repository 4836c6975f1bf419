' Single failure reason for number formatting: a digit count that is not accepted.
Option Strict On
Option Explicit On

Public Enum NumberFormatterExceptionType
    InvalidNumberOfDigits
End Enum
