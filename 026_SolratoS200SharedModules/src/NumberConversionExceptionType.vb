' Reasons a number-text conversion can fail: invalid or conflicting decimal and grouping
' separators for plain or currency numbers, invalid text, or overflow.
Option Strict On
Option Explicit On

Public Enum NumberConversionExceptionType
    InvalidNumericDecimalCharacter
    InvalidNumericDigitGroupingCharacter
    InvalidCurrencyDecimalCharacter
    InvalidCurrencyDigitGroupingCharacter
    SeparatorCharacterConflict
    InvalidStringValue
    DigitGroupSeparatorFound
    Overflow
    DecimalSeparatorCharacterConflict
    ThousandSeparatorCharacterConflict
End Enum
