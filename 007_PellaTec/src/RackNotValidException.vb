''' <summary>
''' Reports a row whose rack is not valid; only the row and column are kept, and the message is a
''' fixed resource text.
''' </summary>
Public Class RackNotValidException
    Inherits S200ImportExceptionBase

    Public Sub New(rowNumberWithError As Integer, columnName As String)
        _rowNumber = rowNumberWithError
        _columnName = columnName
    End Sub

    Public Overrides Function GetErrorMessage() As String
        Return My.Resources.INVALID_RACK
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
