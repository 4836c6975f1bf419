''' <summary>
''' Reports a position outside the allowed range, keeping the row, column and position text, which
''' replaces "{}" in a resource message; the caption is the application title.
''' </summary>
Public Class PositionOutOfRangeException
    Inherits S200ImportExceptionBase

    Private _position As String

    Public Sub New(rowNumberWithError As Integer, columnName As String, position As String)
        _rowNumber = rowNumberWithError
        _columnName = columnName
        _position = position
    End Sub

    Public Overrides Function GetErrorMessage() As String
        Return My.Resources.POSITION_OUT_OF_RANGE.Replace("{}", _position)
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
