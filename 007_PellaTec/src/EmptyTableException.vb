''' <summary>
''' The row number is 0 because the error concerns the whole table, not one row. The message is a
''' fixed resource text and does not include the column name.
''' </summary>
Public Class EmptyTableException
    Inherits S200ImportExceptionBase

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="columnName">column Name</param>
    Public Sub New(columnName As String)
        MyBase.New()
        _rowNumber = 0
        _columnName = columnName
    End Sub

    ''' <summary>
    ''' function returning error message
    ''' </summary>
    ''' <returns>error message</returns>
    Overrides Function GetErrorMessage() As String
        Return My.Resources.EMPTY_SAMPLE_IMPORT_TABLE
    End Function

    ''' <summary>
    ''' function returning the Error Message Caption.
    ''' </summary>
    ''' <returns>Caption of message</returns>
    Overrides Function GetErrorMessageCaption() As String
        ' The caption is the application title, the same for every import error.
        Return My.Application.Info.Title
    End Function

End Class
