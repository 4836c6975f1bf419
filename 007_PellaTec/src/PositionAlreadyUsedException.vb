' Reports a position given more than once, keeping the row, column and position text, with the
' application title as caption.
Imports System.Text.RegularExpressions

Public Class PositionAlreadyUsedException
    Inherits S200ImportExceptionBase

    Private _position As String

    Public Sub New(rowNumerWithError As Integer, columnName As String, position As String)
        _rowNumber = rowNumerWithError
        _columnName = columnName
        _position = position
    End Sub


    Public Overrides Function GetErrorMessage() As String
        ' The "{}" pattern is matched literally, so the position fills that placeholder.
        Return Regex.Replace(My.Resources.POSITION_ALREADY_USED, "{}", _position)
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
