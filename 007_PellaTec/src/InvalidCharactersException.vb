''' <summary>
''' Reports a cell containing characters that are not allowed; the offending characters are stored
''' as text and put in place of "{}" in a resource message, with the application title as caption.
''' </summary>
Public Class InvalidCharactersException
    Inherits S200ImportExceptionBase

    Private _invalidCharacters As String

    Public Sub New(rowNumerWithError As Integer, columnName As String, invalidCharacters As String)
        _rowNumber = rowNumerWithError
        _columnName = columnName
        _invalidCharacters = invalidCharacters
    End Sub

    Public Overrides Function GetErrorMessage() As String
        Return My.Resources.INVALID_CHARACTERS.Replace("{}", _invalidCharacters)
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
