' Runs small scripts through the batch evaluator and checks that Pack renumbers an array and
' carries each element's formatted text along with its value.
Imports System.IO
Imports Solrato.Text.RTFReportGenerator

Public Class ArrayFunctionTests

    Private Shared Function Evaluate(ByVal script As String) As BatchEvaluator
        BatchEvaluator.DefaultLogFileName = Path.Combine(Path.GetTempPath(), "ArrayFunctionTests.log")
        Dim evaluator As New BatchEvaluator(New StringReader(script), Nothing)
        evaluator.Run()
        Return evaluator
    End Function

    <Fact>
    Public Sub PackMovesTheFormattedTextWithEachValue()
        Dim evaluator As BatchEvaluator = Evaluate( _
            "a(0) = 10" & vbLf & "a(1) = 20" & vbLf & "a(2) = 30" & vbLf & "n = Pack(a)")

        ' Pack moves elements a(0)..a(2) to a(1)..a(3) and returns the count, 3. So the value 30
        ' moves from index 2 to index 3, and the formatted text "30" follows it.
        Assert.Equal(3.0, evaluator.Evaluate("n").GetNumber())
        Assert.Equal(30.0, evaluator.Evaluate("a(3)").GetNumber())
        Assert.Equal("10", evaluator.FormattedVariableValues("a(1)").Value)
        Assert.Equal("20", evaluator.FormattedVariableValues("a(2)").Value)
        Assert.Equal("30", evaluator.FormattedVariableValues("a(3)").Value)
    End Sub

End Class
