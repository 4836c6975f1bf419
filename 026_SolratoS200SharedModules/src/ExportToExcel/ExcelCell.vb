' Immutable pair of row and column indices, set once by the constructor and read back through two
' read-only properties.
Namespace ExportToExcel
Public Class ExcelCell
    Private _row As Integer
    Private _column As Integer

    Public Sub New(rowIndex As Integer, columnIndex As Integer)
        _row = rowIndex
        _column = columnIndex
    End Sub

    Public ReadOnly Property RowIndex As Integer
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property ColumnIndex As Integer
        Get
            Return _column
        End Get
    End Property
End Class
End Namespace
