' Checks that a curve saved to a result file and read back can be linked to a chart curve. The
' linked chart curve starts with the stored points. It gains points added later to the data curve
' once the application raises Idle. The temp file is deleted in the Finally block, after the
' reopened manager has released it.
Imports System.IO
Imports AxBchartLib
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

Public Class LinkedCurveTests

    <Fact>
    Public Sub ResultFileCurveIsDrawnInTheChartAndFollowsNewData()
        ' A GUID in format N (32 hex digits, no hyphens) keeps the file name apart from other
        ' runs.
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "ChartLink_" & Guid.NewGuid().ToString("N") & ".blr")
        Dim data As New DataManager("Test", "1.0")
        Dim modifier As DataModifier = data.GetDataModifier()
        Dim cycle As CycleItem = modifier.NewRunCycle()
        modifier.CreateWindow(cycle.CycleNumber, 1, "Sensorgram")
        Dim curve As CurveItem = modifier.CreateCurve(cycle.CycleNumber, 1, New CurveProperties With {.CurveName = "Fc1", _
            .CurveType = BDataCurveType.DataType, .CurveClass = BDataCurveClass.Sensorgram, .DeltaX = 500})
        Dim reduced As Boolean
        modifier.AddCurveData(curve, "10 12 11", reduced)
        data.SaveResultFileAs(fileName)
        data.CloseFile()

        Dim reopened As New DataManager("Test", "1.0")
        reopened.OpenResultFile(fileName)
        Try
            Dim loaded As CurveItem = reopened.GetDataReader().Curves("1", "1")("Fc1")
            Using chart As New AxBchart()
                ' The returned id is what the BChart5 calls below use to address the linked curve.
                Dim id As Integer = loaded.CreateLinkedBChartCurve(chart.lChart)
                Dim x, y As Double
                Assert.Equal(3, BChart5.cCrvGetNoPts(chart.lChart, id))
                ' With DeltaX 500 the test expects points 0.5 apart, so index 2, the third value,
                ' sits at x 1.0 with y 11; the call is expected to return 0 when the point exists.
                Assert.Equal(0, BChart5.cCrvGetXY(chart.lChart, id, 2, x, y))
                Assert.Equal({1.0, 11.0}, {x, y})

                ' Points a run adds reach the chart curve when the program is next idle.
                reopened.GetDataModifier().AddCurveData(loaded, "14", reduced)
                ' The added point at index 3 (x 1.5, y 14) is expected on the chart only after
                ' this Idle is raised.
                Application.RaiseIdle(EventArgs.Empty)
                Assert.Equal(4, BChart5.cCrvGetNoPts(chart.lChart, id))
                BChart5.cCrvGetXY(chart.lChart, id, 3, x, y)
                Assert.Equal({1.5, 14.0}, {x, y})
                ' A negative chart handle makes the method return -10 instead of throwing.
                Assert.Equal(-10, loaded.CreateLinkedBChartCurve(-1))
            End Using
        Finally
            reopened.CloseFile()
            File.Delete(fileName)
        End Try
    End Sub

End Class
