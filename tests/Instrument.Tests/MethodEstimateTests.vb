Imports Solrato.S200.Control.InstrumentManagement.MethodParsing

''' <summary>
''' The time and buffer estimate of a method, as the Method Builder and the method window ask it of
''' the instrument manager's parser (the method server adjusts the method first, offline).
''' </summary>
Public Class MethodEstimateTests

    <Fact>
    Public Sub EstimateOfAnAprogWithManyCommandsAtOneTimeSumsThem()
        ' Commands without a time prefix all start at the time of the program's start, so the
        ' estimate sorts seventeen commands of one execution time.
        Dim method As New System.Text.StringBuilder()
        method.Append("DEFINE APROG washes" & vbLf & "  FLOW 10" & vbLf)
        For wash As Integer = 1 To 17
            method.Append("  WAIT 10" & vbLf)
        Next
        method.Append("END" & vbLf & vbLf & "MAIN" & vbLf & "  APROG washes" & vbLf & "END" & vbLf)

        Using parser As New MethodParser()
            parser.ParseMethod(method.ToString())
            Assert.True(parser.TimeConsumption >= 170, parser.TimeConsumption.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub EstimateOfAnAprogJoinsAnIndentedContinuationLine()
        ' The continuation line is indented under its command; its "..." joins it to the WAIT.
        Dim method As String = "DEFINE APROG pause" & vbLf & "  WAIT" & vbLf & "      ... 100" & vbLf & "END" & vbLf & vbLf &
            "MAIN" & vbLf & "  APROG pause" & vbLf & "END" & vbLf

        Using parser As New MethodParser()
            parser.ParseMethod(method)
            Assert.True(parser.TimeConsumption >= 100, parser.TimeConsumption.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub EstimateOfASensorgramIsNotTakenFromACycleOfAnotherProgramWithTheSameParameters()
        Dim method As String =
            "DEFINE APROG short" & vbLf & "  PARAM %t" & vbLf & "  WAIT %t" & vbLf & "END" & vbLf & vbLf &
            "DEFINE APROG long" & vbLf & "  PARAM %t" & vbLf & "  WAIT %t" & vbLf & "  WAIT 500" & vbLf & "END" & vbLf & vbLf &
            "MAIN" & vbLf & "  APROG short 10" & vbLf & "  SPROG long 10" & vbLf & "END" & vbLf

        Using parser As New MethodParser()
            parser.ParseMethod(method)
            Assert.True(parser.TimeConsumption >= 520, parser.TimeConsumption.ToString())
        End Using
    End Sub
End Class
