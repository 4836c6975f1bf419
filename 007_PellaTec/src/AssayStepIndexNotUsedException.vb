' Reports assay step indexes that no row uses, holding the row, column and list of unused indexes,
' and joins that list into a resource template as readable English.
Imports System.Text
Public Class AssayStepIndexNotUsedException
    Inherits S200ImportExceptionBase

    Public Sub New(rowNumberWithError As Integer, columnName As String, ByVal assayStepList As List(Of Integer))
        _rowNumber = rowNumberWithError
        _columnName = columnName
        _assayStepList = assayStepList
    End Sub

    Private _assayStepList As List(Of Integer)

    Public Overrides Function GetErrorMessage() As String
        Dim message As New StringBuilder

        If _assayStepList.Count = 1 Then
            message.AppendLine(My.Resources.NOT_USED_ASSAY_STEP.Replace("{}", _assayStepList(0)))
        Else
            ' Joins the indexes as prose, so {2, 5, 7} gives "2, 5 and 7" and {2, 5} gives "2 and
            ' 5"; an empty list also lands here and leaves the placeholder blank.
            Dim builder As New StringBuilder()
            For i As Integer = 0 To _assayStepList.Count - 1
                If i = 0 Then
                    builder.Append(_assayStepList(0).ToString)
                ElseIf i = _assayStepList.Count - 1 Then
                    builder.Append(" and " & _assayStepList(i).ToString)
                Else
                    builder.Append(", " & _assayStepList(i).ToString)
                End If
            Next
            message.AppendLine(My.Resources.NOT_USED_ASSAY_STEP.Replace("{}", (builder.ToString)))
            ' Switches to plural wording by replacing every "index" in the built message.
            message.Replace("index", "indexes")
        End If
        Return message.ToString
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        Return My.Application.Info.Title
    End Function
End Class
