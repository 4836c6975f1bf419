''' <summary>
''' Reports a row whose solution name is empty; it keeps only the row and column, and the message is
''' a fixed resource text.
''' </summary>
Public Class EmptySolutionException
    Inherits S200ImportExceptionBase

    Public Sub New(rowNumerWithError As Integer, columnName As String)
        _rowNumber = rowNumerWithError
        _columnName = columnName
    End Sub

    Public Overrides Function GetErrorMessage() As String
        Return My.Resources.EMPTY_SOLUTION_NAME
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
