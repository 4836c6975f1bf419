''' <summary>
''' Role of a data column; Undefined is the zero default.
''' </summary>
Public Enum DataColumnType
    Undefined
    AssayStepIndex
    RowNumber
    Position
    FieldData
End Enum
