''' <summary>
''' Common base for import errors: subclasses set row and column through Friend fields and must
''' supply the message text and the caption to show.
''' </summary>
Public MustInherit Class S200ImportExceptionBase
    Inherits Exception

    Public ReadOnly Property RowNumber As Integer
        Get
            Return _rowNumber
        End Get
    End Property

    Friend _rowNumber As Integer

    Public ReadOnly Property ColumnName As String
        Get
            Return _columnName
        End Get
    End Property

    Friend _columnName As String

    Public MustOverride Function GetErrorMessage() As String
    Public MustOverride Function GetErrorMessageCaption() As String
End Class
