''' <summary>
''' Reports a position text that is not valid, keeping the row, column and that text, which replaces
''' "{}" in a resource message; the caption is the application title.
''' </summary>
Public Class PositionNotValidException
    Inherits S200ImportExceptionBase

    Private _position As String

    Public Sub New(rowNumberWithError As Integer, columnName As String, position As String)
        _rowNumber = rowNumberWithError
        _columnName = columnName
        _position = position
    End Sub

    Public Overrides Function GetErrorMessage() As String
        Return My.Resources.NOT_VALID_POSITION.Replace("{}", _position)
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
