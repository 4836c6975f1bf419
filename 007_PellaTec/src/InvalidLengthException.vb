Imports System
''' <summary>
''' Carries the row, the column and the offending input so the message can show the input.
''' </summary>
Public Class InvalidLengthException
    Inherits S200ImportExceptionBase

    ''' <summary>
    ''' constructor
    ''' </summary>
    Public Sub New(rowNumerWithError As Integer, columnName As String, inputStrihng As String)
        MyBase.New()
        _rowNumber = rowNumerWithError
        _columnName = columnName
        _inputStrihng = inputStrihng
    End Sub

    ''' <summary>
    ''' function returning error message
    ''' </summary>
    ''' <returns>error message</returns>
    Overrides Function GetErrorMessage() As String
        ' A plain Replace, not String.Format: every "{}" gets the input, and other braces are left
        ' as they are.
        Return My.Resources.INVALID_STRING_LENGTH.Replace("{}", _inputStrihng)
    End Function

    ''' <summary>
    ''' function returning the Error Message Caption.
    ''' </summary>
    ''' <returns>Caption of message</returns>
    Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
    ''' <summary>
    ''' this variable stores the input string
    ''' </summary>
    Private _inputStrihng As String
End Class
