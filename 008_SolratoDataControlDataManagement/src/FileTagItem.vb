Imports Solrato.Data.DataManagementBase

''' <summary>
''' FileTagItem class.
''' </summary>
Public Class FileTagItem
    Inherits FileTagItemBase

    ''' <summary>
    ''' FileTagItem constructor.
    ''' </summary>
    ''' <param name="value">The value of the file tag.</param>
    Public Sub New(ByVal value As String)
        ' A value that contains a line feed comes back as separate tags, because saved tags
        ' are joined with line feeds.
        MyBase.New(value)
    End Sub

End Class
