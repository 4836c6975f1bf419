''' <summary>
''' Holds a count of executed lines, set once in the constructor and exposed read-only, for
''' reporting run progress.
''' </summary>
Public Class RunProgressEventArgs
    Private _executedLineCount As Integer

    Public ReadOnly Property ExecutedLineCount() As Integer
        Get
            Return _executedLineCount
        End Get
    End Property

    Public Sub New(ByVal numberOfExecutedLines As Integer)
        _executedLineCount = numberOfExecutedLines
    End Sub

End Class
